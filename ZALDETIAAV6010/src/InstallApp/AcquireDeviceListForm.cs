using System;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Shown modally while the heartbeat listener runs; the listener's completion handler closes
    /// it, so it has no close box of its own.
    /// </summary>
    public partial class AcquireDeviceListForm : Form
    {
        public AcquireDeviceListForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Each call carries only the new text; its lines are added below the earlier ones.
        /// </summary>
        public void SetProgress(int percent, int status, string msg)
        {
            progressBar.Value = percent;
            foreach (string strLine in msg.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries))
            {
                lstMessages.Items.Add(strLine);
            }
            if (lstMessages.Items.Count > 0)
            {
                lstMessages.TopIndex = lstMessages.Items.Count - 1;
            }
        }
    }
}
