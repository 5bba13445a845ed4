/*
 * Models one line-scan camera of the tunnel: it exchanges its Camera_Configuration attributes with
 * the XML document, commands the camera head through a per-instance interface handle, and collects
 * and draws its scan rows. SendCameraCommand opens the handle only on first use, under
 * m_CameraInterfaceLock, and only once the device has an IP address; Shutdown closes it. One
 * static UDP receive loop serves all cameras: the first initializeCameraInterface call starts it
 * and the last StopCameraImageDataRx stops it. Each row goes into the owning camera's buffer,
 * signals m_hImageDataRxEvent and raises CameraImageDataRcvdEvent, so the focus and gain routines
 * can wait for a fresh row.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using ZALDETIA.AV6010.PQIIICameraDiagnosticMsgTypeDLLLayer;
using ZALDETIA.AV6010.TopCameraInstallWizard;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Tunnel device for a line-scan camera. It reads and writes its Camera_Configuration section
    /// of the tunnel XML file, commands the camera head through iMX31Interface.dll, receives the
    /// camera's scan rows on UDP and points the camera's image upload through its telnet shell.
    /// </summary>
    public class Camera : TunnelDevice
    {
        /// <summary>
        /// One scan row: a 22-byte header (video gain at byte 14) followed by the pixels.
        /// </summary>
        private const int m_nImageRowSizeInBytes = 8192;
        /// <summary>
        /// Pixel loops and the trace start after these bytes, so each row holds 8192 - 22 = 8170
        /// pixel values.
        /// </summary>
        private const int m_nImageRowHeaderSizeInBytes = 22;
        /// <summary>
        /// UDP port that ImageDataReceiveThread binds and that SetCameraTransmitImageData gives the
        /// camera as its destination, so both sides use the same value.
        /// </summary>
        private const int m_nImageDataPort = 4001;
        /// <summary>
        /// Passed to the camera as nUpdatePeriodInMSec in every transmit request, both enable and
        /// disable.
        /// </summary>
        private const ushort m_nImageDataUpdatePeriodInMSec = 30;
        /// <summary>
        /// Port placed after the local address in the ids_host shell command sent by
        /// ChangeConfigOfCameraIDSInterface.
        /// </summary>
        private const int m_nIDSImageUploadPort = 9950;
        /// <summary>
        /// Line rate sent with the simulated tachometer source during image capture, and the
        /// fallback line rate when the tunnel has no conveyor.
        /// </summary>
        private const uint m_uSimulatedTachLineRate = 10000;
        /// <summary>
        /// Size of the buffer handed to GetCameraHeaderTable, and so the number of lines in the
        /// saved header table file.
        /// </summary>
        private const int m_nHeaderTableSizeInBytes = 2048;

        // Integer values that iMX31Interface.dll takes for its modes.
        private const int m_nRequestedFocusMode = 0;
        private const int m_nFixedFocusMode = 1;
        private const int m_nGainCompensationMode = 0;
        private const int m_nFixedGainMode = 1;
        private const int m_nNoStatusRequest = 0;
        private const int m_nDiagnosticStatusRequest = 1;
        /// <summary>
        /// Tach source codes: RestoreTachSourceToSystemConfiguration picks between them, while
        /// SetupCameraToMultiCastImageData always forces the simulated one.
        /// </summary>
        private const int m_nExternalTachometer = 0;
        private const int m_nSimulateAt10KHz = 1;

        public delegate void CameraImageDataRcvdEventHandler(object sender, CameraImageDataEventArgs arg);
        /// <summary>
        /// Carries its own full row, header included. Each raise, and each caller of
        /// GetCameraImageData, gets its own instance, so a handler can keep the array after it
        /// returns.
        /// </summary>
        public class CameraImageDataEventArgs : EventArgs
        {
            public byte[] m_arrCameraImageData = new byte[m_nImageRowSizeInBytes];

            public CameraImageDataEventArgs()
            {
            }
        }

        /// <summary>
        /// Guards only adding and removing handlers, so that subscriptions from different threads
        /// do not lose one another; raising takes a snapshot instead.
        /// </summary>
        private readonly object m_CameraImageDataRxEventLock = new object();

        private event CameraImageDataRcvdEventHandler m_CameraImageDataRcvdEvent;

        /// <summary>
        /// Raised on the receive thread for every scan row; handlers that touch controls must
        /// marshal to the UI thread.
        /// </summary>
        public event CameraImageDataRcvdEventHandler CameraImageDataRcvdEvent
        {
            add
            {
                lock (m_CameraImageDataRxEventLock) { m_CameraImageDataRcvdEvent += value; }
            }
            remove
            {
                lock (m_CameraImageDataRxEventLock) { m_CameraImageDataRcvdEvent -= value; }
            }
        }

        protected virtual void OnCameraImageDataReceived(CameraImageDataEventArgs arg)
        {
            // Copying the field to a local means that a handler removed on another thread after
            // the null check cannot leave a null delegate to call.
            CameraImageDataRcvdEventHandler handler = m_CameraImageDataRcvdEvent;
            if (handler != null)
            {
                handler(this, arg);
            }
        }

        /// <summary>
        /// Selects what PaintTopCameraPicture draws. The two read pictures force the sign of the
        /// pitch, the two box pictures add a box 8 or 16 inches high, and the two measure pictures
        /// add dimension lines.
        /// </summary>
        public enum eTopViewPictureType
        {
            FrontReadCamera,
            BackReadCamera,
            BoxNbr1AtCamera,
            BoxNbr2AtCamera,
            MeasureReadAngle,
            MeasureXScanOffset,
            PoseSummary
        }

        /// <summary>
        /// The numeric values index m_arrMountingNames, so the two lists must keep the same order.
        /// </summary>
        private enum eCameraMounting
        {
            Top = 0,
            TopFront,
            TopBack,
            LeftSide,
            RightSide,
            Bottom
        }
        // XML text of each mounting, in the order of eCameraMounting.
        private static readonly string[] m_arrMountingNames = { "Top", "Top_Front", "Top_Back", "Left_Side", "Right_Side", "Bottom" };

        /// <summary>
        /// Matched against the Number attribute of Camera_Configuration, and part of the component
        /// name passed to the base, "Camera" followed by the number.
        /// </summary>
        private int m_nCameraNumber;
        private eCameraMounting m_eMounting = eCameraMounting.Top;
        /// <summary>
        /// The front and back read flags are saved together as Read_Sides: both true gives Both,
        /// neither gives None.
        /// </summary>
        private bool m_bReadsPackageFrontSide = true;
        private bool m_bReadsPackageBackSide = false;
        /// <summary>
        /// Saved as Orientation_Verified, 1 or 0; see CameraReadOrientationNeedsToBeVerified.
        /// </summary>
        private bool m_bReadOrientationVerified = false;
        /// <summary>
        /// Configuration value only; RestoreCameraToSystemConfiguration sends it to the camera
        /// head.
        /// </summary>
        private bool m_bDigitalZoomEnabled = false;

        /// <summary>
        /// These defaults hold only until the XML section is read; a read that finds Near not below
        /// Far rejects the section.
        /// </summary>
        private uint m_uNearWorkingDistanceInInches = 30;
        private uint m_uFarWorkingDistanceInInches = 85;
        private int m_nNearDistanceDPI = 240;
        private int m_nFarDistanceDPI = 110;
        private double m_dLensFocalLengthInMM = 85.0;
        private double m_dCameraLPI = 100.0;
        private double m_dHostMsgTransmitPtInInches = 0.0;
        private string m_strFocusTargetPosition = "Center";

        public string[] m_arrAutoCalibrationDataFilenames = new string[2] { "", "" };

        // Scan rows of all cameras arrive on one port of this PC, so one receiver serves them.
        private static readonly object s_ImageDataRxLock = new object();
        /// <summary>
        /// Number of Camera instances whose interface is started. The step from 0 to 1 starts the
        /// receiver and the step from 1 to 0 stops it, both under s_ImageDataRxLock.
        /// </summary>
        private static int s_nCameraInterfacesStarted = 0;
        /// <summary>
        /// Delegate that runs the receive loop asynchronously. Its IAsyncResult is kept so that the
        /// last stop can call EndInvoke and wait for the loop to exit.
        /// </summary>
        private static MethodInvoker s_miImageDataRx = null;
        private static IAsyncResult s_resultImageDataRx;
        /// <summary>
        /// Auto-reset, so the one Set from the last stop releases the loop's poll once and then
        /// clears itself; the next start begins unsignalled.
        /// </summary>
        private static AutoResetEvent s_hExitImageDataRxThread = new AutoResetEvent(false);
        /// <summary>
        /// Owner of rows whose sender address matches no camera. SetupCameraToMultiCastImageData
        /// sets it, and StopCameraMultiCastOfImageData clears it only if it still points to the
        /// same camera.
        /// </summary>
        private static Camera s_hTransmittingCamera = null;
        /// <summary>
        /// Per-instance guard, so that repeated start or stop calls on one camera change the shared
        /// count only once.
        /// </summary>
        private bool m_bCameraInterfaceStarted = false;

        /// <summary>
        /// Guards m_arrImageData and m_bImageDataReceived between the receive loop and the readers.
        /// </summary>
        private readonly object m_ImageDataLock = new object();
        private byte[] m_arrImageData = new byte[m_nImageRowSizeInBytes];
        private bool m_bImageDataReceived = false;
        /// <summary>
        /// Manual-reset, so that a waiting reader still sees the signal if several rows arrive
        /// before it wakes; GetCameraImageData resets it before each wait.
        /// </summary>
        private ManualResetEvent m_hImageDataRxEvent = new ManualResetEvent(false);

        private readonly object m_CameraInterfaceLock = new object();
        /// <summary>
        /// Handle from OpenCameraInterface; IntPtr.Zero means not open. It is read and written only
        /// under m_CameraInterfaceLock.
        /// </summary>
        private IntPtr m_hCameraInterface = IntPtr.Zero;
        /// <summary>
        /// Wraps one DLL call that takes the open handle and returns its status; SendCameraCommand
        /// treats any non-zero status as failure.
        /// </summary>
        private delegate int CameraCommand(IntPtr hCamera);

        //*************************************************************************
        // Public Properties
        //*************************************************************************
        public uint nearWorkingDistanceInInches { get { return m_uNearWorkingDistanceInInches; } }
        public uint farWorkingDistanceInInches { get { return m_uFarWorkingDistanceInInches; } }
        public int nearDistanceDPI { get { return m_nNearDistanceDPI; } }
        public int farDistanceDPI { get { return m_nFarDistanceDPI; } }
        public double cameraLensFocalLengthInMM { get { return m_dLensFocalLengthInMM; } }
        public double CameraLPI { get { return m_dCameraLPI; } }
        public double HostMsgTransmitPtInInches { get { return m_dHostMsgTransmitPtInInches; } }
        public string FocusTargetPosition { get { return m_strFocusTargetPosition; } }
        /// <summary>
        /// The camera's scan line must lie at least this far downstream of the RangeFinder's, so
        /// that the package height is known before the package reaches the camera.
        /// </summary>
        public static double MinimumCameraXScanOffsetFromRangerInInches { get { return 24.0; } }

        //*************************************************************************
        // Constructor
        //*************************************************************************
        public Camera(Tunnel hTunnel, int nCameraNumber) :
            base(hTunnel, "Camera" + nCameraNumber.ToString(), TunnelComponentType.Camera)
        {
            m_nCameraNumber = nCameraNumber;
            m_strTelnetUserName = "root";
            m_strTelnetPassword = "root";
        }

        /// <summary>
        /// Returns non-zero when the camera's section of the XML file is missing or invalid.
        /// </summary>
        public override int initialize()
        {
            // The base initialization runs first; the XML read then fills this camera's fields,
            // and its status is the result.
            base.initialize();
            return UpdateTunnelParameters(true);
        }

        public override int Shutdown()
        {
            // Stops this camera's share of the receiver first. If it was the last started camera,
            // this blocks until the receive loop has exited.
            StopCameraImageDataRx();
            // Taking the lock makes sure no SendCameraCommand is using the handle while it is
            // closed.
            lock (m_CameraInterfaceLock)
            {
                if (m_hCameraInterface != IntPtr.Zero)
                {
                    PQIIICameraDiagnosticMsgTypeDLL.CloseCameraInterface(m_hCameraInterface);
                    // Zeroing the handle lets a later command open the interface again.
                    m_hCameraInterface = IntPtr.Zero;
                }
            }
            return base.Shutdown();
        }

        //*************************************************************************
        // XML parameters
        //*************************************************************************
        private static string ExchangeAttribute(XmlNode xmlNode, string strAttributeName, string strValue, bool bReadParam)
        {
            // A missing element or attribute throws, and the caller reports the section invalid.
            XmlAttribute xmlAttrib = xmlNode.Attributes[strAttributeName];
            if (bReadParam)
            {
                // A read returns the trimmed text and leaves the attribute untouched.
                return xmlAttrib.Value.Trim();
            }
            // A write sets the attribute and returns the same text, so callers parse the result
            // the same way in both directions and their fields end up unchanged.
            xmlAttrib.Value = strValue;
            return strValue;
        }

        /// <summary>
        /// With bReadParam true this loads the camera's section (Camera_Configuration with this
        /// camera's Number) from the XML document; with false it writes the current values back.
        /// Working distances are kept in inches; the host message transmit point and the pose are
        /// in user units in the file. Returns -1 when the section is missing or invalid.
        /// </summary>
        public override int UpdateTunnelParameters(bool bReadParam)
        {
            int status = 0;
            string textNodeName = "Camera_Configuration";
            try
            {
                // The XPath picks the element whose Number equals this camera's number. With no
                // match the node is null, the next line throws, and the catch turns that into
                // status -1.
                XmlNode xmlNode = Tunnel.TunnelParameterXMLDoc.DocumentElement.SelectSingleNode(textNodeName + "[@Number='" + m_nCameraNumber.ToString() + "']");
                // The name is always read, even when writing, so ComponentName and the error
                // messages follow the file.
                ComponentName = xmlNode.Attributes["Name"].Value.Trim();

                // A write stores the string form of the MAC. A read parses the text into bytes and
                // then reformats it, so m_strDeviceMACID takes the form
                // ConvertMACIDByteArrayToString produces.
                string strValue = ExchangeAttribute(xmlNode["Network"], "MAC_ID", m_strDeviceMACID, bReadParam);
                if (bReadParam)
                {
                    if (TunnelDevice.ConvertMACIDStringToByteArray(strValue, ref m_arrDeviceMACID) != 0)
                    {
                        throw new FormatException("Invalid MAC ID '" + strValue + "'.");
                    }
                    TunnelDevice.ConvertMACIDByteArrayToString(m_arrDeviceMACID, ref m_strDeviceMACID);
                }

                XmlNode xnMountingPosition = xmlNode["Mounting_Position"];
                // A write stores the name at the enum's index. A read looks for a case-insensitive
                // match, e.g. "top_front" gives index 1, TopFront.
                strValue = ExchangeAttribute(xnMountingPosition, "Value", m_arrMountingNames[(int)m_eMounting], bReadParam);
                if (bReadParam)
                {
                    int nMounting = Array.FindIndex(m_arrMountingNames, delegate(string s) { return string.Compare(s, strValue, true) == 0; });
                    if (nMounting < 0)
                    {
                        throw new FormatException("Unknown mounting position '" + strValue + "'.");
                    }
                    m_eMounting = (eCameraMounting)nMounting;
                }

                // Example: front only gives "Front", which after ToLower sets front true and back
                // false. Any other text, such as "None", clears both flags.
                string strSides = (m_bReadsPackageFrontSide && m_bReadsPackageBackSide) ? "Both" : (m_bReadsPackageFrontSide ? "Front" : (m_bReadsPackageBackSide ? "Back" : "None"));
                strSides = ExchangeAttribute(xnMountingPosition, "Read_Sides", strSides, bReadParam).ToLower();
                m_bReadsPackageFrontSide = (strSides == "front") || (strSides == "both");
                m_bReadsPackageBackSide = (strSides == "back") || (strSides == "both");

                strValue = ExchangeAttribute(xnMountingPosition, "Orientation_Verified", m_bReadOrientationVerified ? "1" : "0", bReadParam);
                // Convert.ToInt32 throws on non-numeric text, which rejects the section; any
                // non-zero number counts as verified.
                m_bReadOrientationVerified = (Convert.ToInt32(strValue) != 0);

                // The base class exchanges the pose on the same element. Its failure marks the
                // result invalid, but the remaining attributes are still exchanged.
                if (UpdateTunnelDeviceParameters(bReadParam, xnMountingPosition) != 0)
                {
                    status = -1;
                }

                XmlNode xnWorkingDistance = xmlNode["Working_Distance"];
                // Convert.ToUInt32 throws on negative or fractional text, which rejects the
                // section.
                m_uNearWorkingDistanceInInches = Convert.ToUInt32(ExchangeAttribute(xnWorkingDistance, "Near", m_uNearWorkingDistanceInInches.ToString(), bReadParam));
                m_uFarWorkingDistanceInInches = Convert.ToUInt32(ExchangeAttribute(xnWorkingDistance, "Far", m_uFarWorkingDistanceInInches.ToString(), bReadParam));
                m_nNearDistanceDPI = Convert.ToInt32(ExchangeAttribute(xnWorkingDistance, "Near_DPI", m_nNearDistanceDPI.ToString(), bReadParam));
                m_nFarDistanceDPI = Convert.ToInt32(ExchangeAttribute(xnWorkingDistance, "Far_DPI", m_nFarDistanceDPI.ToString(), bReadParam));
                // Checked on both read and write; throwing here stops the attributes below from
                // being exchanged.
                if (m_uNearWorkingDistanceInInches >= m_uFarWorkingDistanceInInches)
                {
                    throw new FormatException("Near working distance must be less than the far working distance.");
                }

                // Written with one decimal, so a focal length of 85.26 is saved as 85.3.
                m_dLensFocalLengthInMM = Convert.ToDouble(ExchangeAttribute(xmlNode["Lens"], "Focal_Length", m_dLensFocalLengthInMM.ToString("0.0"), bReadParam));
                m_dCameraLPI = Convert.ToDouble(ExchangeAttribute(xmlNode["Scan"], "LPI", m_dCameraLPI.ToString("0.0"), bReadParam));
                m_strFocusTargetPosition = ExchangeAttribute(xmlNode["Focus_Target"], "Position", m_strFocusTargetPosition, bReadParam);
                // The file holds user units and memory holds inches. A write converts inches to
                // user units with three decimals and a read converts back, so a round trip can
                // round to 0.001 user unit.
                m_dHostMsgTransmitPtInInches = Tunnel.ConvertUserUnitsToInches(Convert.ToDouble(ExchangeAttribute(xmlNode["Host_Message"], "TransmitPoint",
                    Tunnel.ConvertInchToUserUnits(m_dHostMsgTransmitPtInInches).ToString("0.000"), bReadParam)));
                strValue = ExchangeAttribute(xmlNode["Digital_Zoom"], "Enabled", m_bDigitalZoomEnabled ? "1" : "0", bReadParam);
                m_bDigitalZoomEnabled = (Convert.ToInt32(strValue) != 0);
            }
            catch (Exception ex)
            {
                // Any exception, from a missing element to a bad number, ends the exchange at that
                // point; fields set before it keep their new values.
                status = -1;
                if (bReadParam)
                {
                    AV6010Install.AV6010_MessageBox("Error: Could not read <" + textNodeName + "> section of camera number " + m_nCameraNumber.ToString() + " in XML tunnel parameters file.\r\nMessage: " + ex.Message);
                }
                else
                {
                    AV6010Install.AV6010_MessageBox("Error: Could not write <" + textNodeName + "> section of camera '" + ComponentName + "' in XML tunnel parameters file.\r\nMessage: " + ex.Message);
                }
            }
            finally
            {
                // Runs on success and failure alike, so SaveRequired is false after every
                // exchange.
                SaveRequired = false;
            }
            // Validity follows the last exchange, whether it was a read or a write.
            XMLParameterDataValid = (status == 0);
            return status;
        }

        //*************************************************************************
        // Mounting
        //*************************************************************************
        public bool IsTopMountedCamera()
        {
            // Top-front and top-back count as top, so they also get the top camera wizard in
            // FormClickHandler.
            return (m_eMounting == eCameraMounting.Top) || IsTopFrontMountedCamera() || IsTopBackMountedCamera();
        }

        public bool IsTopFrontMountedCamera() { return m_eMounting == eCameraMounting.TopFront; }

        public bool IsTopBackMountedCamera() { return m_eMounting == eCameraMounting.TopBack; }

        public bool IsBottomMountedCamera() { return m_eMounting == eCameraMounting.Bottom; }

        public bool IsSideMountedCamera() { return IsLeftSideMountedCamera() || IsRightSideMountedCamera(); }

        public bool IsLeftSideMountedCamera() { return m_eMounting == eCameraMounting.LeftSide; }

        public bool IsRightSideMountedCamera() { return m_eMounting == eCameraMounting.RightSide; }

        public bool CanViewPackageFrontSide() { return m_bReadsPackageFrontSide; }

        public bool CanViewPackageBackSide() { return m_bReadsPackageBackSide; }

        public bool CanViewTwoPackageSides() { return m_bReadsPackageFrontSide && m_bReadsPackageBackSide; }

        /// <summary>
        /// A plain top camera that reads one package side can be tilted either way; which side it
        /// reads stays to be confirmed by the installer until CameraReadOrientationVerified.
        /// </summary>
        public bool CameraReadOrientationNeedsToBeVerified()
        {
            // Top-front and top-back return false here, because only the plain Top value is
            // tested.
            return (m_eMounting == eCameraMounting.Top) && !CanViewTwoPackageSides() && !m_bReadOrientationVerified;
        }

        public void CameraReadOrientationVerified()
        {
            m_bReadOrientationVerified = true;
            // Marks the change for saving; UpdateTunnelParameters(false) writes it as
            // Orientation_Verified.
            SaveRequired = true;
        }

        public void SetFrontPackageSideReadEnable()
        {
            // Both side setters leave exactly one side enabled, so the saved Read_Sides becomes
            // Front or Back.
            m_bReadsPackageFrontSide = true;
            m_bReadsPackageBackSide = false;
            SaveRequired = true;
        }

        public void SetBackPackageSideReadEnable()
        {
            m_bReadsPackageFrontSide = false;
            m_bReadsPackageBackSide = true;
            SaveRequired = true;
        }

        /// <summary>
        /// Top cameras have a wizard; the others keep the base handler.
        /// </summary>
        public override void FormClickHandler(object sender, EventArgs e)
        {
            if (!IsTopMountedCamera())
            {
                base.FormClickHandler(sender, e);
                return;
            }
            startWizardButton = (Button)sender;

            // The main UI stays disabled while the modeless wizard is open. Only the WizardClosed
            // handler enables it again, so that subscription is made before Show.
            Tunnel.MainForm.EnableUIControls(false);
            TopCameraWizard frmTopCameraWizard = new TopCameraWizard(Tunnel.MainForm, this);
            frmTopCameraWizard.WizardClosed += new TopCameraWizard.WizardClosedEventHandler(frmTopCameraWizard_WizardClosed);
            frmTopCameraWizard.Show();
            frmTopCameraWizard.Activate();
        }

        Button startWizardButton;

        private void frmTopCameraWizard_WizardClosed(object sender, WizardFormClosedEventArgs args)
        {
            if (args.m_bWizardFinished)
            {
                // Both outcomes enable the main UI again below.
                Tunnel.MainForm.addInfoMessage("Successful " + ComponentName + " Camera Calibration.");
            }
            else
            {
                Tunnel.MainForm.addErrorMessage("Failed " + ComponentName + " Camera Calibration.");
            }

            Tunnel.MainForm.EnableUIControls(true);
        }

        //*************************************************************************
        // Pose
        //*************************************************************************
        /// <summary>
        /// The device pose locates the camera's scan line on the conveyor (X) with the camera's
        /// height and angles; the sensor pose used by the auto-calibration locates the camera
        /// itself, Z * tan(pitch) away along the conveyor. This turns a sensor pose back into the
        /// device pose; both are in the same units.
        /// </summary>
        public void ConvertSensorPoseToDevicePose(TunnelDevicePose sensorPose, TunnelDevicePose devicePose)
        {
            // After getPose, X is replaced. Example: X 10, Z 60 and pitch 10° give 10 + 60 × tan
            // 10° ≈ 10 + 10.58 = 20.58.
            sensorPose.getPose(devicePose);
            devicePose.m_dX = sensorPose.m_dX + sensorPose.m_dZ * Math.Tan(sensorPose.m_dPitch * Math.PI / 180.0);
        }

        /// <summary>
        /// Name line and sensor pose line in inches as the RangeFinder writes them, then the near
        /// and far working distances (inches) and the DPI at each.
        /// </summary>
        public override string WriteAutoCalSetupParameters()
        {
            string dataStr = ComponentName + "\r\n";

            TunnelDevicePose sensorPose = new TunnelDevicePose(m_DevicePose);
            // Inverse of ConvertSensorPoseToDevicePose: X moves back by Z × tan(pitch), e.g. X
            // 20.58, Z 60 and pitch 10° give about 10.0. It is computed in user units before the
            // conversion to inches.
            sensorPose.m_dX = m_DevicePose.m_dX - m_DevicePose.m_dZ * Math.Tan(m_DevicePose.m_dPitch * Math.PI / 180.0);
            TunnelDevice.ConvertDevicePoseFromUserUnitsToInches(sensorPose, sensorPose);
            dataStr += String.Format(
                "{0:F2}, {1:F2}, {2:F2}, {3:F2}, {4:F2}, {5:F2}",
                sensorPose.m_dX, sensorPose.m_dY, sensorPose.m_dZ,
                sensorPose.m_dRoll, sensorPose.m_dPitch, sensorPose.m_dYaw);
            dataStr += "\r\n";
            // Distances and DPI are written as integers; the defaults give "30, 85, 240, 110".
            dataStr += String.Format("{0}, {1}, {2}, {3}", m_uNearWorkingDistanceInInches, m_uFarWorkingDistanceInInches, m_nNearDistanceDPI, m_nFarDistanceDPI);
            dataStr += "\r\n";

            return dataStr;
        }

        //*************************************************************************
        // Camera head commands (iMX31Interface.dll)
        //*************************************************************************
        /// <summary>
        /// Opens the camera's interface once and keeps it until Shutdown. Nothing is sent before
        /// the camera's address has come from its heartbeat.
        /// </summary>
        private int SendCameraCommand(string strCommandName, CameraCommand command)
        {
            // Stays -1 when the device has no IP address yet, so such calls fail and warn without
            // calling the DLL.
            int nRetVal = -1;
            lock (m_CameraInterfaceLock)
            {
                if (HasIPAddressBeenAssignedToDevice)
                {
                    nRetVal = 0;
                    // The interface is opened only when no handle exists. A failed open returns
                    // the open status without running the command.
                    if (m_hCameraInterface == IntPtr.Zero)
                    {
                        nRetVal = PQIIICameraDiagnosticMsgTypeDLL.OpenCameraInterface(Tunnel.strLocalIPAddress, strDeviceIPAddr, 0, ref m_hCameraInterface);
                    }
                    if (nRetVal == 0)
                    {
                        nRetVal = command(m_hCameraInterface);
                    }
                }
            }
            // Every non-zero status, including -1 when no address is known, adds a warning that
            // names the command.
            if (nRetVal != 0)
            {
                Tunnel.MainForm.addWarningMessage(ComponentName + " camera command " + strCommandName + " failed, status = " + nRetVal.ToString());
            }
            return nRetVal;
        }

        public int SetCameraIlluminationMode(bool bIlluminationOn)
        {
            // Each anonymous method captures its argument and runs inside SendCameraCommand's lock
            // with the open handle; the same pattern is used for every head command below.
            return SendCameraCommand("SetCameraIlluminationMode", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraIlluminationMode(h, bIlluminationOn ? 1 : 0); });
        }

        public int SetCameraDigitalZoomMode(bool bDigitalZoomOn)
        {
            return SendCameraCommand("SetCameraDigitalZoomMode", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraDigitalZoomMode(h, bDigitalZoomOn ? 1 : 0); });
        }

        /// <summary>
        /// The digital zoom setting of the tunnel's configuration.
        /// </summary>
        public bool IsCameraDigitalZoomEnabled()
        {
            return m_bDigitalZoomEnabled;
        }

        public int SetCameraVideoGainMode(bool bFixedGain)
        {
            // False selects gain compensation mode, which DoEnviromentalCompensation and
            // RestoreCameraToSystemConfiguration both request.
            return SendCameraCommand("SetCameraVideoGainMode", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraVideoGainMode(h, bFixedGain ? m_nFixedGainMode : m_nGainCompensationMode); });
        }

        public int SetCameraVideoGainValue(uint uGainValue)
        {
            return SendCameraCommand("SetCameraFixedGainValue", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraFixedGainValue(h, uGainValue); });
        }

        public int OperateCameraInFixedFocusMode(bool bFixedFocus)
        {
            return SendCameraCommand("SetCameraFocusMode", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraFocusMode(h, bFixedFocus ? m_nFixedFocusMode : m_nRequestedFocusMode); });
        }

        /// <summary>
        /// Takes mils, thousandths of an inch, unlike the inch-based focus setters.
        /// </summary>
        public int SetCameraFarWorkingDistance(uint uFarWorkingDistanceInMils)
        {
            return SendCameraCommand("SetCameraFarWorkingDistance", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraFarWorkingDistance(h, uFarWorkingDistanceInMils); });
        }

        /// <summary>
        /// Moves the focus mirror to the distance; with bFixedFocusMode the camera is first put in
        /// fixed focus mode so that the distance holds.
        /// </summary>
        public int SetCameraFocusDistance(double dFocusDistanceInInches, bool bFixedFocusMode)
        {
            int nRetVal = 0;
            if (bFixedFocusMode)
            {
                nRetVal = OperateCameraInFixedFocusMode(true);
            }
            // Negative distances clamp to 0; e.g. 42.1234 inches becomes 42123 mils.
            uint uFocusDistanceInMils = (uint)Math.Round(Math.Max(0.0, dFocusDistanceInInches) * 1000.0);
            // A failed fixed focus request skips the move and returns its status.
            if (nRetVal == 0)
            {
                nRetVal = SendCameraCommand("MoveToFSMPositionInMilliInch", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.MoveToFSMPositionInMilliInch(h, uFocusDistanceInMils); });
            }
            return nRetVal;
        }

        public int SetAndReportCameraFocusDistance(double dFocusDistanceInInches, bool bFixedFocusMode, ref uint uFSMPositionInCounts, out string strErrorMsg)
        {
            strErrorMsg = string.Empty;
            int nRetVal = SetCameraFocusDistance(dFocusDistanceInInches, bFixedFocusMode);
            if (nRetVal == 0)
            {
                // Give the mirror time to move before its position is read back.
                Thread.Sleep(80);
                uint uCounts = 0;
                // Reads the position in raw counts only; GetImageAtFSMPosition also converts
                // counts to mils.
                nRetVal = SendCameraCommand("ReportFSMPosition", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.ReportFSMPosition(h, ref uCounts); });
                // Copied out after the call because C# does not let an anonymous method capture a
                // ref parameter.
                uFSMPositionInCounts = uCounts;
            }
            if (nRetVal != 0)
            {
                strErrorMsg = ComponentName + " camera failed to set its focus distance to " + dFocusDistanceInInches.ToString("0.000") + " inches, status = " + nRetVal.ToString();
            }
            return nRetVal;
        }

        /// <summary>
        /// Moves the focus mirror, waits for a scan row sent after the move and reports the
        /// mirror's position in counts and mils with it.
        /// </summary>
        public int GetImageAtFSMPosition(uint uCommandFSMPosInMils, bool bUseGainCompensation, ref byte[] imageData, out uint uReportedFSMPositionInCounts, out uint uReportedFSMPositionInMils, out string strErrorMsg)
        {
            uint uCounts = 0;
            uint uMils = 0;
            strErrorMsg = string.Empty;
            uReportedFSMPositionInCounts = uReportedFSMPositionInMils = 0;

            // Gain compensation selects the DLL's move variant; both variants take mils.
            int nRetVal = SendCameraCommand("MoveToFSMPosition", delegate(IntPtr h)
            {
                return bUseGainCompensation ? PQIIICameraDiagnosticMsgTypeDLL.MoveToFSMPositionInMilliInchWithGainCompensation(h, uCommandFSMPosInMils)
                                            : PQIIICameraDiagnosticMsgTypeDLL.MoveToFSMPositionInMilliInch(h, uCommandFSMPosInMils);
            });
            if (nRetVal != 0)
            {
                strErrorMsg = ComponentName + " camera failed to move its focus mirror to " + uCommandFSMPosInMils.ToString() + " mils.";
                return nRetVal;
            }

            CameraImageDataEventArgs rowData = new CameraImageDataEventArgs();
            // Waits up to 1 s for a row that arrives after this call, which comes after the move
            // command; no such row gives -20.
            if (GetCameraImageData(rowData, true) != 0)
            {
                strErrorMsg = ComponentName + " camera sent no image data.";
                return -20;
            }
            // Copies at most one row. A shorter caller array gets only its own length, and a
            // longer one keeps its tail.
            Array.Copy(rowData.m_arrCameraImageData, imageData, Math.Min(imageData.Length, m_nImageRowSizeInBytes));

            nRetVal = SendCameraCommand("ReportFSMPosition", delegate(IntPtr h)
            {
                int nStatus = PQIIICameraDiagnosticMsgTypeDLL.ReportFSMPosition(h, ref uCounts);
                // Counts are converted to mils only when the position report succeeds; the first
                // failing status is returned.
                return (nStatus != 0) ? nStatus : PQIIICameraDiagnosticMsgTypeDLL.ComputeDistanceFromCounts(h, uCounts, ref uMils);
            });
            // The out values are set even when reporting fails, holding whatever the DLL left in
            // them, or 0.
            uReportedFSMPositionInCounts = uCounts;
            uReportedFSMPositionInMils = uMils;
            if (nRetVal != 0)
            {
                strErrorMsg = ComponentName + " camera failed to report its focus mirror position.";
            }
            return nRetVal;
        }

        /// <summary>
        /// Returns 0 when the focus mirror works; otherwise its communication and PWM status.
        /// </summary>
        public int CheckCameraFSMStatus(out int nCommunicationStatus, out int nPWMStatus, out string strErrorMsg)
        {
            int nComm = 0;
            int nPWM = 0;
            int nRetVal = SendCameraCommand("GetFSMStatus", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.GetFSMStatus(h, ref nComm, ref nPWM); });
            nCommunicationStatus = nComm;
            nPWMStatus = nPWM;
            strErrorMsg = string.Empty;
            // A successful call that returns a non-zero communication or PWM status still counts
            // as a fault, reported as -10.
            if (nRetVal == 0 && (nComm != 0 || nPWM != 0))
            {
                nRetVal = -10;
            }
            if (nRetVal != 0)
            {
                // The PWM status is shown in hex, e.g. 18 prints as 0x12.
                strErrorMsg = ComponentName + " camera focus mirror fault: communication status = " + nComm.ToString() + ", PWM status = 0x" + nPWM.ToString("X");
            }
            return nRetVal;
        }

        /// <summary>
        /// Reads the camera's header table into HeaderTable_[name].txt of the data folder, one
        /// byte value a line.
        /// </summary>
        public int getCameraHeaderTable()
        {
            byte[] arrHeaderTable = new byte[m_nHeaderTableSizeInBytes];
            int nRetVal = SendCameraCommand("GetCameraHeaderTable", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.GetCameraHeaderTable(h, arrHeaderTable, m_nHeaderTableSizeInBytes); });
            if (nRetVal == 0)
            {
                // Joins the data folder and the name with a backslash, e.g. a camera named Top1
                // writes HeaderTable_Top1.txt.
                string strFileName = Tunnel.LocalDataFileDirectoryPath + "\\HeaderTable_" + ComponentName + ".txt";
                try
                {
                    // Writes one decimal value per line, 2048 lines in all; an existing file is
                    // overwritten.
                    System.IO.File.WriteAllLines(strFileName, Array.ConvertAll(arrHeaderTable, delegate(byte b) { return b.ToString(); }));
                }
                catch (Exception e)
                {
                    Tunnel.MainForm.addErrorMessage("Unable to save " + ComponentName + " camera header table to '" + strFileName + "': " + e.Message);
                    // -2 reports a file failure after the header table itself was read
                    // successfully.
                    nRetVal = -2;
                }
            }
            return nRetVal;
        }

        /// <summary>
        /// Focuses on the measured distance in gain compensation mode and scales the camera's
        /// environment gain so that the mean grey level of the next row comes to 150 (8.8 fixed
        /// point scale, 1.0 = 256).
        /// </summary>
        public int DoEnviromentalCompensation(double dMeasuredFocusDistanceInInches)
        {
            // Compensation mode is set before the compensating move. If it fails, the rest is
            // skipped and the failure is reported below.
            int nRetVal = SetCameraVideoGainMode(false);
            if (nRetVal == 0)
            {
                uint uFocusDistanceInMils = (uint)Math.Round(Math.Max(0.0, dMeasuredFocusDistanceInInches) * 1000.0);
                nRetVal = SendCameraCommand("MoveToFSMPositionInMilliInchWithGainCompensation", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.MoveToFSMPositionInMilliInchWithGainCompensation(h, uFocusDistanceInMils); });
            }
            CameraImageDataEventArgs rowData = new CameraImageDataEventArgs();
            // Only a row that arrives after the move counts; a missing row becomes -20.
            if (nRetVal == 0 && GetCameraImageData(rowData, true) != 0)
            {
                nRetVal = -20;
            }
            if (nRetVal == 0)
            {
                double dSum = 0.0;
                for (int i = m_nImageRowHeaderSizeInBytes; i < m_nImageRowSizeInBytes; i++)
                {
                    dSum += rowData.m_arrCameraImageData[i];
                }
                // The mean is taken over the 8170 pixel bytes and floored at 1, so an all-black
                // row cannot divide by zero.
                double dMean = Math.Max(1.0, dSum / (m_nImageRowSizeInBytes - m_nImageRowHeaderSizeInBytes));
                // Scale toward a target mean of 150 in 8.8 fixed point, clamped to 64..1024 (0.25x
                // to 4x). Mean 100 gives 256 × 150 / 100 = 384, i.e. 1.5x; mean 20 gives 1920,
                // which is clamped to 1024.
                uint uGainScale = (uint)Math.Min(1024.0, Math.Max(64.0, Math.Round(256.0 * 150.0 / dMean)));
                nRetVal = SendCameraCommand("SetCameraEnvironmentGainCompensationFactors", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraEnvironmentGainCompensationFactors(h, uGainScale, 0); });
                // The message is logged even when the set command failed; the returned status
                // tells the caller.
                Tunnel.MainForm.addInfoMessage(ComponentName + " camera environmental compensation: mean grey level " + dMean.ToString("0.0") + ", gain scale " + (uGainScale / 256.0).ToString("0.00") + ".");
            }
            else
            {
                Tunnel.MainForm.addErrorMessage(ComponentName + " camera environmental compensation failed, status = " + nRetVal.ToString());
            }
            return nRetVal;
        }

        /// <summary>
        /// The conveyor's tachometer drives the camera, or the camera's own simulated one when the
        /// tunnel's tach input is internal; the line rate follows belt speed and LPI.
        /// </summary>
        public int RestoreTachSourceToSystemConfiguration()
        {
            Conveyor hConveyor = Tunnel.getConveyor;
            // No conveyor, or a conveyor in external tach mode, selects the external source; a
            // conveyor with internal tach selects the simulated one.
            int nTachSource = ((hConveyor == null) || hConveyor.IsExternalTachInputMode()) ? m_nExternalTachometer : m_nSimulateAt10KHz;
            // Dividing feet per minute by 5 gives inches per second, which times LPI gives lines
            // per second: 300 ft/min and 100 LPI give 6000. The cast truncates any fraction.
            uint uLineRate = (hConveyor == null) ? m_uSimulatedTachLineRate : (uint)(hConveyor.GetConveyorSetpointSpeedInFeetPerMinute() / 5.0 * m_dCameraLPI);
            return SendCameraCommand("SetCameraTachometerSource", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraTachometerSource(h, uLineRate, nTachSource); });
        }

        private int SetCameraTransmitImageData(bool bEnable)
        {
            PQIIICameraDiagnosticMsgTypeDLL.IMAGE_ACQUIRE_DATA imageAcquireData = new PQIIICameraDiagnosticMsgTypeDLL.IMAGE_ACQUIRE_DATA();
            imageAcquireData.btEnableImageTx = (byte)(bEnable ? 1 : 0);
            imageAcquireData.btIPMessageType = 0;    // unicast
            // The destination is the local address as ASCII text in a fixed buffer. Copying at
            // most size - 1 bytes into the zero-filled array leaves a terminating zero.
            imageAcquireData.arrDestIPAddr = new byte[PQIIICameraDiagnosticMsgTypeDLL.IPADDR_STRING_SIZE];
            byte[] arrLocalIPAddr = System.Text.Encoding.ASCII.GetBytes(Tunnel.strLocalIPAddress);
            Array.Copy(arrLocalIPAddr, imageAcquireData.arrDestIPAddr, Math.Min(arrLocalIPAddr.Length, PQIIICameraDiagnosticMsgTypeDLL.IPADDR_STRING_SIZE - 1));
            // The same port the receive loop binds, so rows reach ImageDataReceiveThread.
            imageAcquireData.nDestinationPort = m_nImageDataPort;
            imageAcquireData.nUpdatePeriodInMSec = m_nImageDataUpdatePeriodInMSec;
            return SendCameraCommand("SetCameraTransmitImageDataMode", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraTransmitImageDataMode(h, ref imageAcquireData); });
        }

        /// <summary>
        /// Starts the camera sending its scan rows, unicast to this PC, with its simulated
        /// tachometer so that rows come while the conveyor stands still, and turns its light on.
        /// </summary>
        public int SetupCameraToMultiCastImageData()
        {
            // Set first, so rows from an address that matches no camera go to this camera as soon
            // as they start.
            s_hTransmittingCamera = this;
            // Only the transmit request decides the return value; the other commands here only add
            // warnings when they fail.
            SendCameraCommand("SetCameraStatusRequestMode", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraStatusRequestMode(h, m_nNoStatusRequest); });
            SendCameraCommand("SetCameraTachometerSource", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraTachometerSource(h, m_uSimulatedTachLineRate, m_nSimulateAt10KHz); });
            int nRetVal = SetCameraTransmitImageData(true);
            SetCameraIlluminationMode(true);
            return nRetVal;
        }

        public int StopCameraMultiCastOfImageData()
        {
            // Undoes the setup: transmit off, tach back to the system source, light off,
            // diagnostic status requests back on.
            int nRetVal = SetCameraTransmitImageData(false);
            RestoreTachSourceToSystemConfiguration();
            SetCameraIlluminationMode(false);
            SendCameraCommand("SetCameraStatusRequestMode", delegate(IntPtr h) { return PQIIICameraDiagnosticMsgTypeDLL.SetCameraStatusRequestMode(h, m_nDiagnosticStatusRequest); });
            // Cleared only if no other camera has taken over since, so stopping this camera leaves
            // another camera's fallback in place.
            if (s_hTransmittingCamera == this)
            {
                s_hTransmittingCamera = null;
            }
            return nRetVal;
        }

        //*************************************************************************
        // Image upload target (telnet)
        //*************************************************************************
        /// <summary>
        /// Sends one command to the camera's shell; the camera answers "OK" when it takes it.
        /// </summary>
        private int SendCameraShellCommand(string strCommand)
        {
            string strReply = string.Empty;
            int nRetVal = -1;
            if (HasIPAddressBeenAssignedToDevice)
            {
                // A telnet session is opened and closed around each single command.
                nRetVal = OpenTelnetSession();
                if (nRetVal == 0)
                {
                    nRetVal = SendTelnetCommand(strCommand, ref strReply);
                    // Leading and trailing spaces are trimmed before the test; any reply that does
                    // not start with OK gives -2.
                    if (nRetVal == 0 && !strReply.Trim().StartsWith("OK"))
                    {
                        nRetVal = -2;
                    }
                    // Closed whether or not the reply was OK.
                    CloseTelnetSession();
                }
            }
            if (nRetVal != 0)
            {
                Tunnel.MainForm.addErrorMessage(ComponentName + " camera did not accept '" + strCommand + "', status = " + nRetVal.ToString() + " " + strReply.Trim());
            }
            return nRetVal;
        }

        /// <summary>
        /// Points the camera's image upload at this PC, where the tunnel data capture listens.
        /// </summary>
        public int ChangeConfigOfCameraIDSInterface()
        {
            // The command is ids_host followed by the local address and port 9950, separated by
            // spaces.
            return SendCameraShellCommand("ids_host " + Tunnel.strLocalIPAddress + " " + m_nIDSImageUploadPort.ToString());
        }

        /// <summary>
        /// Puts back the camera's system settings: its configured upload target, focus mode,
        /// gain compensation, digital zoom and tachometer source. Returns the first failure.
        /// </summary>
        public int RestoreCameraToSystemConfiguration()
        {
            // Every step runs even after a failure, because the array initializer evaluates all
            // five calls in order.
            int[] arrStatus = {
                SendCameraShellCommand("ids_host restore"),
                OperateCameraInFixedFocusMode(IsBottomMountedCamera() || Tunnel.IsTunnelInFixedFocusMode()),
                SetCameraVideoGainMode(false),
                SetCameraDigitalZoomMode(IsCameraDigitalZoomEnabled()),
                RestoreTachSourceToSystemConfiguration() };
            // Array.Find returns the first non-zero status, or 0, the default for int, when every
            // step succeeded.
            return Array.Find(arrStatus, delegate(int n) { return n != 0; });
        }

        //*************************************************************************
        // Scan rows
        //*************************************************************************
        /// <summary>
        /// Starts receiving scan rows; the first camera starts the receiver shared by all.
        /// </summary>
        public int initializeCameraInterface()
        {
            lock (s_ImageDataRxLock)
            {
                if (!m_bCameraInterfaceStarted)
                {
                    m_bCameraInterfaceStarted = true;
                    // Post-increment: only the call that finds the count at 0 starts the loop,
                    // e.g. three cameras give counts 1, 2, 3 and a single start.
                    if (s_nCameraInterfacesStarted++ == 0)
                    {
                        // The loop is given the tunnel of the first camera started and uses it to
                        // map sender addresses to cameras.
                        Tunnel hTunnel = Tunnel;
                        s_miImageDataRx = new MethodInvoker(delegate { ImageDataReceiveThread(hTunnel); });
                        // BeginInvoke runs the loop on a thread-pool thread, and this call returns
                        // at once.
                        s_resultImageDataRx = s_miImageDataRx.BeginInvoke(null, null);
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Counterpart of initializeCameraInterface, called from Shutdown; it does nothing for a
        /// camera that was never started.
        /// </summary>
        private void StopCameraImageDataRx()
        {
            lock (s_ImageDataRxLock)
            {
                if (m_bCameraInterfaceStarted)
                {
                    m_bCameraInterfaceStarted = false;
                    // Pre-decrement: the camera that brings the count to 0 signals the loop and
                    // blocks in EndInvoke until it exits, inside s_ImageDataRxLock, so a new start
                    // waits for that exit.
                    if (--s_nCameraInterfacesStarted == 0 && s_miImageDataRx != null)
                    {
                        s_hExitImageDataRxThread.Set();
                        s_miImageDataRx.EndInvoke(s_resultImageDataRx);
                        s_miImageDataRx = null;
                    }
                }
            }
        }

        /// <summary>
        /// Receives 8192-byte rows on this PC's address. A row goes to the camera whose address
        /// sent it, else to the camera that was last told to transmit.
        /// </summary>
        private static void ImageDataReceiveThread(Tunnel hTunnel)
        {
            const string strServiceThreadName = "AV6010 Install -- Camera Image Data Rx Service Thread";
            UdpClient udpServer = new UdpClient();
            IPEndPoint udpEndPoint = null;
            try
            {
                // Binds this PC's address and the row port; ReuseAddress and non-exclusive use let
                // the bind share the port with other sockets.
                IPEndPoint localdp = new IPEndPoint(IPAddress.Parse(hTunnel.strLocalIPAddress), m_nImageDataPort);
                udpServer.ExclusiveAddressUse = false;
                udpServer.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
                udpServer.Client.Bind(localdp);

                // Polls the exit event for 1 ms between drains; testing Available keeps Receive
                // from blocking, so the loop keeps seeing the exit signal.
                while (s_hExitImageDataRxThread.WaitOne(1, false) == false)
                {
                    while (udpServer.Available > 0)
                    {
                        byte[] arrRow = udpServer.Receive(ref udpEndPoint);
                        // Datagrams of any other length are dropped.
                        if (arrRow.Length != m_nImageRowSizeInBytes)
                        {
                            continue;
                        }
                        // The default owner is the transmitting camera; a camera at the sender's
                        // address takes precedence.
                        Camera hCamera = s_hTransmittingCamera;
                        TunnelDevice hDevice = null;
                        if (hTunnel.GetTunnelDeviceFromIPAddress(udpEndPoint.Address.ToString(), ref hDevice) && (hDevice is Camera))
                        {
                            hCamera = (Camera)hDevice;
                        }
                        if (hCamera != null)
                        {
                            hCamera.ImageDataReceived(arrRow);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // A socket error ends the loop after a message box. The started count is not
                // changed here, so the loop starts again only after every started camera has
                // stopped.
                AV6010Install.AV6010_MessageBox("Caught exception.\r\n" + e.ToString(), strServiceThreadName);
            }
            finally
            {
                // Closed on every exit, so the port is free for the next start.
                udpServer.Close();
            }
        }

        /// <summary>
        /// Runs on the receive loop's thread for the camera that owns the row.
        /// </summary>
        private void ImageDataReceived(byte[] arrRow)
        {
            lock (m_ImageDataLock)
            {
                // The stored copy feeds GetCameraImageData; the event below gets a separate copy,
                // so a handler cannot alter the stored row.
                Array.Copy(arrRow, m_arrImageData, m_nImageRowSizeInBytes);
                m_bImageDataReceived = true;
            }
            // Signalled after the lock is released, so a woken reader finds the row already
            // stored.
            m_hImageDataRxEvent.Set();

            CameraImageDataEventArgs eventarg = new CameraImageDataEventArgs();
            Array.Copy(arrRow, eventarg.m_arrCameraImageData, m_nImageRowSizeInBytes);
            // Raised on the receive loop's thread, not the UI thread.
            OnCameraImageDataReceived(eventarg);
        }

        /// <summary>
        /// Copies the latest row. With bWaitForNext only a row arriving after this call counts;
        /// -1 after 1 s without one, -2 when no row has come at all.
        /// </summary>
        public int GetCameraImageData(CameraImageDataEventArgs imageData, bool bWaitForNext)
        {
            int nRetVal = 0;
            if (bWaitForNext)
            {
                // Reset before waiting, so an older signal cannot satisfy the wait; a row that
                // arrives between the reset and the wait still sets the event.
                m_hImageDataRxEvent.Reset();
                // On timeout the previous row is still copied if one exists, but the result is -1.
                nRetVal = m_hImageDataRxEvent.WaitOne(1000, false) ? 0 : -1;
            }
            lock (m_ImageDataLock)
            {
                if (!m_bImageDataReceived)
                {
                    // -2 takes precedence over -1: when no row has ever arrived, nothing is
                    // copied.
                    return -2;
                }
                Array.Copy(m_arrImageData, imageData.m_arrCameraImageData, m_nImageRowSizeInBytes);
            }
            return nRetVal;
        }

        //*************************************************************************
        // Drawing
        //*************************************************************************
        /// <summary>
        /// Draws the latest row's pixels as a trace, grey level upward.
        /// </summary>
        public void PaintImageDataPicture(PictureBox pictBox, PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            Rectangle rect = pictBox.ClientRectangle;
            g.Clear(Color.Black);

            CameraImageDataEventArgs rowData = new CameraImageDataEventArgs();
            // A client width below 2 gives too few points for DrawLines, so the message is drawn
            // instead.
            if (rect.Width < 2 || GetCameraImageData(rowData, false) != 0)
            {
                g.DrawString("No image data", pictBox.Font, Brushes.White, 4, 4);
                return;
            }
            int nPixels = m_nImageRowSizeInBytes - m_nImageRowHeaderSizeInBytes;
            PointF[] arrPoints = new PointF[rect.Width];
            for (int x = 0; x < rect.Width; x++)
            {
                // Samples the pixels across the width. With 8170 pixels and 400 columns, column
                // 200 reads pixel 4085, at byte 4107; the product is computed in long.
                byte btValue = rowData.m_arrCameraImageData[m_nImageRowHeaderSizeInBytes + (int)((long)x * nPixels / rect.Width)];
                // Grey 255 maps to the top and 0 to the bottom, e.g. height 101 and grey 51 give y
                // = 100 × 0.8 = 80.
                arrPoints[x] = new PointF(x, (rect.Height - 1) * (1.0f - btValue / 255.0f));
            }
            g.DrawLines(Pens.Lime, arrPoints);
        }

        /// <summary>
        /// Side view of the conveyor (travel to the right), the camera, its beam and the box for
        /// the wizard page. A null pose draws this camera's own pose.
        /// </summary>
        public void PaintTopCameraPicture(PictureBox pictBox, PaintEventArgs e, eTopViewPictureType ePictureType, TunnelDevicePose aPose)
        {
            Graphics g = e.Graphics;
            Rectangle rect = pictBox.ClientRectangle;
            Font font = pictBox.Font;
            g.Clear(Color.White);

            TunnelDevicePose pose = new TunnelDevicePose();
            // Drawing works in inches, from the given pose or, when that is null, this camera's
            // stored pose, which is kept in user units.
            TunnelDevice.ConvertDevicePoseFromUserUnitsToInches((aPose != null) ? aPose : m_DevicePose, pose);
            double dPitch = pose.m_dPitch;
            if (ePictureType == eTopViewPictureType.FrontReadCamera)
            {
                // The read pictures draw at least 15°, negative for a front read and positive for
                // a back read, whatever the pose says; e.g. pitch 5 draws as -15 for a front read.
                dPitch = -Math.Max(Math.Abs(dPitch), 15.0);
            }
            else if (ePictureType == eTopViewPictureType.BackReadCamera)
            {
                dPitch = Math.Max(Math.Abs(dPitch), 15.0);
            }
            // A height of 1 inch or less falls back to 72 inches, so the scale stays finite.
            double dHeight = (pose.m_dZ > 1.0) ? pose.m_dZ : 72.0;

            // The camera height spans 70% of the picture above a belt line at 85%; e.g. a 300 px
            // picture and Z 60 inches give 3.5 px per inch.
            float fScale = (float)(rect.Height * 0.7 / dHeight);
            float fBeltY = rect.Height * 0.85f;
            float fScanX = rect.Width * 0.5f;
            // The camera sits Z × tan(pitch) from the scan point, to the left for positive pitch:
            // at 3.5 px per inch, Z 60 and pitch 15° put it about 56 px left.
            float fCameraX = fScanX - (float)(dHeight * Math.Tan(dPitch * Math.PI / 180.0)) * fScale;
            float fCameraY = fBeltY - (float)dHeight * fScale;

            g.DrawLine(Pens.Black, 0, fBeltY, rect.Width, fBeltY);
            g.DrawString("Travel >>", font, Brushes.Black, 4, fBeltY + 4);
            g.FillRectangle(Brushes.DimGray, fCameraX - 8, fCameraY - 8, 16, 16);
            g.DrawLine(Pens.Red, fCameraX, fCameraY, fScanX, fBeltY);

            // Box heights are in inches: 16 for box #2, 8 otherwise. The box runs from two heights
            // upstream of the scan line to one height past it.
            double dBoxHeight = (ePictureType == eTopViewPictureType.BoxNbr2AtCamera) ? 16.0 : 8.0;
            if (ePictureType != eTopViewPictureType.MeasureReadAngle && ePictureType != eTopViewPictureType.PoseSummary)
            {
                float fBoxHeight = (float)dBoxHeight * fScale;
                g.DrawRectangle(Pens.SaddleBrown, fScanX - 2 * fBoxHeight, fBeltY - fBoxHeight, 3 * fBoxHeight, fBoxHeight);
            }

            string strText = string.Empty;
            switch (ePictureType)
            {
                case eTopViewPictureType.FrontReadCamera:
                    strText = "Camera reads the package's front side";
                    break;
                case eTopViewPictureType.BackReadCamera:
                    strText = "Camera reads the package's back side";
                    break;
                case eTopViewPictureType.BoxNbr1AtCamera:
                case eTopViewPictureType.BoxNbr2AtCamera:
                    strText = ((ePictureType == eTopViewPictureType.BoxNbr1AtCamera) ? "Box #1" : "Box #2") + " in the camera's scan line";
                    break;
                case eTopViewPictureType.MeasureReadAngle:
                    g.DrawLine(Pens.Blue, fCameraX, fCameraY, fCameraX, fBeltY);
                    // The label sits left of the vertical for negative pitch and right of it for
                    // positive pitch.
                    g.DrawString("T", font, Brushes.Blue, fCameraX + ((dPitch < 0) ? -16 : 6), fCameraY + 24);
                    strText = "Read angle T from vertical";
                    break;
                case eTopViewPictureType.MeasureXScanOffset:
                    // The RangeFinder line is drawn X inches upstream of the scan line, but never
                    // closer than 4 px to the left edge.
                    float fRangerX = Math.Max(4.0f, fScanX - (float)pose.m_dX * fScale);
                    g.DrawLine(Pens.Green, fRangerX, 0, fRangerX, fBeltY);
                    g.DrawLine(Pens.Blue, fRangerX, fBeltY - 12, fScanX, fBeltY - 12);
                    g.DrawString("X", font, Brushes.Blue, (fRangerX + fScanX) / 2, fBeltY - 28);
                    strText = "X: RangeFinder scan line to camera scan line";
                    break;
                case eTopViewPictureType.PoseSummary:
                    // Converts back to user units for display; T is the drawn pitch, which for
                    // this picture is the pose's own pitch.
                    strText = String.Format("X = {0:0.00} {3}, Z = {1:0.00} {3}, T = {2:0.00} degrees",
                        Tunnel.ConvertInchToUserUnits(pose.m_dX), Tunnel.ConvertInchToUserUnits(pose.m_dZ), dPitch, Tunnel.GetUserUnitsString());
                    break;
            }
            g.DrawString(strText, font, Brushes.Black, 4, 4);
        }
    }
}
