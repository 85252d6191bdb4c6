// Part of the stand-in host (see Program.cs): the main window and the host's plug-in API.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using Invelos.DVDProfilerPlugin;

namespace Host
{
    public class HostForm : Form, IDVDProfilerAPI
    {
        private delegate int SetParentFunction(int child, int parent);
        private delegate int IsWindowVisibleFunction(int window);

        [DllImport("libuser32.so")]
        private static extern void RegisterWindowFunctions(SetParentFunction setParent, IsWindowVisibleFunction isWindowVisible);

        // Kept in fields so that the collector leaves the delegates that user32 calls alive.
        private static readonly SetParentFunction SetParentCallback = SetParentOf;
        private static readonly IsWindowVisibleFunction IsWindowVisibleCallback = IsVisible;

        private readonly string mCollectionFile;
        private readonly XmlDocument mCollection = new XmlDocument();
        private readonly MenuStrip mMenu = new MenuStrip();
        private readonly ToolStrip mToolbar = new ToolStrip();
        private readonly ContextMenuStrip mProfileMenu = new ContextMenuStrip();
        private readonly ListView mProfiles = new ListView { View = View.Details, CheckBoxes = true, FullRowSelect = true, MultiSelect = false, Dock = DockStyle.Fill, HideSelection = false };
        private readonly ToolStripStatusLabel mNotification = new ToolStripStatusLabel();
        private readonly Dictionary<string, ToolStripMenuItem> mMenuItems = new Dictionary<string, ToolStripMenuItem>();
        private readonly Dictionary<string, byte[]> mLargeGlyphs = new Dictionary<string, byte[]>();
        private readonly Dictionary<string, ToolStripButton> mToolbarButtons = new Dictionary<string, ToolStripButton>();
        private readonly HashSet<int> mEvents = new HashSet<int>();
        private IDVDProfilerPlugin mPlugin;
        private int mLastToken;
        private string mLastError = "";

        /// <summary>What ShowNotification showed, newest last.</summary>
        public readonly List<string> Notifications = new List<string>();

        public HostForm(string collectionFile)
        {
            RegisterWindowFunctions(SetParentCallback, IsWindowVisibleCallback);
            mCollectionFile = Path.GetFullPath(collectionFile);
            Text = "Collection - " + Path.GetFileName(mCollectionFile);
            Size = new Size(700, 500);

            mProfiles.Columns.Add("Title", 300);
            mProfiles.Columns.Add("Year", 60);
            mProfiles.Columns.Add("ID", 150);
            ReadCollection();
            mProfiles.ContextMenuStrip = mProfileMenu;
            mProfiles.SelectedIndexChanged += (sender, e) =>
            {
                if (mProfiles.SelectedItems.Count > 0) SendEvent(400, mProfiles.SelectedItems[0].SubItems[2].Text);
            };
            foreach (string menu in new[] { "File", "View", "Collection", "Tools", "Cast", "Crew" }) mMenu.Items.Add(menu);
            HostItem("File", "Reload Collection", ReloadCollection);
            HostItem("File", "Back Up Collection", BackUpCollection);
            HostItem("View", "Interface Color...", ChooseInterfaceColor);
            HostItem("View", "Page Variables", ShowPageVariables);
            HostItem("Tools", "Plug-in Options", () => SendEvent(101, null));
            // The persons of the displayed profile; choosing one sends 430 (cast) or 431 (crew) with its index.
            foreach (ToolStripMenuItem persons in mMenu.Items.OfType<ToolStripMenuItem>().Where(m => m.Text == "Cast" || m.Text == "Crew"))
            {
                persons.DropDownItems.Add("");
                persons.DropDownOpening += (sender, e) =>
                {
                    persons.DropDownItems.Clear();
                    bool cast = persons.Text == "Cast";
                    string[] names = ((DVDInfo)GetDisplayedDVD())?.Names(cast) ?? new string[0];
                    for (int i = 0; i < names.Length; i++)
                    {
                        int index = i;
                        persons.DropDownItems.Add(names[i], null, (s, a) => SendEvent(cast ? 430 : 431, index));
                    }
                };
            }

            var status = new StatusStrip();
            status.Items.Add(mNotification);
            Controls.Add(mProfiles);
            Controls.Add(mToolbar);
            Controls.Add(mMenu);
            Controls.Add(status);
            MainMenuStrip = mMenu;
            FormClosing += (sender, e) =>
            {
                SendEvent(1, null);
                mPlugin?.Unload();
            };
        }

