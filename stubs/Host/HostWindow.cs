// Part of the stand-in host (see Program.cs): a window that the host hands to the plug-in for a
// panel. Closing it by hand hides it and tells the plug-in (event 302).
using System.Windows.Forms;
using Invelos.DVDProfilerPlugin;

namespace Host
{
    public class HostWindow : Form, IDVDProfilerPluginHostWindow
    {
        private bool mClosing;

        public HostWindow(HostForm host, string caption)
        {
            Text = caption;
            Owner = host;
            ShowInTaskbar = false;
            FormClosing += (sender, e) =>
            {
                if (mClosing || e.CloseReason != CloseReason.UserClosing) return;
                e.Cancel = true;
                Hide();
                host.SendEvent(302, GetWindowHandle());
            };
        }

        public void ShowWindow() => Show();
        public void HideWindow() => Hide();
        public int GetWindowHandle() => Handle.ToInt32();
        public void SetInitialSize(int Width, int Height) => ClientSize = new System.Drawing.Size(Width, Height);

        public void CloseWindow()
        {
            mClosing = true;
            Close();
        }
    }
}
