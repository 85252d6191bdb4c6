/*
 * Connects the host collection program to a separate viewer database as a COM-registered plugin.
 * Load subscribes to host events and builds the menus. Every host notification then arrives in
 * HandleEvent, which sends menu clicks (event 100, carrying the action IDs given at registration)
 * to HandleMenuClick and sends profile, selection, window and shutdown events to the handlers
 * below. ReloadCCV creates the database object mCCVDB, either on first need through LoadCCV or on
 * events 200 and 206; it also builds the five docked panels and re-registers the menus so their
 * labels are translated. Menu check marks, read back through the host, hold the plugin's on/off
 * states and are written to the user settings when the plugin unloads.
 */
using Invelos.DVDProfilerPlugin;
using CCViewerUI;
using CCViewerDb;
using CCVAwards;
using CCVHTMLInfos;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace CCVPlugin
{
	[ComVisible(true), Guid("D09FF13D-95BE-4028-96D9-A71B129A72AA")]
	public partial class CCVMain : IDVDProfilerPlugin, IDVDProfilerPluginInfo, IDVDProfilerDataAwarePlugin
	{
		/// <summary>
		/// Host interface stored by Load. Every menu, event and profile call below goes through it,
		/// so those members depend on Load having run first.
		/// </summary>
		private IDVDProfilerAPI DVDProfilerAPI;
		
		/// <summary>
		/// Host windows that carry the five panels. Each is created by its Open...Panel method,
		/// closed and set to null on event 1 and in Unload, and checked for null before use there.
		/// </summary>
		private IDVDProfilerPluginHostWindow HostAwardWin;
		private IDVDProfilerPluginHostWindow HostInfoWin;
		private IDVDProfilerPluginHostWindow HostEpisodesWin;
		private IDVDProfilerPluginHostWindow HostCastWin;
		private IDVDProfilerPluginHostWindow HostCrewWin;
		
		/// <summary>
		/// Path of the viewer database file. LoadCCV and ReloadCCV read it from settings, and it is
		/// replaced when the user selects or creates a database; events 801 and 802 reopen the file
		/// from it.
		/// </summary>
		private string DatabasePath;
		
		/// <summary>
		/// Viewer database object. It stays null until ReloadCCV runs and is replaced by a new
		/// instance on each reload; the panel forms and mTools receive this reference, so each
		/// reload has to hand the new instance to them again.
		/// </summary>
		private clsCCVDB mCCVDB;
		/// <summary>
		/// Helper that fills the episode, cast and crew lists and runs the online updates.
		/// ReloadCCV points its CCVDB at the current database object.
		/// </summary>
		private clsCCVTools mTools = new clsCCVTools();
		
		/// <summary>
		/// Tokens the host returns when each menu item is registered. They stay empty until
		/// RegisterMenuItems runs and are the only handle for checking, toolbar placement and
		/// unregistering the item.
		/// </summary>
		private string MenuTokenPanelAwards = "";
		private string MenuTokenSelectDatabase = "";
		private string MenuTokenCreateDatabase = "";
		private string MenuTokenImportAwardFiles = "";
		private string MenuTokenSyncCCV = "";
		private string MenuTokenSyncFlagged = "";
		private string MenuTokenPanelInfos = "";
		private string MenuTokenEditAwards = "";
		private string MenuTokenUpdateAwards = "";
		private string MenuTokenExportAwards = "";
		private string MenuTokenEditAdditionalInfo = "";
		private string MenuTokenEditAdditionalInfoMain = "";
		private string MenuTokenPanelEpisodes = "";
		private string MenuTokenAssignEpisodes = "";
		private string MenuTokenAssignEpisodesMain = "";
		private string MenuTokenPanelCast = "";
		private string MenuTokenPanelCrew = "";
		private string MenuTokenUpdateTV = "";
		private string MenuTokenUseOriginalTitle = "";
		private string MenuTokenImportTVSeries = "";
		private string MenuTokenShowCCVSyncButton = "";
		private string MenuTokenUseTranslation = "";
		private string MenuTokenUpdateTranslation = "";
		private string MenuTokenEditTranslation = "";
		private string MenuTokenExportTranslation = "";
		private string MenuTokenImportTranslation = "";
		private string MenuTokenExportHeadshots = "";
		private string MenuTokenExportDatabase = "";
		private string MenuTokenSearchPersonAwards = "";
		private string MenuTokenChangeAwardsBackgroundColor = "";
		
		/// <summary>
		/// Action IDs given to the host with each menu item. A click comes back as event 100
		/// carrying one of these values, which HandleMenuClick compares. The two Edit Additional
		/// Info entries share one ID, as do the two Assign Episodes entries, so each pair runs the
		/// same branch.
		/// </summary>
		private const int cMenuAIDPanelAwards = 1;
		private const int cMenuAIDSelectDatabase = 2;
		private const int cMenuAIDCreateDatabase = 3;
		private const int cMenuAIDImportAwardFiles = 4;
		private const int cMenuAIDSyncCCV = 7;
		private const int cMenuAIDSyncFlagged = 8;
		private const int cMenuAIDPanelInfos = 9;
		private const int cMenuAIDEditAwards = 10;
		private const int cMenuAIDUpdateAwards = 11;
		private const int cMenuAIDExportAwards = 12;
		private const int cMenuAIDEditAdditionalInfo = 13;
		private const int cMenuAIDPanelEpisodes = 14;
		private const int cMenuAIDAssignEpisodes = 15;
		private const int cMenuAIDPanelCast = 16;
		private const int cMenuAIDPanelCrew = 17;
		private const int cMenuAIDUpdateTV = 18;
		private const int cMenuAIDUseOriginalTitle = 19;
		private const int cMenuAIDImportTVSeries = 20;
		private const int cMenuAIDShowCCVSyncButton = 21;
		private const int cMenuAIDUseTranslation = 22;
		private const int cMenuAIDUpdateTranslation = 23;
		private const int cMenuAIDEditTranslation = 24;
		private const int cMenuAIDExportTranslation = 25;
		private const int cMenuAIDImportTranslation = 26;
		private const int cMenuAIDExportHeadshots = 27;
		private const int cMenuAIDExportDatabase = 28;
		private const int cMenuAIDSearchPersonAwards = 29;
		private const int cMenuAIDChangeAwardsBackgroundColor = 30;

		/// <summary>
		/// Win32 call that SetHostWinVisibleFlags uses to read whether a host panel is actually
		/// shown. Handles are passed as int because the host returns them as int.
		/// </summary>
		[DllImport("user32.dll")]
		private static extern bool IsWindowVisible(int hWnd);

		/// <summary>
		/// Win32 call that reparents a form's window into a host window; this is how each panel's
		/// form ends up inside its docked host window.
		/// </summary>
		[DllImport("user32.dll")]
		public static extern int SetParent(int child, int parent);

		/// <summary>
		/// Host window handles, kept so that event 302 can tell from its handle which panel was
		/// closed and uncheck the matching menu item.
		/// </summary>
		private int HandlePanelAward;
		private int HandlePanelInfos;
		private int HandlePanelEpisodes;
		private int HandlePanelCast;
		private int HandlePanelCrew;
	
		/// <summary>
		/// Forms placed inside the host windows. The episodes, cast and crew panels are plain forms
		/// holding one list each, which other methods find by control name (listEpisodes, listCast,
		/// listCrew).
		/// </summary>
		private frmAwards AwardForm;
		private frmInfos InfoForm;
		private Form EpisodesForm;
		private Form CastForm;
		private Form CrewForm;
		
		#region Constructors
		public CCVMain()
		{
			// Settings.Upgrade copies user settings from an earlier assembly version into the
			// current one. Clearing DoUpgrade and saving keeps this from running on the next
			// start.
			if (Properties.Settings.Default.DoUpgrade) 
			{
				Properties.Settings.Default.Upgrade();
				Properties.Settings.Default.DoUpgrade = false;
				Properties.Settings.Default.Save();
			}
		}
		#endregion

		#region Plugin data
		public int GetPluginAPIVersion()
		{
			// Plugin interface version reported to the host for this class.
			return 5;
		}

		public string GetName()
		{
			return "Cinematic Collection Viewer Plugin";
		}

		public string GetDescription()
		{
			// HTML description shown for the plugin; the inline style block sets its margins, font
			// and justification.
			return ("<html><head><style type='text/css'> body { margin: 10px; font: 10pt Arial; text-align: justify; }" +
				" p { margin: 0.5em auto }</style></head><body>" +
				"<p>Connection to <b>Cinematic Collection Viewer</b> database.</p>" +
				"<p>Needed for querying awards.</p>" +
				"<p>Refer to included readme.txt for further details.</p>" +
				"</body></html>");
		}
		public string GetAuthorName()
		{
			return "LordeTec";
		}
		public string GetAuthorWebsite()
		{
			return "http://www.plugin-author.example";
		}

		public int GetVersionMajor()
		{
			// Major and minor versions are read from the assembly version, so they change only
			// when that version changes.
			return GetType().Assembly.GetName().Version.Major;
		}
		public int GetVersionMinor()
		{
			return GetType().Assembly.GetName().Version.Minor;
		}
		#endregion

		#region Load, Unload, RegisterMenuItems
		public void Load(IDVDProfilerAPI DVDProAPI)
		{
			// Stores the host API, subscribes to the event numbers HandleEvent handles (every one
			// except 100, which arrives without a subscription here), then registers the menus.
			// mCCVDB is still null after construction, so GetString leaves these first labels
			// untranslated.
			DVDProfilerAPI = DVDProAPI;
			DVDProfilerAPI.RegisterForEvent(400);
			DVDProfilerAPI.RegisterForEvent(206);
			DVDProfilerAPI.RegisterForEvent(200);
			DVDProfilerAPI.RegisterForEvent(302);
			DVDProfilerAPI.RegisterForEvent(1);
			DVDProfilerAPI.RegisterForEvent(101);
			DVDProfilerAPI.RegisterForEvent(402);
			DVDProfilerAPI.RegisterForEvent(408);
			DVDProfilerAPI.RegisterForEvent(410);
			DVDProfilerAPI.RegisterForEvent(409);
			DVDProfilerAPI.RegisterForEvent(411);
			DVDProfilerAPI.RegisterForEvent(413);
			DVDProfilerAPI.RegisterForEvent(414);
			DVDProfilerAPI.RegisterForEvent(404);
			DVDProfilerAPI.RegisterForEvent(405);
			DVDProfilerAPI.RegisterForEvent(406);
			DVDProfilerAPI.RegisterForEvent(412);
			DVDProfilerAPI.RegisterForEvent(416);
			DVDProfilerAPI.RegisterForEvent(415);
			DVDProfilerAPI.RegisterForEvent(418);
			DVDProfilerAPI.RegisterForEvent(419);
			DVDProfilerAPI.RegisterForEvent(420);
			DVDProfilerAPI.RegisterForEvent(421);
			DVDProfilerAPI.RegisterForEvent(422);
			DVDProfilerAPI.RegisterForEvent(423);
			DVDProfilerAPI.RegisterForEvent(424);
			DVDProfilerAPI.RegisterForEvent(425);
			DVDProfilerAPI.RegisterForEvent(426);
			DVDProfilerAPI.RegisterForEvent(427);
			DVDProfilerAPI.RegisterForEvent(800);
			DVDProfilerAPI.RegisterForEvent(801);
			DVDProfilerAPI.RegisterForEvent(802);
			DVDProfilerAPI.RegisterForEvent(700);
			DVDProfilerAPI.RegisterForEvent(430);
			DVDProfilerAPI.RegisterForEvent(431);

			RegisterMenuItems();
		}

		/// <summary>
		/// Registers every menu item and keeps its token. Labels pass through GetString, so calling
		/// this again after the database opens or after the translation changes replaces the texts.
		/// It then restores check marks from settings for the toggles and from the real window
		/// visibility for the panel items.
		/// </summary>
		void RegisterMenuItems()
		{
			MenuTokenPanelAwards = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("View\\Windows"), GetString("Awards"), cMenuAIDPanelAwards);
			MenuTokenSelectDatabase = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin"), GetString("Select Database..."), cMenuAIDSelectDatabase);
			MenuTokenCreateDatabase = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin"), GetString("Create Database..."), cMenuAIDCreateDatabase);
			MenuTokenSyncCCV = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Sync"), "Auto-Sync Viewer Profile", cMenuAIDSyncCCV);
			MenuTokenShowCCVSyncButton = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Sync"), GetString("Show CCV Sync Button"), cMenuAIDShowCCVSyncButton);
			MenuTokenSyncFlagged = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Collection\\Flagged"), GetString("Sync CCViewer Profile"), cMenuAIDSyncFlagged);
			MenuTokenPanelInfos = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("View\\Windows"), GetString("Additional Info"), cMenuAIDPanelInfos);
			MenuTokenUpdateAwards = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Awards"), GetString("Online Update..."), cMenuAIDUpdateAwards);
			MenuTokenEditAwards = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Awards"), GetString("Edit..."), cMenuAIDEditAwards);
			MenuTokenImportAwardFiles = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Awards"), GetString("Import..."), cMenuAIDImportAwardFiles);
			MenuTokenExportAwards = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Awards"), GetString("Export..."), cMenuAIDExportAwards);
			MenuTokenSearchPersonAwards = DVDProfilerAPI.RegisterMenuItemA(0, 0, GetString("Tools\\CCVPlugin\\Awards"), GetString("Search awards for person..."), cMenuAIDSearchPersonAwards, GetString("Export..."), 70, 24576, false);
			// Second registration of the Edit Additional Info action, this time with arguments 0,
			// 1 and no menu path, so the dialog can be reached from two places; both tokens are
			// unregistered in UnregisterMenuItems.
			MenuTokenEditAdditionalInfo = DVDProfilerAPI.RegisterMenuItem(0, 1, "", GetString("Edit Additional Info..."), cMenuAIDEditAdditionalInfo);
			MenuTokenEditAdditionalInfoMain = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Profile"), GetString("Edit Additional Info..."), cMenuAIDEditAdditionalInfo);
			MenuTokenPanelEpisodes = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("View\\Windows"), GetString("Episodes"), cMenuAIDPanelEpisodes);
			MenuTokenAssignEpisodesMain = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Profile"), GetString("Assign Episodes..."), cMenuAIDAssignEpisodes);
			// Same pattern as the additional-info pair: one action ID registered under the Tools
			// path and again with arguments 0, 1.
			MenuTokenAssignEpisodes = DVDProfilerAPI.RegisterMenuItem(0, 1, "", GetString("Assign Episodes..."), cMenuAIDAssignEpisodes);
			MenuTokenPanelCast = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("View\\Windows"), GetString("Cast (CCV)"), cMenuAIDPanelCast);
			MenuTokenPanelCrew = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("View\\Windows"), GetString("Crew (CCV)"), cMenuAIDPanelCrew);
			MenuTokenUpdateTV = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\TV Series"), GetString("Online Update..."), cMenuAIDUpdateTV);
			MenuTokenImportTVSeries = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\TV Series"), GetString("Import..."), cMenuAIDImportTVSeries);
			MenuTokenUseOriginalTitle = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\TV Series"), GetString("Use Original Episode Titles"), cMenuAIDUseOriginalTitle);
			MenuTokenUseTranslation = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Translation"), GetString("Use Translation"), cMenuAIDUseTranslation);
			MenuTokenUpdateTranslation = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Translation"), GetString("Online Update..."), cMenuAIDUpdateTranslation);
			MenuTokenEditTranslation = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Translation"), GetString("Edit..."), cMenuAIDEditTranslation);
			MenuTokenExportTranslation = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Translation"), GetString("Export..."), cMenuAIDExportTranslation);
			MenuTokenImportTranslation = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin\\Translation"), GetString("Import..."), cMenuAIDImportTranslation);
			MenuTokenExportHeadshots = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin"), GetString("Export Headshots..."), cMenuAIDExportHeadshots);
			MenuTokenChangeAwardsBackgroundColor = DVDProfilerAPI.RegisterMenuItem(0, 0, GetString("Tools\\CCVPlugin"), GetString("Change Background Color..."), cMenuAIDChangeAwardsBackgroundColor);
			
			// Registered with the extended call; the extra label argument names the existing
			// Export Profile Database entry, passed untranslated.
			MenuTokenExportDatabase = DVDProfilerAPI.RegisterMenuItemA(0, 0, GetString("File"), GetString("Export Profile Database including Viewer data..."), cMenuAIDExportDatabase, "Export Profile Database...", 0, 0, false);
			
			// The host takes menu glyphs as byte arrays, so the large and small bitmaps from the
			// resources are converted with ImageConverter before SetMenuGlyph.
			System.Drawing.ImageConverter icConvert = new System.Drawing.ImageConverter();
			DVDProfilerAPI.SetMenuGlyph(MenuTokenSyncFlagged, (byte[])icConvert.ConvertTo(Properties.Resources.CCVProfileSyncLarge, typeof(byte[])), (byte[])icConvert.ConvertTo(Properties.Resources.CCVProfileSyncSmall, typeof(byte[])), GetString("Sync CCViewer Profile"), GetString("Transfer flagged Profiles to Viewer database"));

			// The toolbar button is placed only when the saved setting asks for it, and its menu
			// item is checked to match, so the toggle branch in HandleMenuClick starts from the
			// right state.
			if (Properties.Settings.Default.ShowCCVSyncButton)
			{
				DVDProfilerAPI.AssignMenuItemToToolbar(MenuTokenSyncFlagged, "LordeTec", true);
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenShowCCVSyncButton, true);
			}
			// The check marks of these toggles hold the live state; UnregisterMenuItems copies
			// them back into the same settings.
			DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenSyncCCV, Properties.Settings.Default.SyncCCV);
			DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenUseOriginalTitle, Properties.Settings.Default.UseOriginalTitle);
			DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenUseTranslation, Properties.Settings.Default.UseTranslation);

			// Runs after registration because the new tokens are the ones that get checked; host
			// windows created by an earlier ReloadCCV decide each panel item's check mark.
			SetHostWinVisibleFlags();
		}

		/// <summary>
		/// Shows an error message of the viewer database. Its arguments fill the message; an
		/// argument after those it uses is the title, filled by the ones after it.
		/// </summary>
		private void ShowErrorMessage(object sender, ProgressEventArgs e)
		{
			// A null argument list is treated as empty, so a message without placeholders still
			// shows with the default title.
			object[] Args = e.MessageArguments ?? new object[0];
			int Used = 0;
			foreach (System.Text.RegularExpressions.Match Placeholder in System.Text.RegularExpressions.Regex.Matches(e.Message, @"\{(\d+)"))
			{
				Used = Math.Max(Used, int.Parse(Placeholder.Groups[1].Value) + 1);
			}
			string Title = Args.Length > Used ? String.Format(Args[Used].ToString(), Args.Skip(Used + 1).ToArray()) : "";
			// The translated message is formatted with the whole argument array, and String.Format
			// ignores the trailing title arguments. Without a title argument the box is titled
			// with the translated word Error.
			MessageBox.Show(String.Format(GetString(e.Message), Args), Title == "" ? GetString("Error") : Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		private string GetString(string OriginalString)
		{
			// Translates through the viewer database only while one is open. With no database
			// object, or a closed one, the text comes back unchanged, which is why early labels
			// stay untranslated until the menus are re-registered.
			if (mCCVDB == null)
			{
				return OriginalString;
			}
			else if (!mCCVDB.IsDBOpen)
			{
				return OriginalString;
			}
			else
			{
				return mCCVDB.GetString(OriginalString);
			}
		}

		void UnregisterMenuItems()
		{
			//Save settings
			Properties.Settings.Default.SyncCCV = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenSyncCCV);
			Properties.Settings.Default.UseOriginalTitle = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseOriginalTitle);
			Properties.Settings.Default.ShowCCVSyncButton = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenShowCCVSyncButton);
			Properties.Settings.Default.UseTranslation = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseTranslation);

			// The toolbar button is removed whether or not it was shown.
			DVDProfilerAPI.RemoveMenuItemFromToolbar(MenuTokenSyncFlagged, "LordeTec");

			DVDProfilerAPI.UnregisterMenuItem(MenuTokenPanelAwards);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenSelectDatabase);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenCreateDatabase);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenImportAwardFiles);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenSyncCCV);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenShowCCVSyncButton);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenSyncFlagged);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenPanelInfos);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenEditAwards);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenUpdateAwards);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenExportAwards);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenEditAdditionalInfo);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenEditAdditionalInfoMain);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenPanelEpisodes);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenAssignEpisodesMain);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenAssignEpisodes);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenPanelCast);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenPanelCrew);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenUpdateTV);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenUseOriginalTitle);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenImportTVSeries);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenUseTranslation);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenUpdateTranslation);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenEditTranslation);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenExportTranslation);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenImportTranslation);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenExportHeadshots);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenExportDatabase);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenSearchPersonAwards);
			DVDProfilerAPI.UnregisterMenuItem(MenuTokenChangeAwardsBackgroundColor);
		}
		
		public void Unload()
		{
			// Unregisters the menus first so their check states are captured, then closes the
			// panels and the database and saves the settings. mCCVDB is cleared last, so a later
			// Load starts without a database object.
			UnregisterMenuItems();
		
			if (HostAwardWin != null)
			{
				HostAwardWin.CloseWindow();
			}
			HostAwardWin = null;
			
			if (HostInfoWin != null)
			{
				HostInfoWin.CloseWindow();
			}
			HostInfoWin = null;

			if (HostEpisodesWin != null)
			{
				HostEpisodesWin.CloseWindow();
			}
			HostEpisodesWin = null;

			if (HostCastWin != null)
			{
				HostCastWin.CloseWindow();
			}
			HostCastWin = null;

			if (HostCrewWin != null)
			{
				HostCrewWin.CloseWindow();
			}
			HostCrewWin = null;

			if (mCCVDB != null)
			{
				if (mCCVDB.IsDBOpen)
				{
					mCCVDB.Close();
				}
			}
			Properties.Settings.Default.Save();
			mCCVDB = null;
		}
		#endregion

		#region Events
		public void HandleEvent(int EventType, object EventData)
		{
			// Single entry point for host notifications. The type of EventData depends on the
			// event: an int action ID for 100, a profile ID string for the profile-change group
			// and for 415, a window handle for 302, and a list index for 430 and 431.
			switch (EventType)
			{
				case 100:
					HandleMenuClick((int)EventData);
					break;
				case 400:
					HandleDVDSelected();
					break;
				// Each of these events passes a profile ID to HandleDVDChange, which copies the
				// profile into the viewer database only while Auto-Sync is checked.
				case 402:
				case 404:
				case 405:
				case 406:
				case 408:
				case 409:
				case 410:
				case 411:
				case 412:
				case 413:
				case 414:
				case 416:
				case 418:
				case 419:
				case 420:
				case 421:
				case 422:
				case 423:
				case 424:
				case 425:
				case 426:
				case 427:
					HandleDVDChange((string)EventData);
					break;
				case 415:
					{
						// Makes sure a database is loaded, then marks the matching viewer profile
						// with a DeletedInDVDProfiler meta info and saves it. A profile the viewer
						// database does not know is ignored.
						LoadCCV();
						// Viewer profile IDs are the host profile ID prefixed with Key_, for
						// example host ID 123 gives Key_123.
						string profileID = "Key_" + (string)EventData;
						clsCCVProfile ccvProfile = mCCVDB.GetProfiles().get_ItemByID(profileID);
						if (ccvProfile != null)
						{
							ccvProfile.MetaInfos.AddOrUpdateInfo("DeletedInDVDProfiler", "true");
							mCCVDB.SaveToDB(ccvProfile.MetaInfos, profileID, true);
						}
					}
					break;
				case 206:
					// Both events rebuild the database object, the panels and the menus through
					// ReloadCCV.
					ReloadCCV();
					break;
				case 200:
					ReloadCCV();
					break;
				case 302:
					// EventData is a host window handle. It is compared with the handles saved
					// when the panels were created, and the matching panel's menu item is
					// unchecked so the check mark follows the closed window.
					if (HandlePanelAward == Convert.ToInt32(EventData))
					{
						DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelAwards, false);
					}
					else if (HandlePanelInfos == Convert.ToInt32(EventData))
					{
						DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelInfos, false);
					}
					else if (HandlePanelEpisodes == Convert.ToInt32(EventData))
					{
						DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelEpisodes, false);
					}
					else if (HandlePanelCast == Convert.ToInt32(EventData))
					{
						DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelCast, false);
					}
					else if (HandlePanelCrew == Convert.ToInt32(EventData))
					{
						DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelCrew, false);
					}
					break;
				case 1:
					// Closes the database and every host panel and clears the window fields.
					// ReloadCCV raises this event itself before it builds new ones, so old panels
					// are not left open beside the new ones.
					if (mCCVDB != null)
					{
						if (mCCVDB.IsDBOpen)
						{
							mCCVDB.Close();
						}
					}
					if (HostAwardWin != null)
					{
						HostAwardWin.CloseWindow();
					}
					HostAwardWin = null;

					if (HostInfoWin != null)
					{
						HostInfoWin.CloseWindow();
					}
					HostInfoWin = null;

					if (HostEpisodesWin != null)
					{
						HostEpisodesWin.CloseWindow();
					}
					HostEpisodesWin = null;

					if (HostCastWin != null)
					{
						HostCastWin.CloseWindow();
					}
					HostCastWin = null;

					if (HostCrewWin != null)
					{
						HostCrewWin.CloseWindow();
					}
					HostCrewWin = null;
					break;
				case 101:
					// The host's settings request only points the user to the plugin's own Tools
					// menu.
					System.Windows.Forms.MessageBox.Show(GetString("Please use Tools->CCVPlugin for user settings"));
					break;
				case 800:
					// Closes the database but keeps the object, so events 801 and 802 can reopen
					// the same file from DatabasePath.
					if (mCCVDB.IsDBOpen)
					{
						mCCVDB.Close();
					}
					break;
				case 801:
				case 802:
					// Reopens the database at the last known path unless that path is empty.
					if (DatabasePath != "")
					{
						mCCVDB.Open(DatabasePath);
					}
					break;
				case 700:
					{
						// Recolours each panel form that exists. The background colour menu item
						// also raises this event after it saves a new colour.
						if (AwardForm != null)
						{
							ColorForm(AwardForm);
						}
						if (InfoForm != null)
						{
							ColorForm(InfoForm);
						}
						if (EpisodesForm != null)
						{
							ColorForm(EpisodesForm);
						}
						if (CastForm != null)
						{
							ColorForm(CastForm);
						}
						if (CrewForm != null)
						{
							ColorForm(CrewForm);
						}
					}
					break;
				case 430:
					// Cast (true) or crew (false) selection in the host, with the selected list
					// index as data.
					HandlePersonSelectedProfiler(true, (int)EventData);
					break;
				case 431:
					HandlePersonSelectedProfiler(false, (int)EventData);
					break;
			}
		}
		#endregion

		#region CCV functions
		/// <summary>
		/// Makes sure a database object exists and is open. A missing object goes through
		/// ReloadCCV, which opens the file itself and builds the panels. An existing but closed
		/// object is reopened from the saved path, and the notice appears only when that file does
		/// not exist.
		/// </summary>
		private void LoadCCV()
		{	
			//load database connection
			if (mCCVDB == null)
			{
				ReloadCCV();
			}
			
			if (!mCCVDB.IsDBOpen)
			{
				DatabasePath = Properties.Settings.Default.DatabasePath;
				if (System.IO.File.Exists(DatabasePath))
				{
					mCCVDB.Open(DatabasePath);
					return;
				}
				System.Windows.Forms.MessageBox.Show(GetString("No Cinematic Collection Viewer Database set!"));
			}
		}

		/// <summary>
		/// The order matters. The database must be opened before the panels are created and the
		/// menus are re-registered, so that their titles and labels are translated. Each call
		/// first closes the database and the host windows of the call before (event 1), then
		/// creates new ones.
		/// </summary>
		private void ReloadCCV()
		{
			HandleEvent(1, null);
			mCCVDB = new clsCCVDB();
			mTools.CCVDB = mCCVDB;
			DatabasePath = Properties.Settings.Default.DatabasePath;
			if (System.IO.File.Exists(DatabasePath))
			{
				mCCVDB.Open(DatabasePath);
			}
			else
			{
				System.Windows.Forms.MessageBox.Show(GetString("No Cinematic Collection Viewer Database set!"));
			}
			// UseTranslation is read from the current menu check before the panels are created, so
			// the panel titles and labels use it; the token here still comes from the earlier
			// registration.
			mCCVDB.UseTranslation = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseTranslation);
			OpenAwardPanel();
			OpenInfoPanel();
			OpenEpisodesPanel();
			OpenCastPanel();
			OpenCrewPanel();
			// The menus are rebuilt last so their labels come from the database that is now open
			// and the panel check marks come from the new host windows.
			UnregisterMenuItems();
			RegisterMenuItems();
		}
		
		// -------------------------------------------------------------------------------------------
		private void SetHostWinVisibleFlags()
		{
			// Sets each panel's menu check mark from whether its host window is visible. Panels
			// not created yet leave their item's mark as it is.
			bool Checked;
			if (HostAwardWin != null)
			{
				Checked = IsWindowVisible(HostAwardWin.GetWindowHandle());
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelAwards, Checked);
			}
			if (HostInfoWin != null)
			{
				Checked = IsWindowVisible(HostInfoWin.GetWindowHandle());
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelInfos, Checked);
			}
			if (HostEpisodesWin != null)
			{
				Checked = IsWindowVisible(HostEpisodesWin.GetWindowHandle());
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelEpisodes, Checked);
			}
			if (HostCastWin != null)
			{
				Checked = IsWindowVisible(HostCastWin.GetWindowHandle());
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelCast, Checked);
			}
			if (HostCrewWin != null)
			{
				Checked = IsWindowVisible(HostCrewWin.GetWindowHandle());
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelCrew, Checked);
			}
		}
		#endregion

		#region HandleMenuClick
		/// <summary>
		/// Dispatches a menu action ID to its branch; an ID that matches no branch does nothing.
		/// </summary>
		private void HandleMenuClick(int MenuEventID)
		{
			#region cMenuAIDPanelAwards
			if (MenuEventID == cMenuAIDPanelAwards)
			{
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelAwards, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelAwards));
				// The panel follows the item's check state as read from the host: checked shows
				// the host window, unchecked hides it. The same pattern repeats for the other four
				// panels.
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelAwards))
				{
					HostAwardWin.ShowWindow();
				}
				else
				{
					HostAwardWin.HideWindow();
				}
            }
			#endregion
			#region cMenuAIDPanelInfos
			else if (MenuEventID == cMenuAIDPanelInfos)
			{
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelInfos, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelInfos));
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelInfos))
				{
					HostInfoWin.ShowWindow();
				}
				else
				{
					HostInfoWin.HideWindow();
				}
            }
			#endregion
			#region cMenuAIDPanelEpisodes
			else if (MenuEventID == cMenuAIDPanelEpisodes)
			{
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelEpisodes, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelEpisodes));
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelEpisodes))
				{
					HostEpisodesWin.ShowWindow();
				}
				else
				{
					HostEpisodesWin.HideWindow();
				}
            }
			#endregion
			#region cMenuAIDPanelCast
			else if (MenuEventID == cMenuAIDPanelCast)
			{
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelCast, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCast));
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCast))
				{
					HostCastWin.ShowWindow();
				}
				else
				{
					HostCastWin.HideWindow();
				}
            }
			#endregion
			#region cMenuAIDPanelCrew
			else if (MenuEventID == cMenuAIDPanelCrew)
			{
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelCrew, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCrew));
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCrew))
				{
					HostCrewWin.ShowWindow();
				}
				else
				{
					HostCrewWin.HideWindow();
				}
            }
			#endregion
			#region cMenuAIDSelectDatabase
			else if (MenuEventID == cMenuAIDSelectDatabase)
			{
				// Opening the chosen file reuses the existing database object and stores the path
				// in settings. Both .mdb and .db3 files are accepted.
				OpenFileDialog dlgDatabaseSelect = new OpenFileDialog();
				dlgDatabaseSelect.FileName = DatabasePath;
				dlgDatabaseSelect.Filter = GetString("Viewer Database") + "|*.mdb;*.db3";
				dlgDatabaseSelect.Title = GetString("Select Viewer Database");
				if (dlgDatabaseSelect.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					DatabasePath = dlgDatabaseSelect.FileName;
					mCCVDB.Open(DatabasePath);
					Properties.Settings.Default.DatabasePath = DatabasePath;
					Properties.Settings.Default.Save();
				}
			}
			#endregion
			#region cMenuAIDCreateDatabase
			else if (MenuEventID == cMenuAIDCreateDatabase)
			{
				SaveFileDialog dlgDatabaseCreate = new SaveFileDialog();
				dlgDatabaseCreate.Filter = GetString("Viewer Database (Access)") + "|*.mdb|" + GetString("Viewer Database (SQLite)") + "|*.db3";
				dlgDatabaseCreate.DefaultExt = ".mdb";
				dlgDatabaseCreate.FileName = "ViewerDatabase.mdb";
				// With OverwritePrompt off, choosing an existing file gives no warning;
				// CreateDatabase receives that path as it is.
				dlgDatabaseCreate.OverwritePrompt = false;
				if (dlgDatabaseCreate.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					DatabasePath = dlgDatabaseCreate.FileName;
					mCCVDB.CreateDatabase(DatabasePath);
					Properties.Settings.Default.DatabasePath = DatabasePath;
					Properties.Settings.Default.Save();
				}
			}
			#endregion
			#region cMenuAIDImportAwardFiles
			else if (MenuEventID == cMenuAIDImportAwardFiles)
			{
				// The import needs an open database; LoadCCV first tries the saved path, and the
				// check below stops if that did not work.
				LoadCCV();
				if (!mCCVDB.IsDBOpen)
				{
					System.Windows.Forms.MessageBox.Show(GetString("No Cinematic Collection Viewer Database set!"));
				}
				else
				{
					OpenFileDialog dlgAwardFileImport = new OpenFileDialog();
					dlgAwardFileImport.Filter = GetString("Award Files") + " (*.xml, *.txt, *.7z)|*.xml;*.txt;*.7z|" + GetString("All Files") + "|*.*";
					// Several award files can be chosen and are imported one after another in
					// selection order, all reporting to the same progress form.
					dlgAwardFileImport.Multiselect = true;
					dlgAwardFileImport.Title = GetString("Import Award Files");
					if (dlgAwardFileImport.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						frmProgress frmProgress = new frmProgress();
						// The progress form is hooked to the database's progress events before the
						// work and unhooked after it. A -= with a new delegate for the same method
						// and target removes the earlier subscription, because delegates compare
						// by target and method.
						mCCVDB.EVT_MAX_VALUE_SET += new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
						mCCVDB.EVT_ERROR_MSG += new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
						mCCVDB.EVT_ITEM_PROCESSED += new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
						mCCVDB.EVT_SUBINFO += new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
						mCCVDB.EVT_INFO += new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
						frmProgress.Text = GetString("Importing Awards...");
						frmProgress.Show();
						frmProgress.Refresh();
						//Import Award files
						foreach (string AwardFilePath in dlgAwardFileImport.FileNames)
						{
							mCCVDB.ImportAward(AwardFilePath);
						}
						// Sends a final info line to the progress form before it is unhooked and
						// closed.
						mCCVDB.RaiseEventInfo(GetString("Finished"));
						mCCVDB.EVT_MAX_VALUE_SET -= new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
						mCCVDB.EVT_ERROR_MSG -= new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
						mCCVDB.EVT_ITEM_PROCESSED -= new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
						mCCVDB.EVT_SUBINFO -= new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
						mCCVDB.EVT_INFO -= new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
						frmProgress.Close();
						frmProgress.Dispose();
						DVDProfilerAPI.ShowNotification(GetString("Selected Awards files imported"), GetString("Award File Import"));
					}
				}
			}
			#endregion
			#region cMenuAIDImportTVSeries
			else if (MenuEventID == cMenuAIDImportTVSeries)
			{
				LoadCCV();
				if (!mCCVDB.IsDBOpen)
				{
					System.Windows.Forms.MessageBox.Show(GetString("No Cinematic Collection Viewer Database set!"));
				}
				else
				{
					// Unlike the award import, this dialog accepts a single file.
					OpenFileDialog dlgTVSeriesFileImport = new OpenFileDialog();
					dlgTVSeriesFileImport.Filter = GetString("TV Series Collection Files") + " (*.xml, *.7z)|*.xml;*.7z|" + GetString("All Files") + "|*.*";
					dlgTVSeriesFileImport.Title = GetString("Import TV Series Collection File");
					if (dlgTVSeriesFileImport.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						frmProgress frmProgress = new frmProgress();
						mCCVDB.EVT_MAX_VALUE_SET += new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
						mCCVDB.EVT_ERROR_MSG += new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
						mCCVDB.EVT_ITEM_PROCESSED += new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
						mCCVDB.EVT_SUBINFO += new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
						mCCVDB.EVT_INFO += new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
						frmProgress.Text = GetString("Importing TV Series Collection File...");
						frmProgress.Show();
						frmProgress.Refresh();
						//Import TV Series Collection file
						mCCVDB.ImportTVData(dlgTVSeriesFileImport.FileName);
						mCCVDB.EVT_MAX_VALUE_SET -= new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
						mCCVDB.EVT_ERROR_MSG -= new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
						mCCVDB.EVT_ITEM_PROCESSED -= new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
						mCCVDB.EVT_SUBINFO -= new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
						mCCVDB.EVT_INFO -= new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
						frmProgress.Close();
						frmProgress.Dispose();
						DVDProfilerAPI.ShowNotification(GetString("Selected TV Series Collection File imported"), GetString("TV Series Collection File Import"));
					}
				}
			}
			#endregion
			#region cMenuAIDSyncCCV
			else if (MenuEventID == cMenuAIDSyncCCV)
			{
				// Only the check state matters for this toggle: HandleDVDChange reads it on each
				// profile change, and UnregisterMenuItems stores it as SyncCCV.
				bool Checked = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenSyncCCV);
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenSyncCCV, Checked);
			}
			#endregion
			#region cMenuAIDUseOriginalTitle
			else if (MenuEventID == cMenuAIDUseOriginalTitle)
			{
				// Read by the episode panel and the Assign Episodes dialog to choose which episode
				// titles to list; it is stored as UseOriginalTitle when the menus are
				// unregistered.
				bool Checked = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseOriginalTitle);
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenUseOriginalTitle, Checked);
			}
			#endregion
			#region cMenuAIDUseTranslation
			else if (MenuEventID == cMenuAIDUseTranslation)
			{
				bool Checked = DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseTranslation);
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenUseTranslation, Checked);
				// With a database open, the new state is passed on and the menus are rebuilt so
				// every label switches language at once. Without one, the state stays in the menu
				// item until ReloadCCV reads it.
				if (mCCVDB != null && mCCVDB.IsDBOpen)
				{
					mCCVDB.UseTranslation = Checked;
					UnregisterMenuItems();
					RegisterMenuItems();
				}
			}
			#endregion
			#region cMenuAIDShowCCVSyncButton
			else if (MenuEventID == cMenuAIDShowCCVSyncButton)
			{
				DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenShowCCVSyncButton, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenShowCCVSyncButton));
				// Adds or removes the Sync CCViewer Profile toolbar button to follow the item's
				// check state.
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenShowCCVSyncButton))
				{
					DVDProfilerAPI.AssignMenuItemToToolbar(MenuTokenSyncFlagged, "LordeTec", true);
				}
				else
				{
					DVDProfilerAPI.RemoveMenuItemFromToolbar(MenuTokenSyncFlagged, "LordeTec");
				}
			}
			#endregion
			#region cMenuAIDSyncFlagged
			else if (MenuEventID == cMenuAIDSyncFlagged)
			{
				LoadCCV();
				System.Array ProfileIDs = (System.Array)DVDProfilerAPI.GetFlaggedProfileIDs();
				// With no flagged profiles, only the displayed profile is copied. Otherwise each
				// flagged profile is fetched by ID and copied, with the progress maximum set to
				// their count.
				if (ProfileIDs.Length == 0)
				{
					string sXML = DVDProfilerAPI.GetDisplayedDVD().GetXML(true);
					mCCVDB.ImportSingleProfiler3XML(sXML);
					DVDProfilerAPI.ShowNotification(GetString("Transfer of selected profile completed"), GetString("Sync Profile"));
				}
				else
				{
					frmProgress frmProgress = new frmProgress();
					mCCVDB.EVT_MAX_VALUE_SET += new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
					mCCVDB.EVT_ERROR_MSG += new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
					mCCVDB.EVT_ITEM_PROCESSED += new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
					mCCVDB.EVT_INFO += new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
					mCCVDB.EVT_SUBINFO += new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
					frmProgress.Text = GetString("Transferring profiles to Viewer database...");
					frmProgress.Show();
					frmProgress.Refresh();
					IDVDInfo Profile = null;
					mCCVDB.RaiseEventMaxValueSet(ProfileIDs.Length);
					// The loop itself raises no progress step; any advance comes from events
					// raised inside ImportSingleProfiler3XML.
					for (int i = 0; i < ProfileIDs.Length; i++)
					{
						string ProfileID = ProfileIDs.GetValue(i).ToString();
						DVDProfilerAPI.DVDByProfileID(out Profile, ProfileID, -1, -1);
						string sXML = Profile.GetXML(true);
						mCCVDB.ImportSingleProfiler3XML(sXML);
					}
					mCCVDB.EVT_MAX_VALUE_SET -= new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
					mCCVDB.EVT_ERROR_MSG -= new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
					mCCVDB.EVT_ITEM_PROCESSED -= new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
					mCCVDB.EVT_INFO -= new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
					mCCVDB.EVT_SUBINFO -= new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
					frmProgress.Close();
					frmProgress.Dispose();
					DVDProfilerAPI.ShowNotification(GetString("Syncing of flagged profiles completed"), GetString("Sync Profiles"));
				}
				// Runs after either path, once all copies are done.
				mCCVDB.ReloadDatabase();
			}
			#endregion
			#region cMenuAIDEditAwards
			else if (MenuEventID == cMenuAIDEditAwards)
			{
				// The editor receives the database by reference and is shown modeless, so the host
				// stays usable while it is open.
				frmEditAwards frmEdit = new frmEditAwards(ref mCCVDB);
				ColorForm(frmEdit);
				frmEdit.Show();
			}
			#endregion
			#region cMenuAIDUpdateAwards
			else if (MenuEventID == cMenuAIDUpdateAwards)
			{
				// The argument names the kind of data to download. The translation branch below
				// passes Language and then offers to turn translation on.
				mTools.DownloadCCVData("Award");
			}
			#endregion
			#region cMenuAIDUpdateTV
			else if (MenuEventID == cMenuAIDUpdateTV)
			{
				mTools.UpdateTVShows();
			}
			#endregion
			#region cMenuAIDUpdateTranslation
			else if (MenuEventID == cMenuAIDUpdateTranslation)
			{
				mTools.DownloadCCVData("Language");
				// The offer appears only while translation is off. Accepting sets the menu check
				// and the database flag and rebuilds the menus, the same steps as the Use
				// Translation toggle.
				if (!mCCVDB.UseTranslation)
				{
					if (System.Windows.Forms.MessageBox.Show(GetString("Enable translation?"), GetString("Translation"), MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
					{
						DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenUseTranslation, true);
						mCCVDB.UseTranslation = true;
						UnregisterMenuItems();
						RegisterMenuItems();
					}
				}
			}
			#endregion
			#region cMenuAIDEditTranslation
			else if (MenuEventID == cMenuAIDEditTranslation)
			{
				// Builds a two-column table from the current translation with the original strings
				// forced unique, so the edited table cannot hold two translations for one text.
				// After OK the table is saved, and the menus are rebuilt if translation is on.
				if (mCCVDB != null && mCCVDB.IsDBOpen)
				{
					frmEditDatatable frmEdit = new frmEditDatatable();
					// TranslateForm takes a Form by reference, so the derived form is passed
					// through a Form variable.
					Form frmEd = frmEdit;
					mCCVDB.TranslateForm(ref frmEd, false);
					ColorForm(frmEd);
					DataTable tblTrans = new DataTable();
					DataColumn clmOriginal = tblTrans.Columns.Add("Original String");
					clmOriginal.Unique = true;
					tblTrans.Columns.Add("Translation");
					frmEdit.Text = GetString("Edit Translation");
					foreach (KeyValuePair<string, string> kvp in mCCVDB.Translation)
					{
						DataRow drw = tblTrans.Rows.Add();
						drw[0] = kvp.Key;
						drw[1] = kvp.Value;
					}
					frmEdit.Table = tblTrans;
					if (frmEdit.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						tblTrans = frmEdit.Table;
						mCCVDB.SaveTranslation(ref tblTrans);
						mCCVDB.Translation = null;
						if (mCCVDB.UseTranslation)
						{
							UnregisterMenuItems();
							RegisterMenuItems();
						}
					}
				}
			}
			#endregion
			#region cMenuAIDEditAdditionalInfo
			else if (MenuEventID == cMenuAIDEditAdditionalInfo)
			{
				LoadCCV();
				IDVDInfo Profile = DVDProfilerAPI.GetDisplayedDVD();
				// Additional info of the displayed profile is keyed by Key_ plus its host ID.
				// After OK it is saved under the same key and shown in the Infos panel.
				clsCCVInfos CCVInfos = mCCVDB.GetAdditionalInfosByProfileID("Key_" + Profile.GetProfileID());
				frmEditEmpty frmEditInfo = new frmEditEmpty();
				ctlEditInfos ctlEditInf = new ctlEditInfos(ref mCCVDB);
				// frmEditEmpty supplies a control named panel. The editor control fills it, and
				// the form is translated and coloured before it is sized to 800 by 400.
				frmEditInfo.Controls["panel"].Controls.Add(ctlEditInf);
				ctlEditInf.Dock = DockStyle.Fill;
				Form frmEd = frmEditInfo;
				mCCVDB.TranslateForm(ref frmEd, false);
				ColorForm(frmEditInfo);
				frmEditInfo.Size = new Size(800, 400);
				ctlEditInf.AdditionalInfos = CCVInfos;
				if (frmEditInfo.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					mCCVDB.SaveToDB(ctlEditInf.AdditionalInfos, "Key_" + Profile.GetProfileID(), false);
					InfoForm.DisplayInfos("Key_" + Profile.GetProfileID());
				}
			}
			#endregion
			#region cMenuAIDAssignEpisodes
			else if (MenuEventID == cMenuAIDAssignEpisodes)
			{
				LoadCCV();
				IDVDInfo Profile = DVDProfilerAPI.GetDisplayedDVD();
				// A viewer profile object is built from the prefixed ID, and its episode
				// collection is handed to the dialog by reference. After OK the dialog writes its
				// changes back, the profile's episodes are saved, and the Episodes panel is
				// refreshed from the same collection.
				clsCCVProfile CCVProfile = new clsCCVProfile("Key_" + Profile.GetProfileID());
				frmEditEmpty frmAssign = new frmEditEmpty();
				frmAssign.Text = "Assign Episodes";
				ctlAssignEpisodes ctlAssign = new ctlAssignEpisodes(ref mCCVDB, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseOriginalTitle));
				frmAssign.Controls["panel"].Controls.Add(ctlAssign);
				ctlAssign.Dock = DockStyle.Fill;
				Form frmEd = frmAssign;
				mCCVDB.TranslateForm(ref frmEd, false);
				clsCCVEpisodes Episodes = CCVProfile.Episodes;

				ctlAssign.DisplayEpisodes(ref Episodes);
				ColorForm(frmAssign);
				if (frmAssign.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					ctlAssign.UpdateEpisodes();
					mCCVDB.SaveToDB(CCVProfile, CCVProfile.Episodes);
					ListView lstEpisodes = (ListView)EpisodesForm.Controls["listEpisodes"];
					mTools.ShowEpisodes(ref lstEpisodes, ref Episodes, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseOriginalTitle), true);
				}
			}
			#endregion
			#region cMenuAIDExportAwards
			else if (MenuEventID == cMenuAIDExportAwards)
			{
				LoadCCV();
				// Offers every distinct award name from the Awards table after a translated All
				// Awards entry. The choice sets the default file name and decides which award
				// ExportAwards writes.
				frmInputCombo frmInput = new frmInputCombo(ComboBoxStyle.DropDownList);
				ColorForm(frmInput);
				frmInput.Text = GetString("Award Export");
				frmInput.LabelText = GetString("Select award to export");
				frmInput.AddItem(GetString("<All Awards>"));
				DataTable Awards = mCCVDB.OpenRecordSet("SELECT DISTINCT Award FROM Awards ORDER BY Award");
				frmInput.AddBySQL(Awards);
				frmInput.InputText = GetString("<All Awards>");
				if (frmInput.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					string AwardName = frmInput.InputText;
					// The chosen text may be translated, so GetRevString maps it back before the
					// comparison; an empty AwardName then stands for all awards.
					if (mCCVDB.GetRevString(AwardName) == "<All Awards>")
					{
						AwardName = "";
					}
					SaveFileDialog dlgAwardExport = new SaveFileDialog();
					dlgAwardExport.Title = GetString("Export Awards");

					if (AwardName == "")
					{
						dlgAwardExport.FileName = "Awards";
					}
					else
					{
						// Spaces become underscores in the default file name, for example Film
						// Award gives Film_Award.
						dlgAwardExport.FileName = AwardName.Replace(" ", "_");
					}
					dlgAwardExport.Filter = GetString("Compressed Awards XML File") + "|*.7z|" + GetString("Awards XML File") + "|*.xml|" + GetString("Awards Text File") + "|*.txt|" + GetString("Zipped Awards XML File") + "|*.zip";
					if (dlgAwardExport.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						mCCVDB.ExportAwards(dlgAwardExport.FileName, AwardName);
						DVDProfilerAPI.ShowNotification(GetString("Export finished!"), GetString("Award File Export"));
					}
				}
			}
			#endregion
			#region cMenuAIDExportTranslation
			else if (MenuEventID == cMenuAIDExportTranslation)
			{
				// This branch opens no database itself, so it needs one that was opened earlier.
				if (!mCCVDB.IsDBOpen)
				{
					System.Windows.Forms.MessageBox.Show(GetString("No Cinematic Collection Viewer Database set!"));
				}
				else
				{
					SaveFileDialog dlgTranslationExport = new SaveFileDialog();
					dlgTranslationExport.Filter = GetString("Compressed Translation File") + "|*.7z|" + GetString("Translation File") + "|*.xml";
					dlgTranslationExport.Title = GetString("Export Translation File");
					dlgTranslationExport.FileName = "CCVTranslation";
					if (dlgTranslationExport.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						mCCVDB.ExportTranslation(dlgTranslationExport.FileName);
						DVDProfilerAPI.ShowNotification(GetString("Translation File exported"), GetString("Translation File Export"));
					}
				}
			}
			#endregion
			#region cMenuAIDImportTranslation
			else if (MenuEventID == cMenuAIDImportTranslation)
			{
				if (!mCCVDB.IsDBOpen)
				{
					System.Windows.Forms.MessageBox.Show(GetString("No Cinematic Collection Viewer Database set!"));
				}
				else
				{
					OpenFileDialog dlgTranslationFileImport = new OpenFileDialog();
					dlgTranslationFileImport.Filter = GetString("Translation Files") + " (*.xml, *.7z)|*.xml;*.7z|" + GetString("All Files") + "|*.*";
					dlgTranslationFileImport.Title = GetString("Import Translation File");
					if (dlgTranslationFileImport.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						// Only the error event is hooked during the translation import, so its
						// messages show although no progress form is open.
						mCCVDB.EVT_ERROR_MSG += new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
						mCCVDB.ImportTranslation(dlgTranslationFileImport.FileName);
						mCCVDB.EVT_ERROR_MSG -= new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
						// The rebuilt menus pick up the imported labels only when translation is
						// on.
						if (mCCVDB.UseTranslation)
						{
							UnregisterMenuItems();
							RegisterMenuItems();
						}
						DVDProfilerAPI.ShowNotification(GetString("Translation File imported"), GetString("Translation File Import"));
					}
				}
			}
			#endregion
			#region cMenuAIDExportHeadshots
			else if (MenuEventID == cMenuAIDExportHeadshots)
			{
				ExportHeadshots();
			}
			#endregion
			#region cMenuAIDExportDatabase
			else if (MenuEventID == cMenuAIDExportDatabase)
			{
				// export database including viewer data
				SaveFileDialog dlgExportDatabase = new SaveFileDialog();
				dlgExportDatabase.Filter = GetString("DVD Profiler Collection File") + "|*.xml|" + GetString("Zipped DVD Profiler Collection File") + "|*.zip|" + GetString("Compressed DVD Profiler Collection File") + "|*.7z";
				dlgExportDatabase.Title = GetString("Export DVD Profiler Collection including Viewer data");
				dlgExportDatabase.FileName = "collection";
				if (dlgExportDatabase.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					// Exports the flagged profiles, or all profiles when none are flagged, as a
					// collection file that carries viewer data. Each profile's host XML is turned
					// into a viewer profile, and the progress maximum is the number of profiles.
					clsCCVProfiles ProfilesToSave = new clsCCVProfiles();
					System.Array ProfileIDs = (System.Array)DVDProfilerAPI.GetFlaggedProfileIDs();
					if (ProfileIDs.Length == 0)
					{
						ProfileIDs = (System.Array)DVDProfilerAPI.GetAllProfileIDs();
					}
					frmProgress frmProgress = new frmProgress();
					mCCVDB.EVT_MAX_VALUE_SET += new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
					mCCVDB.EVT_ERROR_MSG += new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
					mCCVDB.EVT_ITEM_PROCESSED += new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
					mCCVDB.EVT_SUBINFO += new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
					mCCVDB.EVT_INFO += new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
					frmProgress.Text = GetString("Export DVD Profiler database including Viewer data...");
					frmProgress.Show();
					frmProgress.Refresh();
					mCCVDB.RaiseEventInfo(GetString("Preparing Profile data for export..."));
					mCCVDB.RaiseEventMaxValueSet(ProfileIDs.Length);
					foreach(string ProfileID in ProfileIDs)
					{
						IDVDInfo idvd = null;
						DVDProfilerAPI.DVDByProfileID(out idvd, ProfileID, -1, -1);
						string XMLString = idvd.GetXML(true);
						clsCCVProfile ccvProfile = mCCVDB.CreateCCVProfileFromProfilerXML(XMLString);
						// lock status
						XmlDocument Doc = new XmlDocument();
						Doc.LoadXml(XMLString);
						// Lock flags come from the Locks element of the host XML. Each child whose
						// text is true, in any letter case, adds its element name to the profile's
						// Locks.
						foreach (XmlNode Node in Doc.DocumentElement.SelectSingleNode("Locks").ChildNodes)
						{
							if (Node.InnerText.ToLower() == "true")
							{
								ccvProfile.Locks.Add(Node.Name);
							}
						}
						ProfilesToSave.AddProfile(ccvProfile);
					}
					mCCVDB.ExportProfiler3(dlgExportDatabase.FileName, ProfilesToSave, true, true, false, true);
					mCCVDB.EVT_MAX_VALUE_SET -= new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
					mCCVDB.EVT_ERROR_MSG -= new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
					mCCVDB.EVT_ITEM_PROCESSED -= new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
					mCCVDB.EVT_SUBINFO -= new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
					mCCVDB.EVT_INFO -= new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
					frmProgress.Close();
					frmProgress.Dispose();
					DVDProfilerAPI.ShowNotification(GetString("DVD Profiler Collection exported"), GetString("DVD Profiler Collection Export"));
				}
			}
			#endregion
			#region cMenuAIDSearchPersonAwards
			else if (MenuEventID == cMenuAIDSearchPersonAwards)
			{
				// Searches by the typed name with birth year 0, then shows the awards panel if it
				// is hidden so the results can be seen.
				if (mCCVDB.IsDBOpen)
				{
					frmInputCombo frmInput = new frmInputCombo(ComboBoxStyle.DropDown);
					frmInput.LabelText = GetString("Enter name of person:");
					if (frmInput.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						clsCCVAwards Awards = mCCVDB.FindAwardsForPerson(frmInput.InputText, 0);
						if (!DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelAwards))
						{
							DVDProfilerAPI.SetRegisteredMenuItemChecked(MenuTokenPanelAwards, true);
							HostAwardWin.ShowWindow();
						}
						AwardForm.DisplayAwards(Awards, clsCCVTools.AwardMode.Person);
					}
				}
			}
			#endregion
			#region cMenuAIDChangeAwardsBackgroundColor
			else if (MenuEventID == cMenuAIDChangeAwardsBackgroundColor)
            {
				ColorDialog colorDialog = new ColorDialog();

				// The dialog starts at the saved colour. After OK the colour is saved and event
				// 700 is raised from inside the plugin to recolour all panels.
				colorDialog.Color = Properties.Settings.Default.AwardsBackgroundColor;
				if (colorDialog.ShowDialog() == DialogResult.OK)
				{
					Properties.Settings.Default.AwardsBackgroundColor = colorDialog.Color;
					Properties.Settings.Default.Save();
					HandleEvent(700, null);
				}
            }
			#endregion
		}

		/// <summary>
		/// Writes the host's cached headshots for every credited person into Cast and Crew
		/// subfolders of a chosen folder. The host's profile list is used when it has entries; when
		/// it has none, the viewer database's profiles and their credits are used instead. Each
		/// profile counts as one progress step, and cancelling the folder dialog returns before any
		/// progress form appears.
		/// </summary>
		private void ExportHeadshots()
		{
			// export headshots from Profiler cached system

			// load database connection
			LoadCCV();

			FolderBrowserDialog folderBrowserDlg = new FolderBrowserDialog();
			folderBrowserDlg.Description = GetString("Select export folder for the headshots:");
			if (folderBrowserDlg.ShowDialog() != DialogResult.OK)
			{
				return;
			}
			string Path = folderBrowserDlg.SelectedPath;
			frmProgress frmProgress = new frmProgress();
			mCCVDB.EVT_MAX_VALUE_SET += new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
			mCCVDB.EVT_ERROR_MSG += new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
			mCCVDB.EVT_ITEM_PROCESSED += new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
			mCCVDB.EVT_INFO += new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
			mCCVDB.EVT_SUBINFO += new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
			frmProgress.Text = GetString("Export headshots from profiles to disc...");
			frmProgress.Show();
			frmProgress.Refresh();

			System.Array ProfileIDs = (System.Array)DVDProfilerAPI.GetAllProfileIDs();
			if (ProfileIDs.Length == 0)
			{
				mCCVDB.RaiseEventMaxValueSet(mCCVDB.GetProfiles().Count);
				foreach (clsCCVProfile CCVProfile in mCCVDB.GetProfiles())
				{
					foreach (clsCCVCredit CCVCredit in CCVProfile.Cast)
					{
						ExportHeadshotCredit(Path, CCVCredit, true);
					}

					foreach (clsCCVCredit CCVCredit in CCVProfile.Crew)
					{
						ExportHeadshotCredit(Path, CCVCredit, false);
					}
					mCCVDB.RaiseEventItemProcessed(CCVProfile.Title);
				}
			}
			else
			{
				mCCVDB.RaiseEventMaxValueSet(ProfileIDs.Length);
				IDVDInfo Profile = null;
				for (int i = 0; i < ProfileIDs.Length; i++)
				{
					string ProfileID = ProfileIDs.GetValue(i).ToString();
					DVDProfilerAPI.DVDByProfileID(out Profile, ProfileID, 3, -1);
					string FirstName, MiddleName, LastName;
					int BirthYear;
					for (int j = 0; j < Profile.GetCastCount(); j++)
					{
						// Only the name parts and birth year are needed, so the remaining out
						// values are discarded.
						Profile.GetCastByIndex(j, out FirstName, out MiddleName, out LastName, out BirthYear, out string _, out string _, out bool _, out bool _, out bool _);
						ExportHeadshotCreditByName(Path, FirstName, MiddleName, LastName, BirthYear, true);
					}
					int Order, Department;
					for (int j = 0; j < Profile.GetCrewCount(); j++)
					{
						Profile.GetCrewByIndex(j, out FirstName, out MiddleName, out LastName, out BirthYear, out Order, out Department, out string _);
						ExportHeadshotCreditByName(Path, FirstName, MiddleName, LastName, BirthYear, false);
					}
					mCCVDB.RaiseEventItemProcessed(Profile.GetTitle());
				}
			}

			mCCVDB.EVT_MAX_VALUE_SET -= new clsCCVDB.EVT_MAX_VALUE_SETEventHandler(frmProgress.ProgressSetMaxValue);
			mCCVDB.EVT_ERROR_MSG -= new clsCCVDB.EVT_ERROR_MSGEventHandler(ShowErrorMessage);
			mCCVDB.EVT_ITEM_PROCESSED -= new clsCCVDB.EVT_ITEM_PROCESSEDEventHandler(frmProgress.ProgressIncrease);
			mCCVDB.EVT_INFO -= new clsCCVDB.EVT_INFOEventHandler(frmProgress.AddInfo);
			mCCVDB.EVT_SUBINFO -= new clsCCVDB.EVT_SUBINFOEventHandler(frmProgress.AddSubInfo);
			frmProgress.Close();
			frmProgress.Dispose();
			DVDProfilerAPI.ShowNotification(GetString("Export of headshots completed"), GetString("Export Headshots"));
		}

		private void ExportHeadshotCredit(string ExportFolder, clsCCVCredit CCVCredit, bool IsCast)
		{
			ExportHeadshotCreditByName(ExportFolder, CCVCredit.FirstName, CCVCredit.MiddleName, CCVCredit.LastName, CCVCredit.BirthYear, IsCast);
		}

		/// <summary>
		/// Fetches the host headshot for one person and writes it only when it is a byte array
		/// longer than one byte. The file name is the file part of the viewer database's headshot
		/// path for the joined name and birth year. An existing file is never overwritten, so a
		/// person credited in many profiles is written once.
		/// </summary>
		private void ExportHeadshotCreditByName(string ExportFolder, string FirstName, string MiddleName, string LastName, int BirthYear, bool IsCast)
		{
			LoadCCV();
			object headshot = IsCast ? DVDProfilerAPI.GetCastHeadshot(FirstName, MiddleName, LastName, BirthYear) : DVDProfilerAPI.GetCrewHeadshot(FirstName, MiddleName, LastName, BirthYear);

			if (headshot is byte[])
			{
				if (((byte[])headshot).Length > 1)
				{
					// Name parts are joined with single spaces, skipping an empty or null middle
					// or last name: first Ann, middle empty, last Lee gives Ann Lee.
					string PersonString = FirstName;
					if (MiddleName != "" && MiddleName != null)
					{
						PersonString = PersonString + " " + MiddleName;
					}
					if (LastName != "" && LastName != null)
					{
						PersonString = PersonString + " " + LastName;
					}
					string FileName = System.IO.Path.GetFileName(mCCVDB.GetHeadshotFilePath(PersonString, BirthYear));
					string Folder = IsCast ? System.IO.Path.Combine(ExportFolder, "Cast") : System.IO.Path.Combine(ExportFolder, "Crew");
					// CreateDirectory does nothing when the folder already exists, so it can be
					// called for every person.
					System.IO.Directory.CreateDirectory(Folder);
					string NewPath = System.IO.Path.Combine(Folder, FileName);
					if (!System.IO.File.Exists(NewPath))
					{
						System.IO.File.WriteAllBytes(NewPath, (byte[])headshot);
					}
				}
			}
		}
		#endregion

		#region GUI functions
		#region Color
		private void ColorForm(Form frm)
		{
			// The form takes the host's interface colour 2. The high byte of the host value is
			// filled with 0xFF to make it opaque, for example 0x00336699 becomes 0xFF336699, which
			// as a signed int is the ARGB value Color.FromArgb expects.
			int BackColor = (int)(0xFF000000 + (uint)(DVDProfilerAPI.GetInterfaceColor(2)));
			frm.BackColor = Color.FromArgb(BackColor);
			ColorControls(frm.Controls);
		}

		private void ColorControls(Control.ControlCollection ctls)
		{
			// A saved colour still equal to SystemColors.Window is treated as no custom choice,
			// and controls then take the host's interface colour 0. Otherwise every control gets
			// the saved colour. Both paths recurse into child controls.
			if (Properties.Settings.Default.AwardsBackgroundColor == SystemColors.Window)
			{
				int BackColor = (int)(0xFF000000 + (uint)(DVDProfilerAPI.GetInterfaceColor(0)));
				foreach (Control ctl in ctls)
				{
					ctl.BackColor = Color.FromArgb(BackColor);
					ColorControls(ctl.Controls);
				}
			}
			else
            {
				foreach (Control ctl in ctls)
				{
					ctl.BackColor = Properties.Settings.Default.AwardsBackgroundColor;
					ColorControls(ctl.Controls);
				}
			}
		}
		#endregion

		#region Host Event Handler
		private void HandlePersonSelected(object sender, EventArgs e)
		{
			// Click handler of the cast and crew lists, which searches only while the awards panel
			// is checked. A credit object tag searches by full name and birth year. Any other tag
			// is read as a name string and searched with birth year 0, and an empty name starts no
			// search.
			if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelAwards))
			{
				ListView lstView = (ListView)sender;
				if (lstView.FocusedItem == null)
				{
					return;
				}
				if (lstView.FocusedItem.Tag is clsCCVCredit)
				{
					clsCCVCredit Credit = (clsCCVCredit)lstView.FocusedItem.Tag;
					clsCCVAwards Awards = mCCVDB.FindAwardsForPerson(Credit.FullName, Credit.BirthYear);
					AwardForm.DisplayAwards(Awards, clsCCVTools.AwardMode.Person);
				}
				else
				{
					//Crew
					string Name = (string)lstView.FocusedItem.Tag;
					if (Name != string.Empty)
                    {
						clsCCVAwards Awards = mCCVDB.FindAwardsForPerson(Name, 0);
						AwardForm.DisplayAwards(Awards, clsCCVTools.AwardMode.Person);
					}
				}
			}
		}

		private void HandlePersonSelectedProfiler(bool IsCast, int index)
		{
			// An index of -1 returns at once.
			if (index == -1)
			{
				return;
			}

			if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelAwards))
            {
				IDVDInfo SourceDVD = DVDProfilerAPI.GetDisplayedDVD();
				string FirstName = string.Empty;
				string MiddleName = string.Empty;
				string LastName = string.Empty;
				int BirthYear = 0;

				if (IsCast)
				{
					SourceDVD.GetCastByIndex(index, out FirstName, out MiddleName, out LastName, out BirthYear, out string _, out string _, out bool _, out bool _, out bool _);
				}
				else
				{
					SourceDVD.GetCrewByIndex(index, out FirstName, out MiddleName, out LastName, out BirthYear, out int _, out int _, out string _);
				}
				
				// Name parts are joined and trimmed: first empty, middle empty, last Lee gives
				// Lee; first Ann, last Lee gives Ann Lee; first Ann alone gives Ann. An all-empty
				// name starts no search.
				string Name = FirstName;
				if (Name != string.Empty)
				{
					Name = Name + " ";
				}
				if ((MiddleName != null) && (MiddleName != string.Empty))
				{
					Name = Name + MiddleName + " ";
				}
				if ((LastName != null) && (LastName != string.Empty))
				{
					Name = Name + LastName;
				}
				Name = Name.Trim();
				if (Name != string.Empty)
				{
					clsCCVAwards Awards = mCCVDB.FindAwardsForPerson(Name, BirthYear);
					AwardForm.DisplayAwards(Awards, clsCCVTools.AwardMode.Person);
				}
			}
		}

		private void HandleDVDSelected()
		{
			// Refreshes every checked panel for the profile now displayed. Awards are looked up by
			// original title (or title when that is empty) and production year, and only while the
			// database is open.
			IDVDInfo SourceDVD = DVDProfilerAPI.GetDisplayedDVD();
			// Nothing is refreshed while no panel form exists, as before ReloadCCV has run.
			if (AwardForm != null || InfoForm != null || EpisodesForm != null)
			{
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelAwards))
				{
					string MyMovieTitle = SourceDVD.GetOriginalTitle();
					if (MyMovieTitle == "" || MyMovieTitle == null)
					{
						MyMovieTitle = SourceDVD.GetTitle();
					}
					int MyProductionYear = SourceDVD.GetProductionYear();
					if (mCCVDB.IsDBOpen)
					{
						AwardForm.DisplayAwards(mCCVDB.GetMovieAwards(MyMovieTitle, MyProductionYear), clsCCVTools.AwardMode.Movie);
					}
				}
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelInfos))
				{
					InfoForm.DisplayInfos("Key_" + SourceDVD.GetProfileID());
				}
				// Episodes, cast and crew are read from the viewer profile with the prefixed ID.
				clsCCVProfile Profile = new clsCCVProfile("Key_" + SourceDVD.GetProfileID());
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelEpisodes))
				{
					ListView lstEpisode = (ListView)EpisodesForm.Controls["listEpisodes"];
					clsCCVEpisodes Episodes = Profile.Episodes;
					mTools.ShowEpisodes(ref lstEpisode, ref Episodes, DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenUseOriginalTitle), true);
				}
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCast) || DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCrew))
				{
					XmlDocument Doc = new XmlDocument();
					Doc.LoadXml(SourceDVD.GetXML(false));
					if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCast))
					{
						clsCCVCredits Credits = Profile.Cast;
						ListView lstCast = (ListView)CastForm.Controls["listCast"];
						// When the viewer profile has no cast, the list is filled from the Actors
						// node of the host XML. The crew below falls back in the same way to the
						// Credits node.
						if (Credits.Count == 0)
						{
							XmlNode Node = Doc.SelectSingleNode("DVD").SelectSingleNode("Actors");
							Credits = mCCVDB.GetCastFromXML(Node);
						}
						mTools.ShowCastList(ref lstCast, ref Credits, false);
					}
					if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCrew))
					{
						clsCCVCredits Credits = Profile.Crew;
						ListView lstCrew = (ListView)CrewForm.Controls["listCrew"];
						if (Credits.Count == 0)
						{
							XmlNode Node = Doc.SelectSingleNode("DVD").SelectSingleNode("Credits");
							Credits = mCCVDB.GetCrewFromXML(Node);
						}
						mTools.ShowCrewList(ref lstCrew, ref Credits, false);
					}
				}
			}
		}

		private void HandleDVDChange(string ProfileID)
		{
			// Copies a changed profile into the viewer database only while Auto-Sync is checked.
			// If the host cannot produce the XML, the host's last error is shown and nothing is
			// imported.
			if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenSyncCCV))
			{
				IDVDInfo Profile;
				DVDProfilerAPI.DVDByProfileID(out Profile, ProfileID, -1, -1);
				string sXML;
				try
				{
					sXML = Profile.GetXML(true);
				}
				catch (Exception)
				{
					System.Windows.Forms.MessageBox.Show(DVDProfilerAPI.GetLastError(), "Error getting XML from DVD Profiler", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
				mCCVDB.ImportSingleProfiler3XML(sXML);
			}
		}
		#endregion
		#region Panels
		// -------------------------------------------------------------------------------------------
		private void OpenAwardPanel()
		{
			// Creates the host window, embeds the form in it with SetParent and stores the host
			// handle for event 302. SetInitialSize takes the form's own size, read before Dock =
			// Fill hands the sizing to the host; the form is then moved to the origin.
			HostAwardWin = DVDProfilerAPI.CreateHostWindow(GetString("Awards"));

			//add new tab to host window
			AwardForm = new frmAwards();
			AwardForm.Name = "Awards";
			AwardForm.CCVDB = mCCVDB;
			AwardForm.HostWindow = HostAwardWin;

			//add tab to host window
			SetParent(AwardForm.Handle.ToInt32(), HostAwardWin.GetWindowHandle());
			HandlePanelAward = HostAwardWin.GetWindowHandle();

			AwardForm.Show();

			HostAwardWin.SetInitialSize(AwardForm.Width, AwardForm.Height);
			AwardForm.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
			AwardForm.Dock = DockStyle.Fill;

			ColorForm(AwardForm);
		}

		// -------------------------------------------------------------------------------------------
		private void OpenInfoPanel()
		{
			// Same steps as the awards panel, except that the database reference is given after
			// the form is shown.
			HostInfoWin = DVDProfilerAPI.CreateHostWindow(GetString("Infos"));

			//add new tab to host window
			InfoForm = new frmInfos();

			InfoForm.Name = "Infos";
			InfoForm.HostInfoWindow = HostInfoWin;

			//add tab to host window
			SetParent(InfoForm.Handle.ToInt32(), HostInfoWin.GetWindowHandle());
			HandlePanelInfos = HostInfoWin.GetWindowHandle();

			InfoForm.Show();

			HostInfoWin.SetInitialSize(InfoForm.Width, InfoForm.Height);
			InfoForm.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
			InfoForm.Dock = DockStyle.Fill;
			InfoForm.CCVDB = mCCVDB;

			ColorForm(InfoForm);
		}

		// -------------------------------------------------------------------------------------------
		private void OpenEpisodesPanel()
		{
			// Builds the episodes panel in code: a borderless plain form holding one details list
			// named listEpisodes, which other methods find by that name.
			HostEpisodesWin = DVDProfilerAPI.CreateHostWindow(GetString("Episodes"));

			//add new tab to host window
			EpisodesForm = new Form();

			EpisodesForm.Name = "Episodes";
			EpisodesForm.FormBorderStyle = FormBorderStyle.None;

			System.Windows.Forms.ListView listEpisodes = new ListView();

			listEpisodes.Name = "listEpisodes";
			listEpisodes.View = View.Details;
			listEpisodes.Font = new Font("Arial", 8.25f);
			listEpisodes.FullRowSelect = true;
			listEpisodes.HeaderStyle = ColumnHeaderStyle.Nonclickable;
			listEpisodes.HideSelection = false;
			listEpisodes.Columns.Add("clnEpisodeNumber",  "#", 30);
			// The title column takes what the other two columns leave; 115 is the 30-pixel number
			// column plus the 85-pixel air-date column. listEpisodes_Resize keeps the column
			// filled when the list changes size.
			listEpisodes.Columns.Add("clnEpisodeTitle", GetString("Episode Title"), listEpisodes.ClientSize.Width - 115);
			listEpisodes.Columns.Add("clnAirdate", GetString("Air Date"), 85);
			listEpisodes.MultiSelect = false;
			listEpisodes.ShowItemToolTips = true;
			listEpisodes.Dock = DockStyle.Fill;
			// A click shows the episode's info and credits. The context menu edits the episode's
			// additional info and stays closed when no item has focus.
			listEpisodes.Click += new EventHandler(ShowEpisode);
			listEpisodes.Resize += new EventHandler(listEpisodes_Resize);
			//context menu
			ContextMenuStrip mnuListEpisodes = new ContextMenuStrip();
			mnuListEpisodes.Items.Add(GetString("Edit Additional Info..."), null, new EventHandler(EditAdditionalInfoEpisode));
			listEpisodes.ContextMenuStrip = mnuListEpisodes;
			mnuListEpisodes.Opening += new CancelEventHandler(EnableEditAdditionalInfoEpisode);
			
			listEpisodes.Parent = EpisodesForm; //add to form controls

			//add tab to host window
			SetParent(EpisodesForm.Handle.ToInt32(), HostEpisodesWin.GetWindowHandle());
			HandlePanelEpisodes = HostEpisodesWin.GetWindowHandle();

			EpisodesForm.Show();
			
			// A fixed starting size of 300 by 700 is requested for this host window.
			HostEpisodesWin.SetInitialSize(300, 700);
			EpisodesForm.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
			EpisodesForm.Dock = DockStyle.Fill;

			ColorForm(EpisodesForm);
		}

		private void listEpisodes_Resize(object sender, EventArgs e)
		{
			// Keeps the title column filling the rest of the list: a client width of 400 with
			// columns of 30 and 85 gives 285.
			System.Windows.Forms.ListView lst = (ListView)EpisodesForm.Controls["listEpisodes"];
			lst.Columns[1].Width = lst.ClientSize.Width - lst.Columns[0].Width - lst.Columns[2].Width;
		}

		// -------------------------------------------------------------------------------------------
		private void OpenCastPanel()
		{
			// Built like the episodes panel, with a two-column list named listCast. Resizing
			// splits the width between the columns, and a click looks up the person's awards.
			HostCastWin = DVDProfilerAPI.CreateHostWindow(GetString("Cast"));

			//add new tab to host window
			CastForm = new Form();

			CastForm.Name = "Cast";
			CastForm.FormBorderStyle = FormBorderStyle.None;

			ListView listCast = new ListView()
			{
				Name = "listCast",
				View = View.Details,
				Font = new Font("Arial", 8.25f),
				FullRowSelect = true,
				HeaderStyle = ColumnHeaderStyle.Nonclickable,
				HideSelection = false,
				Columns =
				{
					{ "clnCastName", GetString("Name"), 70},
					{ "clnCastRole", GetString("Role"), 70}
				},
				MultiSelect = false,
				ShowItemToolTips = true,
				Dock = DockStyle.Fill
			};
			listCast.SizeChanged += new EventHandler(ListCastCrew_Resize);
			listCast.Click += new EventHandler(HandlePersonSelected);
			listCast.Parent = CastForm; //add to form controls

			//add tab to host window
			SetParent(CastForm.Handle.ToInt32(), HostCastWin.GetWindowHandle());
			HandlePanelCast = HostCastWin.GetWindowHandle();

			CastForm.Show();

			HostCastWin.SetInitialSize(300, 300);
			CastForm.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
			CastForm.Dock = DockStyle.Fill;

			ColorForm(CastForm);
		}

		// -------------------------------------------------------------------------------------------
		private void OpenCrewPanel()
		{
			// Same layout as the cast panel with the list named listCrew; the column keys are the
			// same ones the cast list uses.
			HostCrewWin = DVDProfilerAPI.CreateHostWindow(GetString("Crew"));

			//add new tab to host window
			CrewForm = new Form();

			CrewForm.Name = "Crew";
			CrewForm.FormBorderStyle = FormBorderStyle.None;

			ListView listCrew = new ListView()
			{
				Name = "listCrew",
				View = View.Details,
				Font = new Font("Arial", 8.25f),
				FullRowSelect = true,
				HeaderStyle = ColumnHeaderStyle.Nonclickable,
				HideSelection = false,
				Columns =
				{
					{ "clnCastName", GetString("Name"), 70},
					{ "clnCastRole", GetString("Role"), 70}
				},
				MultiSelect = false,
				ShowItemToolTips = true,
				Dock = DockStyle.Fill
			};
			listCrew.SizeChanged += new EventHandler(ListCastCrew_Resize);
			listCrew.Click += new EventHandler(HandlePersonSelected);
			listCrew.Parent = CrewForm; //add to form controls

			//add tab to host window
			SetParent(CrewForm.Handle.ToInt32(), HostCrewWin.GetWindowHandle());
			HandlePanelCrew = HostCrewWin.GetWindowHandle();

			CrewForm.Show();

			HostCrewWin.SetInitialSize(300, 300);
			CrewForm.SetBounds(0, 0, 0, 0, BoundsSpecified.Location);
			CrewForm.Dock = DockStyle.Fill;

			ColorForm(CrewForm);
		}
		#endregion

		#region Menus
		// -------------------------------------------------------------------------------------------
		private void EditAdditionalInfoEpisode(object sender, EventArgs e)
		{
			// Edits the additional info of the focused episode, stored under its EpisodeID instead
			// of a profile ID. After OK the Infos panel shows that episode.
			ListView lstEpisodes = (ListView)EpisodesForm.Controls["listEpisodes"];
			if (lstEpisodes.FocusedItem == null)
			{
				return;
			}
			clsCCVEpisode Episode = (clsCCVEpisode)lstEpisodes.FocusedItem.Tag;
			frmEditEmpty frmEditInfo = new frmEditEmpty();
			ctlEditInfos ctlEditInf = new ctlEditInfos(ref mCCVDB);
			frmEditInfo.Controls["panel"].Controls.Add(ctlEditInf);
			ctlEditInf.Dock = DockStyle.Fill;
			Form frmEd = frmEditInfo;
			mCCVDB.TranslateForm(ref frmEd, false);
			ColorForm(frmEditInfo);
			frmEditInfo.Size = new Size(800, 400);
			ctlEditInf.AdditionalInfos = Episode.AdditionalInfos;
			if (frmEditInfo.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				mCCVDB.SaveToDB(ctlEditInf.AdditionalInfos, Episode.EpisodeID, false);
				InfoForm.DisplayInfos(Episode.EpisodeID);
			}
		}

		// -------------------------------------------------------------------------------------------
		private void EnableEditAdditionalInfoEpisode(object sender, CancelEventArgs e)
		{
			// Cancels the opening of the context menu when no episode has focus, so the edit entry
			// always has an item to act on.
			ListView lstEpisodes = (ListView)EpisodesForm.Controls["listEpisodes"];
			if (lstEpisodes.FocusedItem == null)
			{
				e.Cancel = true;
			}
		}
		#endregion

		#region Selection events
		// -------------------------------------------------------------------------------------------
		private void ShowEpisode(object sender, EventArgs e)
		{
			// Shows the clicked episode's info. While the cast and crew panels are checked, their
			// lists are replaced with the episode's own credits.
			ListView lstEpisodes = (ListView)EpisodesForm.Controls["listEpisodes"];
			if (lstEpisodes.FocusedItem != null)
			{
				clsCCVEpisode SelectedEpisode = (clsCCVEpisode)lstEpisodes.FocusedItem.Tag;
				InfoForm.DisplayInfos(SelectedEpisode.EpisodeID);
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCast))
				{
					clsCCVCredits EpisodeCredits = SelectedEpisode.Cast;
					ListView lstCast = (ListView)CastForm.Controls["listCast"];
					mTools.ShowCastList(ref lstCast, ref EpisodeCredits, false);
				}
				if (DVDProfilerAPI.GetRegisteredMenuItemChecked(MenuTokenPanelCrew))
				{
					clsCCVCredits EpisodeCredits = SelectedEpisode.Crew;
					ListView lstCrew = (ListView)CrewForm.Controls["listCrew"];
					mTools.ShowCrewList(ref lstCrew, ref EpisodeCredits, false);
				}
			}
		}

		private void ListCastCrew_Resize(object sender, EventArgs e)
		{
			ListView lstView = (ListView)sender;
			// Each column takes 45 percent of the list width, rounded: 300 pixels gives 135 and
			// 135, leaving 30 unused.
			lstView.Columns[0].Width = Convert.ToInt32(0.45 * lstView.Width);
			lstView.Columns[1].Width = Convert.ToInt32(0.45 * lstView.Width);
		}
		#endregion
		#endregion

		#region COM Registration
		/// <summary>
		/// COM registration hook that marks the class, by the same GUID as its Guid attribute, as
		/// implementing the plugin component category; UnregisterServer removes that mark with the
		/// same two GUIDs.
		/// </summary>
		[ComRegisterFunction]
		public static void RegisterServer(Type t)
		{
			CategoryRegistrar.ICatRegister icr = new StdComponentCategoriesMgr() as CategoryRegistrar.ICatRegister;
			Guid clsid = new Guid("D09FF13D-95BE-4028-96D9-A71B129A72AA");
			Guid DVDProfilerPluginCategoryID = new Guid("833F4274-5632-41DB-8FC5-BF3041CEA3F1");
			icr.RegisterClassImplCategories(ref clsid, 1, new Guid[] { DVDProfilerPluginCategoryID });
		}

		[ComUnregisterFunction]
		public static void UnregisterServer(Type t)
		{
			CategoryRegistrar.ICatRegister icr = new StdComponentCategoriesMgr() as CategoryRegistrar.ICatRegister;
			Guid clsid = new Guid("D09FF13D-95BE-4028-96D9-A71B129A72AA");
			Guid DVDProfilerPluginCategoryID = new Guid("833F4274-5632-41DB-8FC5-BF3041CEA3F1");
			icr.UnRegisterClassImplCategories(ref clsid, 1, new Guid[] { DVDProfilerPluginCategoryID });
		}
		#endregion
		#region IDVDProfilerDataAwarePlugin

		public bool ExportsCustomDataXML()
		{
			// Provides no custom XML per profile, and the matching getter returns an empty string.
			return false;
		}

		public string GetCustomDataXMLForDVD(IDVDInfo SourceDVD)
		{
			return string.Empty;
		}

		public string GetHTMLForDPVarsFunctionSection()
		{
			// Emits the JavaScript constructor CCV_AwardEntry. Its six parameters line up with the
			// arguments GetHTMLForDPVarsDataSection writes for each award.
			StringBuilder sb = new StringBuilder();

			sb.AppendLine("function CCV_AwardEntry(awardName, awardYear, awardCategory, movieTitle, hasWon, nomineesEntry)");
			sb.AppendLine("\t{");
			sb.AppendLine("\t\tthis.awardName = awardName;");
			sb.AppendLine("\t\tthis.awardYear = awardYear;");
			sb.AppendLine("\t\tthis.awardCategory = awardCategory;");
			sb.AppendLine("\t\tthis.movieTitle = movieTitle;");
			sb.AppendLine("\t\tthis.hasWon = hasWon;");
			sb.AppendLine("\t\tthis.nomineesEntry = nomineesEntry;");
			sb.AppendLine("\t}");

			return sb.ToString();
		}

		public string GetHTMLForDPVarsDataSection(IDVDInfo SourceDVD, IDVDInfo CompareDVD)
		{
			// Writes a JavaScript array CCV_Awards with one CCV_AwardEntry per award of the
			// profile, found by original title (or title) and production year. Text fields are
			// escaped and quoted, the year is written unquoted and HasWon becomes true or false.
			// Two awards give new Array(2) followed by entries [0] and [1].
			string MyMovieTitle = SourceDVD.GetOriginalTitle();
			if (MyMovieTitle == "" || MyMovieTitle == null)
			{
				MyMovieTitle = SourceDVD.GetTitle();
			}
			int MyProductionYear = SourceDVD.GetProductionYear();
			clsCCVAwards Awards = mCCVDB.GetMovieAwards(MyMovieTitle, MyProductionYear);

			string javaScript = string.Format("var CCV_Awards = new Array({0});\r\n", Awards.Count);

			int counter = 0;

			foreach (clsCCVAward Award in Awards)
			{
				javaScript += string.Format("\tCCV_Awards[{0}] = new CCV_AwardEntry(\"{1}\", {2}, \"{3}\", \"{4}\", {5}, \"{6}\");\r\n",
					counter, ConvertJavaString(Award.AwardName), Award.AwardYear, ConvertJavaString(Award.Category), ConvertJavaString(Award.MovieTitle), ConvertBooleanToString(Award.HasWon), ConvertJavaString(Award.GetNomineeString()));
				counter++;
			}

			return javaScript;
		}

		private string ConvertJavaString(string OriginalString)
		{
			// Backslashes are escaped first so the backslashes added for quotes and line breaks
			// are not doubled again: say "hi" becomes say \"hi\", and a line break becomes the two
			// characters \n.
			return OriginalString.Replace(@"\", @"\\").Replace("\"", "\\\"").Replace("'", @"\'").Replace("\r", "\\r").Replace("\n", "\\n");
		}

		private string ConvertBooleanToString(bool b)
		{
			// bool.ToString would give True or False, which JavaScript does not accept as
			// literals.
			return b ? "true" : "false";
		}

		public string GetHTMLForTag(string TagName, string FullTag, IDVDInfo SourceDVD, IDVDInfo CompareDVD, out bool Handled)
		{
			// No custom tag is handled: Handled is set to false and the result is empty.
			Handled = false;
			return string.Empty;
		}

		public object GetCustomHTMLTagNames()
		{
			return null;
		}

		public object GetCustomHTMLParamsForTag(string TagName)
		{
			return null;
		}

		public bool FilterFieldMatch(string FieldFilterToken, int ComparisonTypeIndex, object ComparisonValue, IDVDInfo TestDVD)
		{
			// No filter field ever matches.
			return false;
		}
        #endregion
    }
}