        private void HostItem(string path, string caption, Action action) => MenuItems(0, path).Add(caption, null, (sender, e) => action());

        private IEnumerable<DVDInfo> Profiles() => mProfiles.Items.Cast<ListViewItem>().Select(i => (DVDInfo)i.Tag);

        private void ReadCollection()
        {
            mCollection.Load(mCollectionFile);
            mProfiles.Items.Clear();
            foreach (XmlElement dvd in mCollection.SelectNodes("/Collection/DVD"))
            {
                var info = new DVDInfo(dvd);
                mProfiles.Items.Add(new ListViewItem(new[] { info.GetTitle(), info.GetProductionYear().ToString(), info.GetProfileID() }) { Tag = info });
            }
        }

        /// <summary>
        /// Reads the collection file again after it was edited: 402 (profile changed) goes out for
        /// each new or changed profile, 415 (profile deleted) for each one that is gone, then 206
        /// (collection reloaded).
        /// </summary>
        private void ReloadCollection()
        {
            Dictionary<string, string> before = Profiles().ToDictionary(d => d.GetProfileID(), d => d.GetXML(true));
            ReadCollection();
            foreach (DVDInfo dvd in Profiles())
            {
                if (!before.TryGetValue(dvd.GetProfileID(), out string xml) || xml != dvd.GetXML(true)) SendEvent(402, dvd.GetProfileID());
            }
            foreach (string removed in before.Keys.Except(Profiles().Select(d => d.GetProfileID()))) SendEvent(415, removed);
            SendEvent(206, null);
        }

        /// <summary>Copies the collection file beside it (.bak); plug-ins close their databases meanwhile (800, then 801, or 802 on failure).</summary>
        private void BackUpCollection()
        {
            SendEvent(800, null);
            try
            {
                File.Copy(mCollectionFile, mCollectionFile + ".bak", true);
                SendEvent(801, null);
                ShowNotification("Collection backed up to " + mCollectionFile + ".bak", "Back Up");
            }
            catch (Exception ex)
            {
                SendEvent(802, null);
                ShowNotification(ex.Message, "Back Up");
            }
        }

        /// <summary>The chosen colour becomes that of the host's lists and window (interface colours 0 and 2); then 700.</summary>
        private void ChooseInterfaceColor()
        {
            var dialog = new ColorDialog { Color = mProfiles.BackColor };
            if (dialog.ShowDialog(this) != DialogResult.OK) return;
            mProfiles.BackColor = BackColor = dialog.Color;
            SendEvent(700, null);
        }

        /// <summary>The script the host puts into the displayed profile's HTML page: the plug-in's function section, then its data section; nothing while no profile is displayed.</summary>
        private void ShowPageVariables()
        {
            var plugin = (IDVDProfilerDataAwarePlugin)mPlugin;
            IDVDInfo dvd = GetDisplayedDVD();
            if (dvd == null) return;
            var text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill,
                Text = (plugin.GetHTMLForDPVarsFunctionSection() + "\n" + plugin.GetHTMLForDPVarsDataSection(dvd, null)).Replace("\r\n", "\n").Replace("\n", "\r\n") };
            var window = new Form { Text = "Page Variables - " + dvd.GetTitle(), Size = new Size(600, 400), Owner = this };
            window.Controls.Add(text);
            window.Show();
        }

        public void LoadPlugin(IDVDProfilerPlugin plugin)
        {
            mPlugin = plugin;
            mPlugin.Load(this);
        }

        /// <summary>Hands an event to the plug-in when it registered for it.</summary>
        public void SendEvent(int eventType, object eventData)
        {
            if (mEvents.Contains(eventType)) mPlugin.HandleEvent(eventType, eventData);
        }

