/*
 * Shows awards in a tree and lets a click on a node load related awards into the same tree. The
 * host sets CCVDB, which hands the database to both this form and its clsCCVTools helper; the
 * helper fills the tree, and the click handler queries the form's copy, so CCVDB must be set
 * before DisplayAwards or any click. A click reads the node's Tag: "Nominee" loads a person's
 * awards, "Movie" loads a title's awards and "Category" loads one year's awards and selects the
 * category's node.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Invelos.DVDProfilerPlugin;
using CCViewerUI;
using CCViewerDb;

namespace CCVAwards
{
    public partial class frmAwards : Form
    {
        public IDVDProfilerPluginHostWindow HostWindow;

        private clsCCVDB mCCVDB;
        public clsCCVDB CCVDB
        {
            set 
            { 
                mCCVDB = value;
                // Keeps the helper on the same database that the click handlers query.
                mTools.CCVDB = value;
            }
        }

        clsCCVTools mTools = new clsCCVTools();

        public frmAwards()
        {
            InitializeComponent();
        }

        private void cbClose_Click(object sender, EventArgs e)
        {
            // The button starts hidden, and closing goes through the host window, so HostWindow
            // must be set first.
            HostWindow.CloseWindow();
        }

        public void DisplayAwards(clsCCVAwards Awards, clsCCVTools.AwardMode Mode)
        {
            // The tree goes by ref so the helper fills this form's own control, and the mode tells
            // it which layout to draw.
            mTools.DisplayAwards(Awards, Mode, ref treeAwards);
            
        }

        private void treeAwards_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            if (e.Node.Tag == null) return;

            string nodeInfo = e.Node.Tag.ToString();
            string nodeText = e.Node.Text;

            // Nodes with an empty tag are headings or plain text and do nothing on click.
            if (nodeInfo == null || nodeInfo == "") return;
            
            char[] Delimiters = new char[1] {'|'};
            // Tags read "Kind|value…", e.g. "Movie|12" or "Category|award|year|category". Movie
            // and Category use the parts after the bar; a year part must parse as an int.
            string[] nodeContent = nodeInfo.Split(Delimiters);

            switch (nodeContent[0])
            {
                case "Nominee":
                    {
                        string nomineeName = nodeText;
                        if (nomineeName.IndexOf("(") != -1)
                        {
                            // Cuts at the first "(" and trims, so "Name (1950)" becomes "Name".
                            nomineeName = nomineeName.Substring(0, nomineeName.IndexOf("(")).Trim();
                        }
                        // The name trimmed above is the lookup key, so a year or other note in
                        // brackets after it would break the match.
                        DisplayAwards(mCCVDB.FindAwardsForPerson(nomineeName, 0), clsCCVTools.AwardMode.Person);
                        break;
                    }
                case "Movie":
                    // The node text is the title and the tag part after the bar must parse as an
                    // int, or int.Parse throws.
                    DisplayAwards(mCCVDB.GetMovieAwards(nodeText, int.Parse(nodeContent[1])), clsCCVTools.AwardMode.Movie);
                    break;
                case "Category":
                   {
                        string Category;
                        if (nodeText.LastIndexOf("(") != -1)
                        {
                            // "Best Actor (1995)" gives category "Best Actor".
                            Category = nodeText.Substring(0, nodeText.LastIndexOf("(") - 1);
                        }
                        else
                        {
                            Category = nodeText;
                        }
                        // The tag "Category|award|year|category" names the award and year to show.
                        DisplayAwards(mCCVDB.FindAwardsByYear(nodeContent[1],
                            int.Parse(nodeContent[2])), clsCCVTools.AwardMode.Category);
                        // Scrolling to the last node first means the later EnsureVisible on the
                        // match scrolls upward, so the match tends to appear near the top.
                        treeAwards.Nodes[treeAwards.Nodes.Count - 1].EnsureVisible();
                        foreach(TreeNode node in treeAwards.Nodes)
                        {
                            // Node texts may carry runs of eight spaces as indent, so they are
                            // removed before comparing; only root nodes are searched, and with no
                            // match the tree stays scrolled to the end.
                            if (node.Text.Replace("        ", "") == Category)
                            {
                                treeAwards.SelectedNode = node;
                                node.EnsureVisible();
                                return;
                            }
                        }
                        break;
                    }
            }
        }

        public void SetTreeBackgroundColor(Color BackgroundCol)
        {
            treeAwards.BackColor = BackgroundCol;
        }
    }
}
