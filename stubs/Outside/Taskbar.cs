// Stand-in for Microsoft.WindowsAPICodePack's TaskbarManager, which no registry here serves.
// There is no Windows taskbar here, so the platform is reported as unsupported.
namespace Microsoft.WindowsAPICodePack.Taskbar
{
    public enum TaskbarProgressBarState { NoProgress }

    public class TaskbarManager
    {
        public static bool IsPlatformSupported { get { return false; } }
        public static TaskbarManager Instance { get; } = new TaskbarManager();
        public void SetProgressValue(int currentValue, int maximumValue) { }
        public void SetProgressState(TaskbarProgressBarState state) { }
    }
}
