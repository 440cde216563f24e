// Stand-in for the product's OEM layer (Galtarix.OEM.Product): the branding of the statistics viewer,
// i.e. its name for message boxes and a plain splash window showing that name.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Galtarix.OEM
{
    public interface IOemStatisticsViewer
    {
        string MsgBoxTitle { get; }
        void ShowSplash();
        void HideSplash();
    }

    public class OemInfo
    {
        // folder: the program's folder, where the OEM resources lie; it must exist.
        public IOemStatisticsViewer InitStatisticalViewerResources(string folder)
        {
            if (!Directory.Exists(folder)) throw new DirectoryNotFoundException(folder);
            return new StatisticsViewerResources();
        }

        private class StatisticsViewerResources : IOemStatisticsViewer
        {
            private Form m_splash;

            public string MsgBoxTitle { get { return "Statistics Viewer"; } }

            // Shows the splash without blocking; it stays until HideSplash.
            public void ShowSplash()
            {
                if (m_splash != null) return;
                m_splash = new Form { FormBorderStyle = FormBorderStyle.None, StartPosition = FormStartPosition.CenterScreen, Size = new Size(360, 140), ShowInTaskbar = false, TopMost = true, BackColor = Color.FromArgb(196, 218, 250) };
                m_splash.Controls.Add(new Label { Text = MsgBoxTitle, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter, Font = new Font(FontFamily.GenericSansSerif, 18f, FontStyle.Bold) });
                m_splash.Show();
                m_splash.Refresh();
            }

            public void HideSplash()
            {
                if (m_splash == null) return;
                m_splash.Close();
                m_splash.Dispose();
                m_splash = null;
            }
        }
    }
}
