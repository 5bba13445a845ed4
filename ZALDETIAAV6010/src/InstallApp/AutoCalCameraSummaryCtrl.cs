using System;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// One camera's tab on the auto calibration summary page: its name and pose. The pose is
    /// read each time the tab is shown, so it is the camera's pose at that moment.
    /// </summary>
    public partial class AutoCalCameraSummaryCtrl : UserControl
    {
        private Camera m_hCamera;

        public AutoCalCameraSummaryCtrl(Camera hCamera)
        {
            m_hCamera = hCamera;
            InitializeComponent();
            lblCameraName.Text = m_hCamera.ComponentName + " camera";
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (this.Visible)
            {
                TunnelDevicePose userUnitsPose = new TunnelDevicePose();
                TunnelDevice.ConvertDevicePoseFromInchesToUserUnits(m_hCamera.getDevicePose(), userUnitsPose);
                string strUnits = Tunnel.GetUserUnitsString();
                lblPose.Text = String.Format("X: {0:F3} {6}\nY: {1:F3} {6}\nZ: {2:F3} {6}\nRoll: {3:F2} degrees\nPitch: {4:F2} degrees\nYaw: {5:F2} degrees",
                    userUnitsPose.m_dX, userUnitsPose.m_dY, userUnitsPose.m_dZ,
                    userUnitsPose.m_dRoll, userUnitsPose.m_dPitch, userUnitsPose.m_dYaw, strUnits);
            }
        }
    }
}
