/*
 * Shows a profile's additional infos in an embedded browser by turning them into a JavaScript
 * array inside an HTML template. DisplayInfos needs CCVDB set first and does nothing while the
 * database is closed. The template comes from the InfoHTML user setting, or from a built-in
 * resource when that setting is empty.
 */
using System;
using System.Windows.Forms;
using Invelos.DVDProfilerPlugin;
using CCViewerUI;
using CCViewerDb;
using CCVPlugin.Properties;

namespace CCVHTMLInfos
{
    public partial class frmInfos : Form
    {
        public IDVDProfilerPluginHostWindow HostInfoWindow;

        private clsCCVDB mCCVDB;
        public clsCCVDB CCVDB
        {
            set { mCCVDB = value; }
        }

        public frmInfos()
        {
            InitializeComponent();
        }

        private void cbClose_Click(object sender, EventArgs e)
        {
            HostInfoWindow.CloseWindow();
        }

        public void DisplayInfos(string ProfileID)
        {
            if (mCCVDB.IsDBOpen)
            {
                clsCCVInfos infos = mCCVDB.GetAdditionalInfosByProfileID(ProfileID);

                // Template script reads each CCV_Infos entry through the infoName, infoValue and
                // infoType fields set here.
                string javaScriptArea = "function CCV_Info(infoName, infoValue, infoType)\n";
                javaScriptArea += "\t{\n";
                javaScriptArea += "\t\tthis.infoName = infoName;\n";
                javaScriptArea += "\t\tthis.infoValue = infoValue;\n";
                javaScriptArea += "\t\tthis.infoType = infoType;\n";
                javaScriptArea += "\t}\n";

                string infoLines = "";
                int ArrayCounter = 0;
                foreach (clsCCVInfo info in infos)
                {
                    // Entries are gathered apart because the array declaration needs the final
                    // count and must come before them; two infos give "new Array(2)" then entries
                    // [0] and [1].
                    infoLines += "\tCCV_Infos[" + ArrayCounter.ToString() +
                        "] = new CCV_Info(\"" + ConvertJavaString(info.Name) + 
                        "\", \"" + ConvertJavaString(info.Value) +
                        "\", \"" + ConvertJavaString(info.Type) + "\");\n";
                    ArrayCounter++;
                }
                javaScriptArea += "\tvar CCV_Infos = new Array(" + ArrayCounter.ToString() + ");\n";
                javaScriptArea += infoLines;

                string HTMLString = CCVPlugin.Properties.Settings.Default.InfoHTML;
                if (HTMLString == "")
                { 
                    HTMLString = CCVPlugin.Properties.Resources.DefaultInfoHTML;
                }

                // The inserted text has no script tags, so the marker must sit inside a script
                // element; without the marker the page shows without data.
                HTMLString =  HTMLString.Replace("<CCV Name=\"AdditionalInfos\">", javaScriptArea);

                webInfos.DocumentText = HTMLString;
            }

        }

        /// <summary>
        /// Backslashes are doubled first so the ones added later stay single; He said "hi" becomes
        /// He said \"hi\".
        /// </summary>
        private string ConvertJavaString(string OriginalString)
        {
            return OriginalString.Replace("\\", "\\\\")
                    .Replace("\"", "\\\"").Replace("'", "\\\'")
                    .Replace("\n", "\\n").Replace("\r", "\\r");
        }

        private void webInfos_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {

        }
    }
}
