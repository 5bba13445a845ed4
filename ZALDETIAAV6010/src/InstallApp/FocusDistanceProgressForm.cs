using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Modal progress window of a camera focus distance measurement: progress, the current
    /// values and the latest scan row as a grey-level trace. Cancel only asks the owner to stop;
    /// the owner closes the window when the measurement completes.
    /// </summary>
    public partial class FocusDistanceProgressForm : Form
    {
        public delegate int CancelFocusOperation();

        private CancelFocusOperation m_cancelFocusOperation;
        private byte[] m_arrImageData = new byte[0];

        public FocusDistanceProgressForm(CancelFocusOperation cancelFocusOperation, string cameraName)
        {
            m_cancelFocusOperation = cancelFocusOperation;
            InitializeComponent();
            this.Text = "Focus Distance Measurement -- " + cameraName + " camera";
        }

        public void SetProgress(int percent, int status, double focusDistanceInInches, double qualityScore, uint fsmCounts, byte[] imageData)
        {
            progressBar.Value = Math.Max(progressBar.Minimum, Math.Min(progressBar.Maximum, percent));
            lblValues.Text = String.Format("Focus distance: {0:F2} {1}    Focus quality score: {2:F3}    FSM position: {3} counts    Status: {4}",
                Tunnel.ConvertInchToUserUnits(focusDistanceInInches), Tunnel.GetUserUnitsString(), qualityScore, fsmCounts, status);
            m_arrImageData = imageData;
            imagePictBox.Invalidate();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            btnCancel.Enabled = false;
            m_cancelFocusOperation();
        }

        // Grey levels 0..255 run from the bottom to the top of the box, the row's pixels from
        // left to right.
        private void imagePictBox_Paint(object sender, PaintEventArgs e)
        {
            Rectangle rect = imagePictBox.ClientRectangle;
            e.Graphics.FillRectangle(Brushes.Black, rect);
            if (m_arrImageData.Length < 2 || rect.Width < 2 || rect.Height < 2)
            {
                return;
            }
            PointF[] arrLinePnts = new PointF[m_arrImageData.Length];
            for (int i = 0; i < m_arrImageData.Length; i++)
            {
                arrLinePnts[i] = new PointF(i * (float)(rect.Width - 1) / (m_arrImageData.Length - 1),
                                            (rect.Height - 1) - m_arrImageData[i] * (float)(rect.Height - 1) / 255.0f);
            }
            e.Graphics.DrawLines(Pens.Lime, arrLinePnts);
        }
    }
}
