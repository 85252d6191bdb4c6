/*
 * Exercises the two data-library features the plugin puts in front of the user: additional
 * name-value infos per profile, and a translation table for its own captions. The additional info
 * test edits infos through the info dialog using the EditInfos answer, watches the Additional Info
 * page text, and then checks the stored infos straight in the database. The translation test
 * imports, switches on, edits and exports a translation. It then reads each exported file back
 * into a fresh database.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CCViewerDb;
using Xunit;

namespace CCVPlugin.Tests
{
    public class InfoTranslationTests
    {
        /// <summary>An answer for the info editor: adds each name with its value, removes the others named; OK.</summary>
        private static Action<Form> EditInfos(string[] add, string[] values, string[] remove) => dialog =>
        {
            ListView names = Session.All(dialog).OfType<ListView>().Single();
            TextBox value = Session.All(dialog).OfType<TextBox>().Single(t => t.Name == "textValue");
            for (int i = 0; i < add.Length; i++)
            {
                // The string indexer looks up an item by key and returns null when no item has
                // that key, which is how a new name is told apart from an existing one.
                ListViewItem existing = names.Items[add[i]];
                if (existing == null)
                    Session.Answer(() => Session.Button(dialog, "Add").PerformClick(), input =>
                    {
                        input.Controls.OfType<ComboBox>().Single().Text = add[i];
                        Session.Press("OK")(input);
                    });
                else
                    existing.Focused = existing.Selected = true;
                value.Text = values[i];
            }
            foreach (string name in remove)
            {
                // Each name to remove must already be in the list; it is selected first because
                // Remove acts on the selected item.
                names.Items[name].Focused = names.Items[name].Selected = true;
                Session.Button(dialog, "Remove").PerformClick();
            }
            Session.Press("OK")(dialog);
        };

        [Fact]
        public void AdditionalInfoIsAddedChangedAndRemovedForTheDisplayedProfile()
        {
            string database = Session.NewDatabase();
            using (var session = new Session(database))
            {
                session.Click("View\\Windows", "Additional Info");
                WebBrowser page = PageKeeper.Into(session.Panel("Infos").OfType<WebBrowser>().Single());
                session.Select("111");
                // Adds Studio=North and Note=Night shoot to profile 111.
                session.Click("Tools\\CCVPlugin\\Profile", "Edit Additional Info...", EditInfos(new[] { "Studio", "Note" }, new[] { "North", "Night shoot" }, new string[0]));
                // An empty menu path reaches the same command, which the plugin also registers
                // there. This call changes Studio to South and removes Note.
                session.Click("", "Edit Additional Info...", EditInfos(new[] { "Studio" }, new[] { "South" }, new[] { "Note" }));
                // The page holds one CCV_Info constructor call per info, with its name and value
                // as the first two arguments.
                Assert.Contains("new CCV_Info(\"Studio\", \"South\", ", page.DocumentText);
                session.Select("222");
                // The page follows the displayed profile, so profile 222 shows none of 111's
                // infos.
                Assert.DoesNotContain("Studio", page.DocumentText);
                session.Click("View\\Windows", "Additional Info");
                Assert.False(session.Window("Infos").Visible);
            }
            var db = new clsCCVDB();
            db.Open(database);
            // Profiles are stored under "Key_" followed by their host ID.
            clsCCVInfos infos = db.GetAdditionalInfosByProfileID("Key_111");
            // Only the changed Studio value survives in the database.
            Assert.Equal(new[] { "Studio=South" }, infos.Cast<clsCCVInfo>().Select(i => i.Name + "=" + i.Value));
        }

        [Fact]
        public void TranslationIsImportedUsedEditedAndExportedAgain()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            string file = Path.Combine(folder, "German.xml");
            File.WriteAllText(file, "<Strings><String Original=\"Awards\">Auszeichnungen</String><String Original=\"Episodes\">Folgen</String></Strings>");
            using (var session = new Session(Session.NewDatabase()))
            {
                // UseTranslation is a saved setting that may be left on from an earlier run, so it
                // is switched off first to start with untranslated menus.
                if (session.Item("Tools\\CCVPlugin\\Translation", "Use Translation").Checked)
                    session.Click("Tools\\CCVPlugin\\Translation", "Use Translation");
                session.Click("Tools\\CCVPlugin\\Translation", "Import...", Session.ChooseFile(file));
                Assert.Equal("Translation File Import: Translation File imported", session.Host.Notifications.Last());
                // Importing alone must not translate the menus while Use Translation is off.
                Assert.Contains("Awards", session.Host.MenuItems(0, "View\\Windows").Cast<ToolStripItem>().Select(i => i.Text));

                session.Click("Tools\\CCVPlugin\\Translation", "Use Translation");
                Assert.Contains("Auszeichnungen", session.Host.MenuItems(0, "View\\Windows").Cast<ToolStripItem>().Select(i => i.Text));

                session.Click("Tools\\CCVPlugin\\Translation", "Edit...", dialog =>
                {
                    // The edit dialog exposes its DataTable: column 0 holds the original text and
                    // column 1 the translation.
                    var table = ((CCViewerUI.frmEditDatatable)dialog).Table;
                    table.Rows.Cast<System.Data.DataRow>().Single(r => (string)r[0] == "Episodes")[1] = "Episoden";
                    Session.Press("OK")(dialog);
                });
                // The edited translation must reach the menus at once, without another import.
                Assert.Contains("Episoden", session.Host.MenuItems(0, "View\\Windows").Cast<ToolStripItem>().Select(i => i.Text));

                foreach (string name in new[] { "Out.7z", "Out.xml" })
                    session.Click("Tools\\CCVPlugin\\Translation", "Export...", Session.ChooseFile(Path.Combine(folder, name)));
                session.Click("Tools\\CCVPlugin\\Translation", "Use Translation");
                Assert.Contains("Episodes", session.Host.MenuItems(0, "View\\Windows").Cast<ToolStripItem>().Select(i => i.Text));
            }
            Session.Settings().Reload();
            // Switching the translation off is saved in the settings as false.
            Assert.False((bool)Session.Setting("UseTranslation"));

            foreach (string name in new[] { "Out.7z", "Out.xml" })
            {
                var db = new clsCCVDB();
                db.CreateDatabase(Path.Combine(folder, name + ".db3"));
                db.ImportTranslation(Path.Combine(folder, name));
                db.Translation = null;
                // Both the edited value and the value that was not edited must survive a round
                // trip through each export format.
                Assert.Equal("Episoden", db.Translation["Episodes"]);
                Assert.Equal("Auszeichnungen", db.Translation["Awards"]);
            }
        }
    }
}
