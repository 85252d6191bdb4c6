/*
 * Tests of the plug-in's online updates against a local UpdateServer that serves files from a
 * folder. Setting WebRequest.DefaultWebProxy to that server makes the plug-in's web requests go to
 * it instead of the network. Listed answers the dialog that offers the server's entries, checking
 * them before it presses OK. The tests cover a full update of awards, TV series and translation,
 * list entries that give a full address, and a server that cannot be reached.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using CCViewerDb;
using Xunit;

namespace CCVPlugin.Tests
{
    public class UpdateTests
    {
        /// <summary>An answer for the selection of server entries: they are listed as expected; OK.</summary>
        private static Action<Form> Listed(params string[] entries) => dialog =>
        {
            ListView list = Session.All(dialog).OfType<ListView>().Single();
            // Both lists are sorted, so only the set of entries counts, not their order.
            Assert.Equal(entries.OrderBy(e => e), list.Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(e => e));
            Session.Press("OK")(dialog);
        };

        [Fact]
        public void OnlineUpdatesListDownloadAndImportTheServersEntries()
        {
            string database = Session.NewDatabase();
            // Port 0 is passed, and the port actually used is read back from server.Port. The
            // session starts on the sample collection, so profile IDs from it can be selected.
            using (var server = new UpdateServer.UpdateServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"), 0))
            using (var session = new Session(database, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Collection.xml"))))
            {
                // The proxy is a static setting, so it stays in force for later web requests in
                // the process.
                WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + server.Port);
                // Use Translation is cleared first, so the menu captions used below are the
                // untranslated ones.
                if (session.Item("Tools\\CCVPlugin\\Translation", "Use Translation").Checked)
                    session.Click("Tools\\CCVPlugin\\Translation", "Use Translation");

                session.Click("Tools\\CCVPlugin\\Awards", "Online Update...", Listed("Film Prize 2001 and 2002", "Harbour Prize 2002"));
                session.Click("View\\Windows", "Awards");
                session.Select("098765432109.2");
                // Texts flattens the whole tree into trimmed node texts, so the prizes may sit at
                // any depth.
                string[] shown = Session.Texts(session.Panel("Awards").OfType<TreeView>().Single().Nodes);
                Assert.Contains("Film Prize", shown);
                Assert.Contains("Harbour Prize", shown);

                session.Click("Tools\\CCVPlugin\\TV Series", "Online Update...", Listed("Harbour Days (TV series, season 1)"));
                // After the selection, the update asks a question that is answered with Yes; the
                // German caption checked next shows that the translation took effect.
                session.Click("Tools\\CCVPlugin\\Translation", "Online Update...", Listed("German menus and dialogs"), Session.Press("Yes"));
                Assert.Contains("Auszeichnungen", session.Host.MenuItems(0, "View\\Windows").Cast<ToolStripItem>().Select(i => i.Text));
                session.Click("Tools\\CCVPlugin\\Translation", "Use Translation");
            }
            var db = new clsCCVDB();
            db.Open(database);
            Assert.Equal(new[] { "Arrival", "Storm" }, db.GetTVShows().get_ItemByID("Key_HD1").Episodes.Cast<clsCCVEpisode>().Select(e => e.OriginalTitle).OrderBy(t => t));
            // The award update stores its date in the database info under LastAwardUpdate.
            Assert.Equal("20261201", db.ReadDbInfo("LastAwardUpdate"));
        }

        [Fact]
        public void FilesListedByTheirFullAddressAreFetchedFromThereAndSavedByTheirName()
        {
            // A server tree under a new temporary folder. The server is rooted at its parent, so
            // an address path starting with /dvdprofiler maps into it.
            string root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "dvdprofiler");
            foreach (string folder in new[] { "CastCrew", "Data", "Series", "Setup" })
                Directory.CreateDirectory(Path.Combine(root, folder));
            // The series file is placed under Series while its list lies in CastCrew, so it is
            // found only through the full address that the list gives.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "dvdprofiler", "CastCrew", "Harbour_Days.xml"), Path.Combine(root, "Series", "Harbour_Days.xml"));
            // Each list starts with a LastUpdate line, then one entry per line: address, name and
            // fields split by "|".
            File.WriteAllText(Path.Combine(root, "CastCrew", "_List.txt"), "LastUpdate:20261201\nhttp://www.ccv-data.example/dvdprofiler/Series/Harbour_Days.xml|Harbour Days|20261201\n");
            File.WriteAllText(Path.Combine(root, "Setup", "Setup.exe"), "setup");
            File.WriteAllText(Path.Combine(root, "Data", "_List.txt"), "LastUpdate:20261201\nhttp://www.ccv-data.example/dvdprofiler/Setup/Setup.exe|Program|Version 3.10|20261201\n");
            // The program folder is where the downloaded Setup.exe is expected; an old copy is
            // deleted first, so the final read proves a new download.
            string programFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "CCViewer3");
            Directory.CreateDirectory(programFolder);
            File.Delete(Path.Combine(programFolder, "Setup.exe"));
            string database = Session.NewDatabase();
            using (var server = new UpdateServer.UpdateServer(Path.GetDirectoryName(root), 0))
            {
                WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + server.Port);
                // The session is disposed right after the series update, so the database is
                // checked and reused outside it.
                using (var session = new Session(database))
                    session.Click("Tools\\CCVPlugin\\TV Series", "Online Update...", Listed("Harbour Days"));

                var db = new clsCCVDB();
                db.Open(database);
                Assert.Equal("Harbour Days", db.GetTVShows().get_ItemByID("Key_HD1").OriginalTitle);
                var tools = new CCViewerUI.clsCCVTools { CCVDB = db };
                // DownloadCCVData is called on its own. Three modal windows are expected and
                // answered Yes, OK and Cancel in that order; Answer fails unless all three appear.
                Session.Answer(() => tools.DownloadCCVData("Award", "3.9"), Session.Press("Yes"), Session.Press("OK"), Session.Press("Cancel"));
            }
            // The content written under Setup shows that the file was fetched from its full
            // address and saved by its file name.
            Assert.Equal("setup", File.ReadAllText(Path.Combine(programFolder, "Setup.exe")));
            File.Delete(Path.Combine(programFolder, "Setup.exe"));
        }

        [Fact]
        public void WithoutTheServerTheUserIsToldOfTheDownloadError()
        {
            int port;
            // The server is disposed at once, so its port is free and nothing answers there.
            using (var server = new UpdateServer.UpdateServer(Path.GetTempPath(), 0))
                port = server.Port;
            using (var session = new Session(Session.NewDatabase()))
            {
                WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + port);
                // Each failed update must show a message box, which is checked by its type name
                // and closed with OK.
                Action<Form> error = dialog =>
                {
                    Assert.Equal("MessageBoxForm", dialog.GetType().Name);
                    Session.Press("OK")(dialog);
                };
                session.Click("Tools\\CCVPlugin\\Awards", "Online Update...", error);
                session.Click("Tools\\CCVPlugin\\TV Series", "Online Update...", error);
            }
        }
    }
}