        /// <summary>The items of the main menu (by path) or of the profile context menu.</summary>
        public ToolStripItemCollection MenuItems(int menuID, string parentPath)
        {
            if (menuID == 1) return mProfileMenu.Items;
            ToolStripItemCollection items = mMenu.Items;
            foreach (string part in parentPath.Split('\\'))
            {
                var menu = items.OfType<ToolStripMenuItem>().FirstOrDefault(i => i.Text == part);
                if (menu == null) items.Add(menu = new ToolStripMenuItem(part));
                items = menu.DropDownItems;
            }
            return items;
        }

        private DVDInfo Profile(string profileID) => Profiles().FirstOrDefault(d => d.GetProfileID() == profileID);

        private static int SetParentOf(int child, int parent)
        {
            Control childControl = Control.FromHandle(new IntPtr(child));
            Control parentControl = Control.FromHandle(new IntPtr(parent));
            if (childControl == null || parentControl == null) return 0;
            if (childControl is Form form) form.TopLevel = false;
            childControl.Parent = parentControl;
            return parent;
        }

        private static int IsVisible(int window)
        {
            return Control.FromHandle(new IntPtr(window))?.Visible == true ? 1 : 0;
        }

        #region IDVDProfilerAPI
        public void RegisterForEvent(int EventType) => mEvents.Add(EventType);

        public string RegisterMenuItem(int FormID, int MenuID, string ParentMenuPath, string MenuCaption, int ActionID)
        {
            return RegisterMenuItemA(FormID, MenuID, ParentMenuPath, MenuCaption, ActionID, "", 0, 0, false);
        }

        /// <summary>
        /// The item goes after the sibling captioned RelativeItemCaption (before it with InsertBefore),
        /// else last. A click flips its check mark, then sends event 100 with its action ID.
        /// </summary>
        public string RegisterMenuItemA(int FormID, int MenuID, string ParentMenuPath, string MenuCaption, int ActionID,
                                        string RelativeItemCaption, int ShortcutKey, int ShortcutModifiers, bool InsertBefore)
        {
            var item = new ToolStripMenuItem(MenuCaption);
            item.Click += (sender, e) =>
            {
                item.Checked = !item.Checked;
                mPlugin.HandleEvent(100, ActionID);
            };
            if (ShortcutKey != 0)
            {
                // The modifier bits are 0x2000 Shift, 0x4000 Ctrl, 0x8000 Alt.
                item.ShortcutKeys = (Keys)ShortcutKey | ((ShortcutModifiers & 0x2000) != 0 ? Keys.Shift : 0)
                    | ((ShortcutModifiers & 0x4000) != 0 ? Keys.Control : 0) | ((ShortcutModifiers & 0x8000) != 0 ? Keys.Alt : 0);
            }
            ToolStripItemCollection items = MenuItems(MenuID, ParentMenuPath);
            ToolStripItem relative = items.Cast<ToolStripItem>().FirstOrDefault(i => i.Text == RelativeItemCaption);
            if (relative == null) items.Add(item);
            else items.Insert(items.IndexOf(relative) + (InsertBefore ? 0 : 1), item);

            string token = "M" + (++mLastToken);
            mMenuItems[token] = item;
            return token;
        }

        public void UnregisterMenuItem(string MenuToken)
        {
            if (!mMenuItems.TryGetValue(MenuToken, out ToolStripMenuItem item)) return;
            RemoveMenuItemFromToolbar(MenuToken, "");
            // A submenu left empty goes too, up to the main menu's own entries.
            ToolStripItem parent = item.OwnerItem;
            item.Owner?.Items.Remove(item);
            while (parent is ToolStripMenuItem submenu && submenu.DropDownItems.Count == 0 && submenu.Owner != mMenu)
            {
                parent = submenu.OwnerItem;
                submenu.Owner.Items.Remove(submenu);
            }
            mMenuItems.Remove(MenuToken);
        }

