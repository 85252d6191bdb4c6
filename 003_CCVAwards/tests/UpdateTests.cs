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
            Assert.Equal(entries.OrderBy(e => e), list.Items.Cast<ListViewItem>().Select(i => i.Text).OrderBy(e => e));
            Session.Press("OK")(dialog);
        };

        [Fact]
        public void OnlineUpdatesListDownloadAndImportTheServersEntries()
        {
            string database = Session.NewDatabase();
            using (var server = new UpdateServer.UpdateServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"), 0))
            using (var session = new Session(database, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Collection.xml"))))
            {
                WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + server.Port);
                if (session.Item("Tools\\CCVPlugin\\Translation", "Use Translation").Checked)
                    session.Click("Tools\\CCVPlugin\\Translation", "Use Translation");

                session.Click("Tools\\CCVPlugin\\Awards", "Online Update...", Listed("Film Prize 2001 and 2002", "Harbour Prize 2002"));
                session.Click("View\\Windows", "Awards");
                session.Select("098765432109.2");
                string[] shown = Session.Texts(session.Panel("Awards").OfType<TreeView>().Single().Nodes);
                Assert.Contains("Film Prize", shown);
                Assert.Contains("Harbour Prize", shown);

                session.Click("Tools\\CCVPlugin\\TV Series", "Online Update...", Listed("Harbour Days (TV series, season 1)"));
                session.Click("Tools\\CCVPlugin\\Translation", "Online Update...", Listed("German menus and dialogs"), Session.Press("Yes"));
                Assert.Contains("Auszeichnungen", session.Host.MenuItems(0, "View\\Windows").Cast<ToolStripItem>().Select(i => i.Text));
                session.Click("Tools\\CCVPlugin\\Translation", "Use Translation");
            }
            var db = new clsCCVDB();
            db.Open(database);
            Assert.Equal(new[] { "Arrival", "Storm" }, db.GetTVShows().get_ItemByID("Key_HD1").Episodes.Cast<clsCCVEpisode>().Select(e => e.OriginalTitle).OrderBy(t => t));
            Assert.Equal("20261201", db.ReadDbInfo("LastAwardUpdate"));
        }

        [Fact]
        public void WithoutTheServerTheUserIsToldOfTheDownloadError()
        {
            int port;
            using (var server = new UpdateServer.UpdateServer(Path.GetTempPath(), 0))
                port = server.Port;
            using (var session = new Session(Session.NewDatabase()))
            {
                WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + port);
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
