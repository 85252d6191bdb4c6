/*
 * Drives the plugin through a Session on a host to check the award features end to end. It covers
 * importing XML, pipe-separated text and 7z award files, rejecting files of the wrong kind,
 * exporting in four formats and re-importing, searching by person, how the Awards panel follows
 * profiles and clicked nodes, the JavaScript page variables, and the award editor. Each test
 * either writes its input to disk or starts from Session.AwardDatabase(). It then clicks menu
 * items whose dialogs are answered by Action<Form> callbacks such as Type, Session.Press and
 * Session.ChooseFile. Results are read back from the host's notifications, from the Awards panel
 * tree, or from the Awards table through Rows.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Invelos.DVDProfilerPlugin;
using Xunit;

namespace CCVPlugin.Tests
{
    /// <summary>
    /// Every test makes its own temporary files or database, so the tests share no state apart from
    /// the saved settings that Session reads.
    /// </summary>
    public class AwardTests
    {
        

        /// <summary>An answer for an input dialog: the text, then OK.</summary>
        private static Action<Form> Type(string text) => dialog =>
        {
            // Single throws unless the input dialog has exactly one ComboBox, so a changed prompt
            // layout fails the test here rather than typing into the wrong control.
            dialog.Controls.OfType<ComboBox>().Single().Text = text;
            // Session.Press returns an answer, and invoking it at once on the same dialog presses
            // OK only after the text has been set.
            Session.Press("OK")(dialog);
        };

        /// <summary>
        /// Turns the Awards table into one pipe-joined string of seven columns per row. An example
        /// row is "Film Prize|2001|Best Actor|Moon Road|True|Ann Lee (1960)|2000". Because the rows
        /// are sorted, two databases compare equal as arrays whatever order their rows were
        /// inserted in.
        /// </summary>
        private static string[] Rows(string database)
        {
            using (var connection = new SQLiteConnection("Data Source=" + database))
            {
                connection.Open();
                // ORDER BY uses column positions: 1 Award, 2 Year, 3 Category, 4 MovieTitle and 6
                // Nominee; Won and MovieYear take no part in the order.
                var reader = new SQLiteCommand("SELECT Award, Year, Category, MovieTitle, Won, Nominee, MovieYear FROM Awards ORDER BY 1, 2, 3, 4, 6", connection).ExecuteReader();
                var rows = new System.Collections.Generic.List<string>();
                while (reader.Read()) rows.Add(string.Join("|", Enumerable.Range(0, 7).Select(i => reader[i].ToString())));
                return rows.ToArray();
            }
        }

        [Fact]
        public void ImportReadsSeveralFilesOfEachFormat()
        {
            // A random folder name keeps the files of separate runs apart.
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            string xml = Path.Combine(folder, "Prize.xml");
            File.WriteAllText(xml, "<Awards><Award Name=\"Prize\" Year=\"2001\"><Category Name=\"Best Film\"><Movie Name=\"Moon Road\" Year=\"2000\" Won=\"true\">Cy Dunn</Movie></Category></Award></Awards>");
            string text = Path.Combine(folder, "Medal.txt");
            // The header row comes first and one data row follows it. Its Year 2002 is the award
            // year, the Winner? column is left empty, and MovieYear 2000 ties the entry to Moon
            // Road (2000).
            File.WriteAllText(text, "Original Title|English Title|Sort Title|Year|Country|Award|Category|Winner?|Nominee(s)|MovieYear\nMoon Road|||2002||Medal|Best Actress||Ann Lee (1960)|2000\n");
            string packed = Path.Combine(folder, "Cup.7z");
            string inner = Path.Combine(folder, "Cup.xml");
            File.WriteAllText(inner, "<Awards><Award Name=\"Cup\" Year=\"2003\"><Category Name=\"Best Score\"><Movie Name=\"Moon Road\" Year=\"2000\">Bo Park</Movie></Category></Award></Awards>");
            // This needs a 7z executable on the PATH: "a" adds Cup.xml to the archive and "-bd"
            // turns off the progress output. WaitForExit makes sure the archive is complete before
            // the import reads it.
            System.Diagnostics.Process.Start("7z", "a -bd \"" + packed + "\" \"" + inner + "\"").WaitForExit();
            // Once the loose XML is deleted, the Cup award can only come from inside the archive.
            File.Delete(inner);

            using (var session = new Session(Session.AwardDatabase()))
            {
                // The three paths are quoted and separated by spaces, the form a file dialog uses
                // for a multiple selection, so one import reads all three files.
                session.Click("Tools\\CCVPlugin\\Awards", "Import...", Session.ChooseFile("\"" + xml + "\" \"" + text + "\" \"" + packed + "\""));
                Assert.Equal("Award File Import: Selected Awards files imported", session.Host.Notifications.Last());

                session.Click("View\\Windows", "Awards");
                // All three files name Moon Road (2000), and the test expects their entries in the
                // tree once profile 111 is displayed.
                session.Select("111");
                string[] shown = Session.Texts(session.Panel("Awards").OfType<TreeView>().Single().Nodes);
                Assert.Contains("Prize", shown);
                Assert.Contains("Medal", shown);
                Assert.Contains("Cup", shown);
                // The text file's category is shown with its award year 2002, not with the movie
                // year 2000.
                Assert.Contains("Best Actress (2002)", shown);
            }
        }

        [Fact]
        public void AFileOfTheWrongKindIsReportedWithTheLibrarysMessage()
        {
            string wrong = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            // <Collection/> is well-formed XML, yet it is none of the three formats, so each
            // importer must reject it with its own message.
            File.WriteAllText(wrong, "<Collection/>");
            string shown = null;
            // Reads the box's caption and body as "caption: text" and then closes it with OK. The
            // body comes by reflection from the private msgbox_text field of the Windows Forms
            // MessageBoxForm.
            Action<Form> message = box =>
            {
                shown = box.Text + ": " + typeof(Form).Assembly.GetType("System.Windows.Forms.MessageBox+MessageBoxForm")
                    .GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(box);
                Session.Press("OK")(box);
            };
            using (var session = new Session(Session.NewDatabase()))
            {
                session.Click("Tools\\CCVPlugin\\Awards", "Import...", Session.ChooseFile(wrong), message);
                Assert.Equal("Error: Given file does not contain any valid award data", shown);
                session.Click("Tools\\CCVPlugin\\TV Series", "Import...", Session.ChooseFile(wrong), message);
                Assert.Equal("Error: XML File is not a TV collection file", shown);
                session.Click("Tools\\CCVPlugin\\Translation", "Import...", Session.ChooseFile(wrong), message);
                Assert.Equal("Error: File is not a translation file", shown);
                // The root element is right but the second line leaves an element unclosed, so the
                // XML parser's own error reaches the user, starting with its line and position.
                File.WriteAllText(wrong, "<CCVTVCollection>\n<Series>");
                session.Click("Tools\\CCVPlugin\\TV Series", "Import...", Session.ChooseFile(wrong), message);
                Assert.StartsWith("Line: 2 - Position: ", shown);
            }
        }

        [Fact]
        public void ExportedFilesOfEachFormatImportToTheSameAwards()
        {
            string database = Session.AwardDatabase();
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            // The four extensions each select one export format: 7z archive, XML, pipe text and
            // zip.
            string[] files = new[] { "All.7z", "All.xml", "All.txt", "All.zip" }.Select(f => Path.Combine(folder, f)).ToArray();
            using (var session = new Session(database))
            {
                foreach (string file in files)
                    session.Click("Tools\\CCVPlugin\\Awards", "Export...", Session.Press("OK"), Session.ChooseFile(file));
                Assert.Equal("Award File Export: Export finished!", session.Host.Notifications.Last());
            }

            // Each exported file is imported into a fresh database through the data library
            // directly, without the plugin. Every one must give exactly the rows of the source
            // database.
            foreach (string file in files)
            {
                string copy = Path.Combine(folder, Path.GetFileName(file) + ".db3");
                var db = new CCViewerDb.clsCCVDB();
                db.CreateDatabase(copy);
                db.ImportAward(file);
                // The database is closed before Rows opens the same file on its own connection.
                db.Close();
                Assert.Equal(Rows(database), Rows(copy));
            }
        }

        [Fact]
        public void SearchForPersonShowsTheAwardsPanelWithThatPersonsAwards()
        {
            using (var session = new Session(Session.AwardDatabase()))
            {
                // Type answers the name prompt with "Ann Lee" and OK.
                session.Click("Tools\\CCVPlugin\\Awards", "Search awards for person...", Type("Ann Lee"));

                // Searching also switches the Awards window on, so its View menu item must become
                // checked.
                Assert.True(session.Item("View\\Windows", "Awards").Checked);
                Assert.True(session.Window("Awards").Visible);
                string[] shown = Session.Texts(session.Panel("Awards").OfType<TreeView>().Single().Nodes);
                Assert.Contains("Best Actor (2001)", shown);
                // Best Score is not among profile 111's awards, as the next test shows, so this
                // row proves the tree follows the person rather than the displayed profile.
                Assert.Contains("Best Score (2001)", shown);
            }
        }

        [Fact]
        public void AwardsPanelFollowsProfilesPersonsAndClickedNodes()
        {
            using (var session = new Session(Session.AwardDatabase()))
            {
                session.Click("View\\Windows", "Awards");
                var window = session.Window("Awards");
                Assert.True(window.Visible);

                session.Select("111");
                TreeView tree = session.Panel("Awards").OfType<TreeView>().Single();
                // For profile 111 the tree holds only that profile's entries; Best Score (2001)
                // belongs to Other Film and must be absent.
                Assert.DoesNotContain("Best Score (2001)", Session.Texts(tree.Nodes));

                // A nominee node shows all awards of that person.
                TreeNode nominee = tree.Nodes.Cast<TreeNode>().SelectMany(n => Session.AllNodes(n)).First(n => (string)n.Tag == "Nominee");
                // Clicking a nominee node replaces the tree with every award of that person, which
                // brings in Best Score.
                Session.ClickNode(tree, nominee);
                Assert.Contains("Best Score (2001)", Session.Texts(tree.Nodes));

                // A category node shows that award's year, by category.
                TreeNode category = tree.Nodes.Cast<TreeNode>().SelectMany(n => Session.AllNodes(n)).First(n => ((string)n.Tag).StartsWith("Category|"));
                Session.ClickNode(tree, category);
                // After a category click, the top level lists that award year's categories in name
                // order.
                Assert.Equal(new[] { "Best Actor", "Best Score" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
                // Clicking one of those top-level categories again keeps the same listing instead
                // of drilling down further.
                Session.ClickNode(tree, tree.Nodes[0]);
                Assert.Equal(new[] { "Best Actor", "Best Score" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));

                // The host's cast list: person 0 of the displayed profile.
                session.Select("222");
                // Selecting 222 and then 111 puts the tree back into the profile view, so the Best
                // Score row below can only come from the host event.
                session.Select("111");
                session.Host.SendEvent(430, 0);
                Assert.Contains("Best Score (2001)", Session.Texts(tree.Nodes));

                // The same menu item toggles the window, so a second click hides it.
                session.Click("View\\Windows", "Awards");
                Assert.False(window.Visible);
            }
        }

        [Fact]
        public void PageVariablesHoldTheProfilesAwardsAsJavaScript()
        {
            // The song file sits beside the database and gives profile 111 a Song Prize whose
            // nominee text contains quotes.
            string database = Session.AwardDatabase(), songs = Path.ChangeExtension(database, ".songs.xml");
            File.WriteAllText(songs, "<Awards><Award Name=\"Song Prize\" Year=\"2002\"><Category Name=\"Best Song\">" +
                "<Movie Name=\"Moon Road\" Year=\"2000\" Won=\"true\">\"Moon Song\", Bo Park</Movie></Category></Award></Awards>");
            // The songs are imported straight into the database before the session opens it.
            var db = new CCViewerDb.clsCCVDB();
            db.Open(database);
            db.ImportAward(songs);
            db.Close();
            using (var session = new Session(database))
            {
                var plugin = (IDVDProfilerDataAwarePlugin)session.Plugin;
                IDVDInfo dvd;
                session.Host.DVDByProfileID(out dvd, "111", -1, -1);

                // The function section defines the CCV_AwardEntry constructor that the data
                // section's entries call.
                Assert.Contains("function CCV_AwardEntry(", plugin.GetHTMLForDPVarsFunctionSection());
                string data = plugin.GetHTMLForDPVarsDataSection(dvd, null);
                Assert.Contains("Film Prize", data);
                // Each entry ends with the nominee string as its last argument, closed by ");.
                Assert.Contains("Ann Lee (1960)\");", data);
                // The quotes inside the nominee are escaped with backslashes so that they stay
                // inside the JavaScript string literal.
                Assert.Contains("\"\\\"Moon Song\\\", Bo Park\");", data);
                // Best Score is not an award of profile 111, so the data section leaves it out.
                Assert.DoesNotContain("Best Score", data);
            }
        }

        [Fact]
        public void EditorAddsRemovesAndSavesToTheDatabaseAndToAFile()
        {
            string database = Session.AwardDatabase();
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            using (var session = new Session(database))
            {
                session.Click("Tools\\CCVPlugin\\Awards", "Edit...");
                // The editor is still open after the menu click returns, so it is looked up among
                // the open forms.
                Form editor = Application.OpenForms.OfType<CCViewerUI.frmEditAwards>().Single();
                // Searches the editor's nested controls by Name; Single fails the test if the name
                // is missing or repeated.
                T Find<T>(string name) where T : Control => Session.All(editor).OfType<T>().Single(c => c.Name == name);
                // Clicks an editor button while the given answers handle the dialogs it opens.
                void Press(string button, params Action<Form>[] answers) => Session.Answer(() => Find<Button>(button).PerformClick(), answers);
                TreeView tree = Find<TreeView>("treeAwards");
                Assert.Equal("Film Prize", Find<ComboBox>("comboAwards").Text);
                // Cancelling the year prompt must leave the year list at its single entry, 2001.
                Press("btAddYear", Session.Press("Cancel"));
                Assert.Equal(new[] { "2001" }, Find<ComboBox>("comboYear").Items.Cast<string>());
                Assert.Equal(new[] { "Best Actor", "Best Score" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));

                // Selecting Best Actor's Won node means the entries added next become winners in
                // that category.
                Session.ClickNode(tree, tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => (string)n.Tag == "Won"));
                Press("btAddMovieTitle", Type("New Film"));
                Find<NumericUpDown>("numMovieYear").Value = 1999;
                Press("btAddSongTitle", Type("Theme"));
                // One answer naming two persons separated by a comma becomes two nominee nodes,
                // which the next line finds singly.
                Press("btAddPerson", Type("Bo Park, Cy Dunn"));
                // In this simulated drag the song node (Cy Dunn's parent) is dragged over the Moon
                // Road movie node, 2 pixels inside its bounds. The protected OnDragOver is invoked
                // by reflection, and the editor must refuse the drop by leaving Effect at None.
                TreeNode moon = Session.AllNodes(tree.Nodes[0]).Single(n => n.Text == "Moon Road"), cy = Session.AllNodes(tree.Nodes[0]).Single(n => n.Text == "Cy Dunn");
                var song = new DataObject();
                song.SetData("System.Windows.Forms.TreeNode", cy.Parent);
                moon.EnsureVisible();
                var over = tree.PointToScreen(new System.Drawing.Point(moon.Bounds.X + 2, moon.Bounds.Y + 2));
                var drag = new DragEventArgs(song, 0, over.X, over.Y, DragDropEffects.Move, DragDropEffects.Move);
                typeof(Control).GetMethod("OnDragOver", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(tree, new object[] { drag });
                Assert.Equal(DragDropEffects.None, drag.Effect);
                tree.SelectedNode = cy;
                // With a person node selected, changing the year must neither touch the movie's
                // year nor retag the node. The saved row keeps 1999 and Cy Dunn stays a Nominee.
                Find<NumericUpDown>("numMovieYear").Value = 2005;
                Assert.Equal("Nominee", cy.Tag);
                Session.ClickNode(tree, Session.AllNodes(tree.Nodes[1]).Single(n => n.Text == "Other Film"));
                // Removing Other Film after confirming with Yes leaves Best Score with no entries,
                // so the category gives no rows.
                Press("btRemoveEntry", Session.Press("Yes"));
                // A newly added category that has no entries, such as Best Sound, is not saved as
                // a row either.
                Press("btAddCategory", Type("Best Sound"));
                Press("btSave");

                // The song and its nominees share the Nominee column: the song title in quotes
                // first, then the persons separated by commas.
                Assert.Equal(new[] {
                    "Film Prize|2001|Best Actor|Moon Road|True|Ann Lee (1960)|2000",
                    "Film Prize|2001|Best Actor|New Film|True|\"Theme\", Bo Park, Cy Dunn|1999" }, Rows(database));

                Press("btSaveToFile", Session.ChooseFile(file));
                Assert.Contains("Bo Park, Cy Dunn", File.ReadAllText(file));
                Press("btClose");
                Assert.DoesNotContain(editor, Application.OpenForms.Cast<Form>());

                // Opened again, the song is read back under its movie, with its nominees under it.
                session.Click("Tools\\CCVPlugin\\Awards", "Edit...");
                editor = Application.OpenForms.OfType<CCViewerUI.frmEditAwards>().Single();
                TreeNode theme = Session.AllNodes(Find<TreeView>("treeAwards").Nodes[0]).Single(n => (string)n.Tag == "Song");
                // When the editor reads the data back, it splits the stored Nominee text into a
                // quoted song node under the movie, with one node per person under the song.
                Assert.Equal(new[] { "New Film", "\"Theme\"", "Bo Park", "Cy Dunn" }, new[] { theme.Parent.Text }.Concat(Session.Texts(theme.Parent.Nodes)));
            }
        }
    }
}
