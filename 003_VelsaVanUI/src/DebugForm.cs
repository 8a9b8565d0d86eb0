using System.Drawing;
using System.Windows.Forms;

namespace VelsaVan.UI
{
    /// <summary>
    /// Shows the installer's debug log; Interface shows it only in beta builds.
    /// </summary>
    public class DebugForm : Form
    {
        readonly ListBox logList = new ListBox();

        public DebugForm()
        {
            Text = "Debug log";
            ClientSize = new Size(600, 300);
            logList.Dock = DockStyle.Fill;
            Controls.Add(logList);
        }

        public void log(string text)
        {
            logList.Items.Add(text);
            logList.TopIndex = logList.Items.Count - 1;
        }
    }
}
