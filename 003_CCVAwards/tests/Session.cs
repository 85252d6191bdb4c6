using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Host;
using Xunit;

namespace CCVPlugin.Tests
{
    /// <summary>
    /// The plug-in loaded in the stand-in host on a collection of its own, as a user starts it.
    /// </summary>
    sealed class Session : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        public readonly HostForm Host;
        public readonly CCVMain Plugin = new CCVMain();

        public const string Collection = "<Collection>" +
            "<DVD><ID>111</ID><Title>Moon Road</Title><OriginalTitle>Moon Road</OriginalTitle><ProductionYear>2000</ProductionYear>" +
            "<Actors><Actor FirstName=\"Ann\" MiddleName=\"\" LastName=\"Lee\" BirthYear=\"1960\" Role=\"Mara\"/></Actors>" +
            "<Credits><Credit FirstName=\"Cy\" MiddleName=\"\" LastName=\"Dunn\" BirthYear=\"0\" CreditType=\"Direction\" CreditSubtype=\"Director\"/></Credits></DVD>" +
            "<DVD><ID>222</ID><Title>Sun Lane</Title><ProductionYear>2003</ProductionYear><Actors/><Credits/></DVD></Collection>";

        /// <summary>
        /// Starts the host with the saved settings, the viewer database at databasePath unless it is
        /// null. Without a database the plug-in says so at the start, and that message is answered.
        /// </summary>
        public Session(string databasePath, string collection = Collection)
        {
            Directory.CreateDirectory(Folder);
            File.WriteAllText(Path.Combine(Folder, "Collection.xml"), collection);
            Settings().Reload();
            if (databasePath != null) SetSetting("DatabasePath", databasePath);
            Host = new HostForm(Path.Combine(Folder, "Collection.xml"));
            Host.Show();
            Host.LoadPlugin(Plugin);
            Answer(() => Host.SendEvent(200, null), File.Exists((string)Setting("DatabasePath")) ? new Action<Form>[0] : new[] { Press("OK") });
        }

