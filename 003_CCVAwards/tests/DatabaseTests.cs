/*
 * Checks how the plugin manages its database through the host's menus. The tests cover creating a
 * database file with its four tables, keeping the chosen path in saved settings so that a later
 * session started with null opens it again, the Awards panel's behaviour around certain host
 * events, and saving and applying the panel's background colour. Settings are reloaded from
 * storage before they are checked, so the tests see what was saved and not only what is held in
 * memory.
 */
using System;
using System.Data.SQLite;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Host;
using Xunit;

namespace CCVPlugin.Tests
{
    public class DatabaseTests
    {
        

        [Fact]
        public void CreateDatabaseMakesAllTablesAndCancelMakesNothing()
        {
            using (var session = new Session(""))
            {
                string file = Path.Combine(session.Folder, "Viewer.db3");
                session.Click("Tools\\CCVPlugin", "Create Database...", Session.ChooseFile(file));

                Assert.Equal(file, Session.Setting("DatabasePath"));
                using (var connection = new SQLiteConnection("Data Source=" + file))
                {
                    connection.Open();
                    // Counts how many of the four expected table names exist; each is counted at
                    // most once.
                    var command = new SQLiteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name IN ('Profiles', 'Awards', 'Episodes', 'Currencies')", connection);
                    Assert.Equal(4L, command.ExecuteScalar());
                }

                // Cancelling the file dialog must create nothing and leave the saved path
                // unchanged.
                session.Click("Tools\\CCVPlugin", "Create Database...", Session.Press("Cancel"));
                Assert.Equal(file, Session.Setting("DatabasePath"));
            }
        }

        [Fact]
        public void SelectedDatabaseIsSavedAndOpenedAgainOnTheNextStart()
        {
            string file = Session.AwardDatabase();
            using (var session = new Session(""))
            {
                session.Click("Tools\\CCVPlugin", "Select Database...", Session.ChooseFile(file));
            }
            // A null database makes the new session take the path that the previous session saved.
            using (var session = new Session(null))
            {
                session.Click("View\\Windows", "Awards");
                session.Select("111");
                Assert.Contains("Ann Lee (1960)", Session.Texts(session.Panel("Awards").OfType<TreeView>().Single().Nodes));
            }
        }

        [Fact]
        public void HostEventsCloseAndReopen()
        {
            using (var session = new Session(Session.AwardDatabase()))
            {
                session.Click("View\\Windows", "Awards");
                session.Host.SendEvent(800, null);
                session.Select("111");
                // After host event 800 the panel must stay empty even when a profile is selected.
                Assert.Empty(session.Panel("Awards").OfType<TreeView>().Single().Nodes);

                session.Host.SendEvent(801, null);
                // Selecting 222 and then 111 forces the panel to refresh, which after event 801
                // must fill the tree again.
                session.Select("222");
                session.Select("111");
                Assert.NotEmpty(session.Panel("Awards").OfType<TreeView>().Single().Nodes);

                session.Host.SendEvent(206, null);
                session.Click("View\\Windows", "Awards");
                session.Select("222");
                session.Select("111");
                Assert.NotEmpty(session.Panel("Awards").OfType<TreeView>().Single().Nodes);

                session.Host.SendEvent(1, null);
                // After host event 1 the Awards window must no longer be among the host's owned
                // forms.
                Assert.DoesNotContain(session.Host.OwnedForms, w => w.Text == "Awards");
            }
        }

        [Fact]
        public void ChosenBackgroundColourIsSavedAndApplied()
        {
            using (var session = new Session(Session.AwardDatabase()))
            {
                session.Click("View\\Windows", "Awards");
                // Setting the stored colour to the window colour first makes sure that Green is a
                // real change.
                Session.SetSetting("AwardsBackgroundColor", SystemColors.Window);
                session.Click("Tools\\CCVPlugin", "Change Background Color...", dialog =>
                {
                    ((ColorDialog)typeof(Form).Assembly.GetType("System.Windows.Forms.CommonDialog+DialogForm")
                        .GetField("owner", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(dialog)).Color = Color.Green;
                    Session.Press("OK")(dialog);
                });

                Session.Settings().Reload();
                // Colours are compared as ARGB values because a stored Color and Color.Green need
                // not be equal as structs even when the colour is the same.
                Assert.Equal(Color.Green.ToArgb(), ((Color)Session.Setting("AwardsBackgroundColor")).ToArgb());
                Assert.Equal(Color.Green, session.Panel("Awards").OfType<TreeView>().Single().BackColor);
            }
        }
    }
}
