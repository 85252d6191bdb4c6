/*
 * Runs the profile features against a sample collection read from Sample/Collection.xml beside the
 * test binaries. The tests cover syncing the displayed or flagged profiles into the viewer
 * database, auto-sync and deletion marking on host events, the sync toolbar button and its saved
 * setting, collection export with viewer data and locks, headshot export, and the Cast and Crew
 * panels. Results are read straight from the database through Profile, from exported files in
 * temporary folders, or from the panels' list views.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CCViewerDb;
using Xunit;

namespace CCVPlugin.Tests
{
    public class ProfileTests
    {
        /// <summary>
        /// The sample collection is read once for the class and handed to every session that needs
        /// it.
        /// </summary>
        private static readonly string SampleCollection = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Collection.xml"));

        /// <summary>
        /// Opens the database on its own and looks the profile up by key, which is "Key_" plus the
        /// host ID. The tests expect null for a profile that has not been synced.
        /// </summary>
        private static clsCCVProfile Profile(string database, string id)
        {
            var db = new clsCCVDB();
            db.Open(database);
            return db.GetProfiles().get_ItemByID(id);
        }

        /// <summary>
        /// Checks exactly the listed profiles and unchecks every other row, matching IDs against
        /// the third column of the host's single ListView.
        /// </summary>
        private static void Flag(Session session, params string[] ids)
        {
            foreach (ListViewItem item in session.Host.Controls.OfType<ListView>().Single().Items)
                item.Checked = ids.Contains(item.SubItems[2].Text);
        }

        [Fact]
        public void SyncImportsTheDisplayedProfileOrTheFlaggedOnes()
        {
            string database = Session.NewDatabase();
            using (var session = new Session(database, SampleCollection))
            {
                // With nothing flagged, the sync takes only the displayed profile, 098765432109.2,
                // so Moon Road must still be absent afterwards.
                session.Select("098765432109.2");
                session.Click("Collection\\Flagged", "Sync CCViewer Profile");
                Assert.Equal("Sync Profile: Transfer of selected profile completed", session.Host.Notifications.Last());
                Assert.Null(Profile(database, "Key_012345678905"));

                Flag(session, "012345678905", "098765432109.2");
                // Once profiles are flagged, the same command syncs all flagged ones and reports
                // it with a different message.
                session.Click("Collection\\Flagged", "Sync CCViewer Profile");
                Assert.Equal("Sync Profiles: Syncing of flagged profiles completed", session.Host.Notifications.Last());
            }

            clsCCVProfile moon = Profile(database, "Key_012345678905");
            Assert.Equal("Moon Road", moon.Title);
            Assert.Equal(2000, moon.ProductionYear);
            Assert.Equal(new[] { "Ann Lee", "Bo Park" }, moon.Cast.Cast<clsCCVCredit>().Select(c => c.FullName));
            Assert.Equal("Cy Dunn", moon.Crew.Cast<clsCCVCredit>().Single().FullName);
            // Audio tracks are compared as "Language|Channels" in their stored order.
            Assert.Equal(new[] { "English|5.1", "French|2.0 Surround" }, moon.AudioTracks.Cast<clsCCVAudioTrack>().Select(t => t.Language + "|" + t.Channels));
            Assert.Equal("MOON_ROAD", moon.Discs.Cast<clsCCVDisc>().Single().LabelA);
            // The purchase currency and the suggested retail currency are stored separately, so
            // they can differ.
            Assert.Equal("EUR", moon.PurchaseInfo.Currency.ID);
            Assert.Equal(12.0, moon.PurchaseInfo.Price);
            Assert.Equal("USD", moon.SRPInfo.Currency.ID);
            clsCCVProfile sun = Profile(database, "Key_098765432109.2");
            Assert.Equal("United Kingdom", sun.Locality);
            Assert.Equal("Eve Stone", sun.PurchaseInfo.ReceivedFrom.Name);
            Assert.Equal("Fay Hill", sun.LoanInfo.User.Name);
        }

        [Fact]
        public void AutoSyncReimportsChangedProfilesAndDeletionsAreMarked()
        {
            string database = Session.NewDatabase();
            using (var session = new Session(database, SampleCollection))
            {
                // The saved auto-sync setting is first forced off, so host event 402 must not
                // write Moon Road.
                if (session.Item("Tools\\CCVPlugin\\Sync", "Auto-Sync Viewer Profile").Checked)
                    session.Click("Tools\\CCVPlugin\\Sync", "Auto-Sync Viewer Profile");
                session.Host.SendEvent(402, "012345678905");
                Assert.Null(Profile(database, "Key_012345678905"));
            }
            using (var session = new Session(database, SampleCollection))
            {
                // Once auto-sync is on, event 402 imports the profile and event 415 marks it
                // rather than deleting it.
                session.Click("Tools\\CCVPlugin\\Sync", "Auto-Sync Viewer Profile");
                session.Host.SendEvent(402, "012345678905");
                session.Host.SendEvent(415, "012345678905");
            }
            Session.Settings().Reload();
            // The auto-sync choice is saved as SyncCCV.
            Assert.True((bool)Session.Setting("SyncCCV"));
            clsCCVProfile moon = Profile(database, "Key_012345678905");
            Assert.Equal("Moon Road", moon.Title);
            // The profile is kept, and a DeletedInDVDProfiler meta info with the value "true"
            // records the deletion.
            Assert.Equal("true", moon.MetaInfos.InfoValueByName("DeletedInDVDProfiler", ""));
        }

        [Fact]
        public void SyncButtonFollowsItsMenuCheck()
        {
            using (var session = new Session(Session.NewDatabase(), SampleCollection))
            {
                // The plugin's toolbar is the only ToolStrip on the host that is neither a menu
                // strip nor a status strip.
                ToolStrip toolbar = session.Host.Controls.OfType<ToolStrip>().Single(t => !(t is MenuStrip) && !(t is StatusStrip));
                bool shown = session.Item("Tools\\CCVPlugin\\Sync", "Show CCV Sync Button").Checked;
                // While it is shown, the sync button is the toolbar's only item, so a count of 1
                // means shown.
                Assert.Equal(shown, toolbar.Items.Count == 1);
                session.Click("Tools\\CCVPlugin\\Sync", "Show CCV Sync Button");
                Assert.Equal(!shown, toolbar.Items.Count == 1);
            }
            Session.Settings().Reload();
            bool saved = (bool)Session.Setting("ShowCCVSyncButton");
            // A new session must restore the menu check from the saved ShowCCVSyncButton value.
            using (var session = new Session(null, SampleCollection))
            {
                Assert.Equal(saved, session.Item("Tools\\CCVPlugin\\Sync", "Show CCV Sync Button").Checked);
            }
        }

        [Fact]
        public void ExportWritesTheProfilesWithViewerDataAndLocks()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            using (var session = new Session(Session.NewDatabase(), SampleCollection))
            {
                session.Click("File", "Export Profile Database including Viewer data...", Session.ChooseFile(Path.Combine(folder, "All.xml")));
                Flag(session, "098765432109.2");
                // With a profile flagged, the same export command writes only the flagged
                // profiles.
                session.Click("File", "Export Profile Database including Viewer data...", Session.ChooseFile(Path.Combine(folder, "Flagged.xml")));
                Assert.Equal("DVD Profiler Collection Export: DVD Profiler Collection exported", session.Host.Notifications.Last());
            }

            var all = new System.Xml.XmlDocument();
            all.Load(Path.Combine(folder, "All.xml"));
            Assert.Equal(new[] { "Moon Road", "Sun Lane: The Return" }, all.SelectNodes("/Collection/DVD/Title").Cast<System.Xml.XmlNode>().Select(n => n.InnerText));
            // Viewer data also brings the lock flags into the export; Moon Road's Overview lock
            // must be true.
            Assert.NotNull(all.SelectSingleNode("//DVD[Title='Moon Road']/Locks/Overview[.='true']"));
            Assert.Equal(2, all.SelectNodes("//DVD[Title='Moon Road']/Audio/AudioTrack").Count);
            var flagged = new System.Xml.XmlDocument();
            flagged.Load(Path.Combine(folder, "Flagged.xml"));
            Assert.Equal("Sun Lane: The Return", flagged.SelectSingleNode("//DVD/Title").InnerText);
            Assert.Single(flagged.SelectNodes("/Collection/DVD").Cast<System.Xml.XmlNode>());
        }

        [Fact]
        public void ExportHeadshotsWritesEachPersonOnce()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            using (var session = new Session(Session.NewDatabase(), SampleCollection))
            {
                // The headshot is placed in the session folder's Headshots\Crew folder, named
                // after the person.
                Directory.CreateDirectory(Path.Combine(session.Folder, "Headshots", "Crew"));
                File.WriteAllBytes(Path.Combine(session.Folder, "Headshots", "Crew", "Cy Dunn.jpg"), new byte[] { 1, 2, 3 });
                session.Click("Tools\\CCVPlugin", "Export Headshots...", dialog =>
                {
                    ((FolderBrowserDialog)typeof(Form).Assembly.GetType("System.Windows.Forms.CommonDialog+DialogForm")
                        .GetField("owner", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(dialog)).SelectedPath = folder;
                    Session.Press("OK")(dialog);
                });
                Assert.Equal("Export Headshots: Export of headshots completed", session.Host.Notifications.Last());
            }
            // The exported name adds the person's birth year in parentheses to the name, as in "Cy
            // Dunn(1955).jpg".
            Assert.Equal(new[] { "Cy Dunn(1955).jpg" }, Directory.GetFiles(Path.Combine(folder, "Crew")).Select(Path.GetFileName));
            // No cast headshot exists, so no Cast folder is created.
            Assert.False(Directory.Exists(Path.Combine(folder, "Cast")));
        }

        [Fact]
        public void CastAndCrewPanelsListTheSelectedProfile()
        {
            string database = Session.NewDatabase();
            using (var session = new Session(database, SampleCollection))
            {
                session.Click("View\\Windows", "Cast (CCV)");
                session.Click("View\\Windows", "Crew (CCV)");
                Assert.True(session.Window("Cast").Visible);
                session.Select("012345678905");
                ListView cast = session.Panel("Cast").OfType<ListView>().Single();
                ListView crew = session.Panel("Crew").OfType<ListView>().Single();
                // Blank rows are dropped and the names trimmed before the cast names are compared
                // in order.
                Assert.Equal(new[] { "Ann Lee", "Bo Park" }, cast.Items.Cast<ListViewItem>().Select(i => i.Text.Trim()).Where(t => t != ""));
                Assert.Contains("Cy Dunn", crew.Items.Cast<ListViewItem>().Select(i => i.Text.Trim()));

                session.Click("Collection\\Flagged", "Sync CCViewer Profile");
                session.Select("098765432109.2");
                // After the sync, selecting the other profile must refill the cast list with only
                // its member, Dee Moss.
                Assert.Equal(new[] { "Dee Moss" }, cast.Items.Cast<ListViewItem>().Select(i => i.Text.Trim()).Where(t => t != ""));

                // The menu item toggles the window, so a second click hides the Cast panel.
                session.Click("View\\Windows", "Cast (CCV)");
                Assert.False(session.Window("Cast").Visible);
            }
        }
    }
}
