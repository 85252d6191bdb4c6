// Stand-in for the host program's plug-in API (namespace Invelos.DVDProfilerPlugin), which no
// registry serves: the interfaces with just the members that the plug-in calls or implements.
// stubs/Host implements the host's side of them.
namespace Invelos.DVDProfilerPlugin
{
    public interface IDVDProfilerPlugin
    {
        void Load(IDVDProfilerAPI DVDProAPI);
        void Unload();
        void HandleEvent(int EventType, object EventData);
    }

    public interface IDVDProfilerPluginInfo
    {
        int GetPluginAPIVersion();
        string GetName();
        string GetDescription();
        string GetAuthorName();
        string GetAuthorWebsite();
        int GetVersionMajor();
        int GetVersionMinor();
    }

    public interface IDVDProfilerDataAwarePlugin
    {
        bool ExportsCustomDataXML();
        string GetCustomDataXMLForDVD(IDVDInfo SourceDVD);
        string GetHTMLForDPVarsFunctionSection();
        string GetHTMLForDPVarsDataSection(IDVDInfo SourceDVD, IDVDInfo CompareDVD);
        string GetHTMLForTag(string TagName, string FullTag, IDVDInfo SourceDVD, IDVDInfo CompareDVD, out bool Handled);
        object GetCustomHTMLTagNames();
        object GetCustomHTMLParamsForTag(string TagName);
        bool FilterFieldMatch(string FieldFilterToken, int ComparisonTypeIndex, object ComparisonValue, IDVDInfo TestDVD);
    }

    public interface IDVDProfilerAPI
    {
        void RegisterForEvent(int EventType);
        string RegisterMenuItem(int FormID, int MenuID, string ParentMenuPath, string MenuCaption, int ActionID);
        string RegisterMenuItemA(int FormID, int MenuID, string ParentMenuPath, string MenuCaption, int ActionID,
                                 string RelativeItemCaption, int ShortcutKey, int ShortcutModifiers, bool InsertBefore);
        void UnregisterMenuItem(string MenuToken);
        bool GetRegisteredMenuItemChecked(string MenuToken);
        void SetRegisteredMenuItemChecked(string MenuToken, bool Checked);
        void SetMenuGlyph(string MenuToken, byte[] LargeGlyph, byte[] SmallGlyph, string Caption, string Hint);
        void AssignMenuItemToToolbar(string MenuToken, string ToolbarName, bool Visible);
        void RemoveMenuItemFromToolbar(string MenuToken, string ToolbarName);
        IDVDProfilerPluginHostWindow CreateHostWindow(string Caption);
        IDVDInfo GetDisplayedDVD();
        object GetFlaggedProfileIDs();
        object GetAllProfileIDs();
        void DVDByProfileID(out IDVDInfo DVD, string ProfileID, int CollectionIndex, int Flags);
        int GetInterfaceColor(int ColorIndex);
        object GetCastHeadshot(string FirstName, string MiddleName, string LastName, int BirthYear);
        object GetCrewHeadshot(string FirstName, string MiddleName, string LastName, int BirthYear);
        void ShowNotification(string Message, string Title);
        string GetLastError();
    }

    public interface IDVDInfo
    {
        string GetXML(bool IncludeAll);
        string GetProfileID();
        string GetTitle();
        string GetOriginalTitle();
        int GetProductionYear();
        int GetCastCount();
        void GetCastByIndex(int Index, out string FirstName, out string MiddleName, out string LastName, out int BirthYear,
                            out string Role, out string CreditedAs, out bool Voice, out bool Uncredited, out bool Puppeteer);
        int GetCrewCount();
        void GetCrewByIndex(int Index, out string FirstName, out string MiddleName, out string LastName, out int BirthYear,
                            out int CreditType, out int CreditSubtype, out string CreditedAs);
    }

    public interface IDVDProfilerPluginHostWindow
    {
        void ShowWindow();
        void HideWindow();
        void CloseWindow();
        int GetWindowHandle();
        void SetInitialSize(int Width, int Height);
    }
}