        public bool GetRegisteredMenuItemChecked(string MenuToken) => mMenuItems.TryGetValue(MenuToken, out ToolStripMenuItem item) && item.Checked;

        public void SetRegisteredMenuItemChecked(string MenuToken, bool Checked)
        {
            if (mMenuItems.TryGetValue(MenuToken, out ToolStripMenuItem item)) item.Checked = Checked;
        }

        public void SetMenuGlyph(string MenuToken, byte[] LargeGlyph, byte[] SmallGlyph, string Caption, string Hint)
        {
            ToolStripMenuItem item = mMenuItems[MenuToken];
            item.Image = Image.FromStream(new MemoryStream(SmallGlyph));
            item.ToolTipText = Hint;
            mLargeGlyphs[MenuToken] = LargeGlyph;
        }

        public void AssignMenuItemToToolbar(string MenuToken, string ToolbarName, bool Visible)
        {
            ToolStripMenuItem item = mMenuItems[MenuToken];
            var button = new ToolStripButton(item.Text) { ToolTipText = item.ToolTipText, Visible = Visible };
            if (mLargeGlyphs.TryGetValue(MenuToken, out byte[] glyph)) button.Image = Image.FromStream(new MemoryStream(glyph));
            button.Click += (sender, e) => item.PerformClick();
            RemoveMenuItemFromToolbar(MenuToken, ToolbarName);
            mToolbarButtons[MenuToken] = button;
            mToolbar.Items.Add(button);
        }

        public void RemoveMenuItemFromToolbar(string MenuToken, string ToolbarName)
        {
            if (!mToolbarButtons.TryGetValue(MenuToken, out ToolStripButton button)) return;
            mToolbar.Items.Remove(button);
            mToolbarButtons.Remove(MenuToken);
        }

        public IDVDProfilerPluginHostWindow CreateHostWindow(string Caption) => new HostWindow(this, Caption);

        public IDVDInfo GetDisplayedDVD()
        {
            ListViewItem item = mProfiles.SelectedItems.Count > 0 ? mProfiles.SelectedItems[0] : mProfiles.Items.Cast<ListViewItem>().FirstOrDefault();
            return (DVDInfo)item?.Tag;
        }

        public object GetFlaggedProfileIDs() => mProfiles.Items.Cast<ListViewItem>().Where(i => i.Checked).Select(i => i.SubItems[2].Text).ToArray();

        public object GetAllProfileIDs() => mProfiles.Items.Cast<ListViewItem>().Select(i => i.SubItems[2].Text).ToArray();

        public void DVDByProfileID(out IDVDInfo DVD, string ProfileID, int CollectionIndex, int Flags)
        {
            DVD = Profile(ProfileID);
            if (DVD == null) mLastError = "No profile with ID " + ProfileID;
        }

        /// <summary>Colour 0 is the colour of lists, the others that of the window, as 0xRRGGBB.</summary>
        public int GetInterfaceColor(int ColorIndex) => (ColorIndex == 0 ? mProfiles.BackColor : BackColor).ToArgb() & 0xFFFFFF;

        public object GetCastHeadshot(string FirstName, string MiddleName, string LastName, int BirthYear) => Headshot("Cast", FirstName, MiddleName, LastName);

        public object GetCrewHeadshot(string FirstName, string MiddleName, string LastName, int BirthYear) => Headshot("Crew", FirstName, MiddleName, LastName);

        /// <summary>Headshots/Cast or Headshots/Crew beside the collection file, "First Middle Last.jpg".</summary>
        private object Headshot(string folder, params string[] nameParts)
        {
            string name = string.Join(" ", nameParts.Where(p => !string.IsNullOrEmpty(p)));
            string file = Path.Combine(Path.GetDirectoryName(mCollectionFile), "Headshots", folder, name + ".jpg");
            return File.Exists(file) ? File.ReadAllBytes(file) : null;
        }

        public void ShowNotification(string Message, string Title)
        {
            Notifications.Add(Title + ": " + Message);
            mNotification.Text = Title + ": " + Message;
        }

        public string GetLastError() => mLastError;
        #endregion
    }
}
