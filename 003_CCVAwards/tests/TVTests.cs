/*
 * Tests of the plug-in's TV series features, each run in a Session on the host window. The first
 * test imports the series XML through the menu. The second assigns an episode to a profile and
 * shows it in the Episodes panel with either title. The third shows an episode's cast, crew and
 * edited additional info. Database() gives the last two a fresh viewer database that already holds
 * the series, so its episodes can be assigned at once. Each test drives menus and modal dialogs
 * through Session's answers, then opens the database again after the session is disposed to check
 * what was stored.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CCViewerDb;
using Xunit;

namespace CCVPlugin.Tests
{
    public class TVTests
    {
        /// <summary>
        /// One series (HD1) with one season and two episodes, whose Title differs from its
        /// OriginalTitle so the title setting shows. Only HD1E1 has an airdate, running time, cast,
        /// crew and audio; HD1E2 has only its titles.
        /// </summary>
        public const string Series = "<CCVTVCollection><Series><SeriesID>HD1</SeriesID><LanguageID></LanguageID>" +
            "<OriginalTitle>Harbour Days</OriginalTitle><Title>Hafentage</Title><IsConcluded>true</IsConcluded>" +
            "<Seasons><Season><SeasonName>Season 1</SeasonName><Episodes>" +
            "<Episode><EpisodeID>HD1E1</EpisodeID><EpisodeNumber>1</EpisodeNumber><OriginalTitle>Arrival</OriginalTitle><Title>Ankunft</Title>" +
            "<Airdate>2001-01-05</Airdate><RunningTime>45</RunningTime>" +
            "<Cast><CastMember><Name>Ann Lee</Name><Role>Mara</Role><BirthYear>1960</BirthYear></CastMember></Cast>" +
            "<Crew><CrewMember><Name>Cy Dunn</Name><Role>Director</Role></CrewMember></Crew>" +
            "<AudioFormats><AudioFormat><Language>English</Language><Compression>Dolby Digital</Compression><Channels>2.0</Channels></AudioFormat></AudioFormats></Episode>" +
            "<Episode><EpisodeID>HD1E2</EpisodeID><EpisodeNumber>2</EpisodeNumber><OriginalTitle>Storm</OriginalTitle><Title>Sturm</Title></Episode>" +
            "</Episodes></Season></Seasons></Series></CCVTVCollection>";

        /// <summary>
        /// The series XML is written beside the new database under the same name with .xml,
        /// imported, and the database closed again, so the plug-in opens it itself in the session.
        /// </summary>
        private static string Database()
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".db3");
            var db = new clsCCVDB();
            db.CreateDatabase(file);
            string series = Path.ChangeExtension(file, ".xml");
            File.WriteAllText(series, Series);
            db.ImportTVData(series);
            db.Close();
            return file;
        }

        /// <summary>
        /// Calls the control's protected handler (such as OnClick) by reflection, as if the event
        /// had happened. The method must exist with one EventArgs parameter, else GetMethod gives
        /// null and Invoke throws.
        /// </summary>
        private static void Raise(Control control, string method) =>
            control.GetType().GetMethod(method, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance, null, new[] { typeof(EventArgs) }, null)
                .Invoke(control, new object[] { EventArgs.Empty });

        /// <summary>In the Assign Episodes dialog: the series, then its first available episode, assigned; OK.</summary>
        private static void AssignFirstEpisode(Form dialog)
        {
            // Both lists are found by their Name, because the dialog holds more than one ListView.
            ListView shows = Session.All(dialog).OfType<ListView>().Single(l => l.Name == "listTVShows");
            ListView available = Session.All(dialog).OfType<ListView>().Single(l => l.Name == "listAvailableEpisodes");
            // The only series is item 0; it is both focused and selected, as a mouse click would
            // leave it, so the dialog fills the available episodes for it.
            shows.Items[0].Focused = true;
            shows.Items[0].Selected = true;
            // Each item's Tag holds its clsCCVEpisode; Single fails the test unless HD1E1 is
            // listed exactly once.
            available.Items.Cast<ListViewItem>().Single(i => ((clsCCVEpisode)i.Tag).EpisodeID == "HD1E1").Selected = true;
            // Assign moves the episode to the profile, and OK closes the dialog, ending the modal
            // loop that Answer waits on.
            Session.Button(dialog, "Assign").PerformClick();
            Session.Press("OK")(dialog);
        }

        [Fact]
        public void ImportReadsSeriesSeasonsEpisodesCreditsAndAudio()
        {
            string xml = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            File.WriteAllText(xml, Series);
            string database = Session.NewDatabase();

            // The database file exists, so the plug-in shows no start-up message and the Session
            // has nothing to answer.
            using (var session = new Session(database))
            {
                session.Click("Tools\\CCVPlugin\\TV Series", "Import...", Session.ChooseFile(xml));
                // ShowNotification in the host records "Title: Message", so the last entry is the
                // result of this import.
                Assert.Equal("TV Series Collection File Import: Selected TV Series Collection File imported", session.Host.Notifications.Last());
            }

            var db = new clsCCVDB();
            db.Open(database);
            // The show's key is "Key_" followed by the SeriesID from the XML.
            clsCCVTVShow show = db.GetTVShows().get_ItemByID("Key_HD1");
            Assert.Equal("Harbour Days", show.OriginalTitle);
            Assert.True(show.IsConcluded);
            // The episode order is not part of the check, so both sides are sorted.
            Assert.Equal(new[] { "Arrival", "Storm" }, show.Episodes.Cast<clsCCVEpisode>().Select(e => e.OriginalTitle).OrderBy(t => t));
            clsCCVEpisode first = show.Episodes.get_ItemByID("HD1E1");
            Assert.Equal("Season 1", first.Season);
            Assert.Equal("Ann Lee", first.Cast.Cast<clsCCVCredit>().Single().FullName);
            Assert.Equal("Cy Dunn", first.Crew.Cast<clsCCVCredit>().Single().FullName);
            Assert.Equal("Dolby Digital", first.AudioTracks.Cast<clsCCVAudioTrack>().Single().Compression);
        }

        [Fact]
        public void AssignedEpisodesAreSavedAndListedInTheEpisodesPanelWithTheChosenTitles()
        {
            string database = Database();
            using (var session = new Session(database))
            {
                // The menu item toggles with each click and the setting is saved between sessions,
                // so it is cleared first if it is checked, to start with translated titles.
                if (session.Item("Tools\\CCVPlugin\\TV Series", "Use Original Episode Titles").Checked)
                    session.Click("Tools\\CCVPlugin\\TV Series", "Use Original Episode Titles");
                session.Click("View\\Windows", "Episodes");
                session.Select("111");
                // The empty path makes Session.Item use menu 1, the host's profile context menu,
                // instead of the main menu.
                session.Click("", "Assign Episodes...", AssignFirstEpisode);
                ListView episodes = session.Panel("Episodes").OfType<ListView>().Single();
                // Column 1 holds the title; with original titles off, it is the Title of HD1E1.
                Assert.Equal("Ankunft", episodes.Items.Cast<ListViewItem>().Single().SubItems[1].Text);

                session.Click("Tools\\CCVPlugin\\TV Series", "Use Original Episode Titles");
                // Selecting another profile and then 111 again sends event 400 twice, so the panel
                // is filled anew under the changed setting.
                session.Select("222");
                session.Select("111");
                Assert.Equal("Arrival", episodes.Items.Cast<ListViewItem>().Single().SubItems[1].Text);
                // A second click on the Episodes item hides the panel's window again.
                session.Click("View\\Windows", "Episodes");
                Assert.False(session.Window("Episodes").Visible);
            }
            // Reload drops the values in memory and reads the saved ones, so the check proves the
            // plug-in saved UseOriginalTitle.
            Session.Settings().Reload();
            Assert.True((bool)Session.Setting("UseOriginalTitle"));
            var db = new clsCCVDB();
            db.Open(database);
            // The assignment is stored under the profile key "Key_111" with the episode's ID.
            Assert.Equal("HD1E1", new clsCCVProfile("Key_111").Episodes.Cast<clsCCVEpisode>().Single().EpisodeID);
        }

        [Fact]
        public void ClickedEpisodeShowsItsCreditsAndItsInfoCanBeEdited()
        {
            string database = Database();
            using (var session = new Session(database))
            {
                session.Select("111");
                // Here the episode is assigned through the Tools menu instead of the profile
                // context menu.
                session.Click("Tools\\CCVPlugin\\Profile", "Assign Episodes...", AssignFirstEpisode);
                foreach (string panel in new[] { "Episodes", "Cast (CCV)", "Crew (CCV)", "Additional Info" })
                    session.Click("View\\Windows", panel);
                // Switching profiles sends event 400 again, so the panels opened just now are
                // filled for profile 111.
                session.Select("222");
                session.Select("111");
                ListView episodes = session.Panel("Episodes").OfType<ListView>().Single();
                // PageKeeper keeps what the plug-in writes into the Infos page, so DocumentText
                // can be checked later.
                WebBrowser page = PageKeeper.Into(session.Panel("Infos").OfType<WebBrowser>().Single());
                // This click comes while no item is focused, so it must pass without an exception.
                Raise(episodes, "OnClick");

                episodes.FocusedItem = episodes.Items[0];
                Raise(episodes, "OnClick");
                // Rows with empty text are skipped, so the cast must hold exactly one named
                // member.
                Assert.Equal(new[] { "Ann Lee" }, session.Panel("Cast").OfType<ListView>().Single().Items.Cast<ListViewItem>().Select(i => i.Text.Trim()).Where(t => t != ""));
                Assert.Contains("Cy Dunn", session.Panel("Crew").OfType<ListView>().Single().Items.Cast<ListViewItem>().Select(i => i.Text.Trim()));

                ToolStripItem edit = episodes.ContextMenuStrip.Items[0];
                // The outer answer takes the edit dialog. Its queue is already empty when the Add
                // button opens the input dialog, so a nested Answer handles that dialog.
                Session.Answer(edit.PerformClick, dialog =>
                {
                    Session.Answer(() => Session.Button(dialog, "Add").PerformClick(), input =>
                    {
                        // The input dialog's single ComboBox takes the name of the new info.
                        input.Controls.OfType<ComboBox>().Single().Text = "Rating";
                        Session.Press("OK")(input);
                    });
                    Session.All(dialog).OfType<TextBox>().Single(t => t.Name == "textValue").Text = "Great";
                    Session.Press("OK")(dialog);
                });
                // A new click builds the Infos page again, now with the added value.
                Raise(episodes, "OnClick");
                Assert.Contains("new CCV_Info(\"Rating\", \"Great\", ", page.DocumentText);
            }
            var db = new clsCCVDB();
            db.Open(database);
            // The additional info is stored under the episode's ID, which takes the place of a
            // profile ID here.
            Assert.Equal("Great", db.GetAdditionalInfosByProfileID("HD1E1").InfoValueByName("Rating", ""));
        }
    }
}