        public static string NewDatabase()
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".db3");
            new CCViewerDb.clsCCVDB().CreateDatabase(file);
            return file;
        }

        /// <summary>A new viewer database with an award of the profile "Moon Road" (2000) and of Ann Lee.</summary>
        public static string AwardDatabase()
        {
            string file = NewDatabase();
            var db = new CCViewerDb.clsCCVDB();
            db.Open(file);
            string awards = Path.ChangeExtension(file, ".xml");
            File.WriteAllText(awards, "<Awards><Award Name=\"Film Prize\" Year=\"2001\"><Category Name=\"Best Actor\">" +
                "<Movie Name=\"Moon Road\" Year=\"2000\" Won=\"true\">Ann Lee (1960)</Movie></Category>" +
                "<Category Name=\"Best Score\"><Movie Name=\"Other Film\">Ann Lee (1960)</Movie></Category></Award></Awards>");
            db.ImportAward(awards);
            db.Close();
            return file;
        }

        /// <summary>The controls of the panel in the host window of that caption.</summary>
        public IEnumerable<Control> Panel(string caption) => All(Window(caption));

        public HostWindow Window(string caption) => Host.OwnedForms.OfType<HostWindow>().Single(w => w.Text == caption);

        public static IEnumerable<TreeNode> AllNodes(TreeNode node) =>
            new[] { node }.Concat(node.Nodes.Cast<TreeNode>().SelectMany(AllNodes));

        /// <summary>Clicks the node as the mouse does: it is selected, then NodeMouseClick with the left button.</summary>
        public static void ClickNode(TreeView tree, TreeNode node)
        {
            tree.SelectedNode = node;
            typeof(TreeView).GetMethod("OnNodeMouseClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(tree, new object[] { new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0) });
        }

        public static string[] Texts(TreeNodeCollection nodes) =>
            nodes.Cast<TreeNode>().SelectMany(n => new[] { n.Text.Trim() }.Concat(Texts(n.Nodes))).ToArray();

        public static object Setting(string name) => Settings()[name];
        public static void SetSetting(string name, object value) => Settings()[name] = value;

        public static System.Configuration.ApplicationSettingsBase Settings() =>
            (System.Configuration.ApplicationSettingsBase)typeof(CCVMain).Assembly.GetType("CCVPlugin.Properties.Settings").GetProperty("Default").GetValue(null);

        public ToolStripMenuItem Item(string path, string caption) =>
            Host.MenuItems(path == "" ? 1 : 0, path).OfType<ToolStripMenuItem>().Single(i => i.Text == caption);

        public void Click(string path, string caption) => Item(path, caption).PerformClick();

        /// <summary>Clicks the menu item and hands each modal window that opens meanwhile to the next answer.</summary>
        public void Click(string path, string caption, params Action<Form>[] answers) => Answer(() => Click(path, caption), answers);

        public void Select(string profileID)
        {
            ListView list = Host.Controls.OfType<ListView>().Single();
            list.Items.Cast<ListViewItem>().Single(i => i.SubItems[2].Text == profileID).Selected = true;
        }

        public static void Answer(Action action, params Action<Form>[] answers)
        {
            var pending = new Queue<Action<Form>>(answers);
            var seen = new HashSet<Form>(Application.OpenForms.Cast<Form>());
            var timer = new Timer { Interval = 50 };
            timer.Tick += (sender, e) =>
            {
                foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
                {
                    if (seen.Contains(form) || !form.Modal || !form.Visible) continue;
                    seen.Add(form);
                    if (pending.Count > 0) pending.Dequeue()(form);
                }
            };
            timer.Start();
            try { action(); }
            finally { timer.Stop(); }
            Assert.Empty(pending);
        }

        /// <summary>An answer for a file dialog: the file name, then Open or Save.</summary>
        public static Action<Form> ChooseFile(string file) => dialog =>
        {
            dialog.Controls.OfType<ComboBox>().Single(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
            Button(dialog, "Open", "Save").PerformClick();
        };

        public static Action<Form> Press(params string[] captions) => dialog => Button(dialog, captions).PerformClick();

        public static Button Button(Control parent, params string[] captions) =>
            All(parent).OfType<Button>().First(b => captions.Contains(b.Text.Replace("&", "")));

        public static IEnumerable<Control> All(Control parent) =>
            parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

        public void Dispose()
        {
            Host.Close();
            Host.Dispose();
        }
    }

    /// <summary>
    /// Mono's WebBrowser has no HTML engine here, so its DocumentText reads back empty. Put in place
    /// of the browser's engine, this keeps the page it is given, and DocumentText reads it back; it
    /// stands for the document, its elements and the navigation too, doing nothing there.
    /// </summary>
    sealed class PageKeeper : System.Runtime.Remoting.Proxies.RealProxy, System.Runtime.Remoting.IRemotingTypeInfo
    {
        private string page = "";

        private PageKeeper() : base(Type.GetType("Mono.WebBrowser.IWebBrowser, Mono.WebBrowser")) { }

        public static WebBrowser Into(WebBrowser browser)
        {
            typeof(WebBrowserBase).GetField("webHost", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .SetValue(browser, new PageKeeper().GetTransparentProxy());
            return browser;
        }

        public string TypeName { get; set; }

        public bool CanCastTo(Type type, object o) => true;

        public override System.Runtime.Remoting.Messaging.IMessage Invoke(System.Runtime.Remoting.Messaging.IMessage message)
        {
            var call = (System.Runtime.Remoting.Messaging.IMethodCallMessage)message;
            Type type = ((System.Reflection.MethodInfo)call.MethodBase).ReturnType;
            object result = type.IsInterface ? GetTransparentProxy() : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
            if (call.MethodName == "set_OuterHTML") page = (string)call.Args[0];
            if (call.MethodName == "get_OuterHTML") result = page;
            return new System.Runtime.Remoting.Messaging.ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }
}
