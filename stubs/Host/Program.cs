// Stand-in of the host collection program: a plain WinForms window that lists the profiles of a
// collection XML file, loads the plug-in CCVPlugin.CCVMain and serves it the host's plug-in API
// (IDVDProfilerAPI). Only what the plug-in calls is there.
using System;
using System.IO;
using System.Windows.Forms;

namespace Host
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string collection = args.Length > 0 ? args[0]
                : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "Collection.xml");
            Application.EnableVisualStyles();
            var host = new HostForm(collection);
            host.Shown += (sender, e) =>
            {
                host.LoadPlugin(new CCVPlugin.CCVMain());
                // The collection is open: the host tells its plug-ins so (event 200).
                host.SendEvent(200, null);
            };
            Application.Run(host);
        }
    }
}
