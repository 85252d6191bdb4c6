/*
 * Loads the plugin into a bare HostForm with a one-DVD collection and checks the menu items it
 * registers. These are the database commands, the Awards submenu, the five window toggles in
 * order, and the two profile commands under the empty path of menu 1.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Host;
using Xunit;

namespace CCVPlugin.Tests
{
    public class PluginTests
    {
        /// <summary>
        /// The captions keep the host's order, so Equal checks both which items exist and their
        /// order.
        /// </summary>
        private static string[] Captions(ToolStripItemCollection items) => items.Cast<ToolStripItem>().Select(i => i.Text).ToArray();

        [Fact]
        public void LoadRegistersTheMenuItemsInTheHost()
        {
            string collection = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            File.WriteAllText(collection, "<Collection><DVD><ID>1</ID><Title>Moon Road</Title></DVD></Collection>");
            using (var host = new HostForm(collection))
            {
                host.LoadPlugin(new CCVMain());

                Assert.Contains("Select Database...", Captions(host.MenuItems(0, "Tools\\CCVPlugin")));
                Assert.Contains("Import...", Captions(host.MenuItems(0, "Tools\\CCVPlugin\\Awards")));
                Assert.Equal(new[] { "Awards", "Additional Info", "Episodes", "Cast (CCV)", "Crew (CCV)" }, Captions(host.MenuItems(0, "View\\Windows")));
                Assert.Equal(new[] { "Edit Additional Info...", "Assign Episodes..." }, Captions(host.MenuItems(1, "")));
            }
        }
    }
}
