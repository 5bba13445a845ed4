/*
 * Connects the tunnel's range-finding sensor to the installer. It loads its mounting pose and
 * operating range from the tunnel XML parameters and writes them back, checks its pose, matches
 * the device to a discovered MAC and IP, and opens its calibration wizard. After initialize runs,
 * two pool threads listen on UDP multicast, one for focus packets and one for code-word packets.
 * Each thread decodes big-endian fields, stores the newest values under its own lock, sets a wait
 * handle and raises an event on that listener thread. Callers either subscribe to those events or
 * poll GetRangerFocusData and GetRangerCodeWordData, which can wait for the next packet. Shutdown
 * or Dispose signals both threads to leave and blocks until they return.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using ZALDETIA.AIN.Ralsavio;
using ZALDETIA.AV6010.RangerInstallWizard;

namespace ZALDETIA.AV6010.InstallApp
{
    public class Ranger : TunnelDevice
    {
        /// <summary>
        /// Capacity of every code-word array in this class and its event args; a packet announcing
        /// more code words is parsed only up to this many.
        /// </summary>
        public static readonly ushort maxCodeWordIndex = 200;
        public delegate void CodeWordDataRcvdEventHandler(object sender, CodeWordDataEventArgs arg);
        /// <summary>
        /// Snapshot of one decoded code-word packet, handed to subscribers and also filled in by
        /// GetRangerCodeWordData for pollers.
        /// </summary>
        public class CodeWordDataEventArgs : EventArgs
        {
			public uint   m_uTachometerCount;
            public ushort m_uDOESource;
            public ushort m_uNbrOfCodeWordsFound;
            /// <summary>
            /// Each array always has maxCodeWordIndex slots. Only the leading entries up to the
            /// reported count (capped at maxCodeWordIndex) come from the current packet, and later
            /// slots can hold values from older packets.
            /// </summary>
            public ushort[] m_arrCodeWordIndex    = new ushort[maxCodeWordIndex];
            public uint[]  m_arrCodeWordLocation  = new uint[maxCodeWordIndex];
            public uint[]  m_arrCodeWordHeight    = new uint[maxCodeWordIndex];
            public int[]   m_arrCodeWordYOffset   = new int[maxCodeWordIndex];
            
            public CodeWordDataEventArgs()
            {
				m_uTachometerCount = 0;
				m_uNbrOfCodeWordsFound = m_uDOESource = 0;
            }

            /// <summary>
            /// The three source arrays are copied, not referenced, so the receive thread can reuse
            /// its scratch arrays for the next packet without changing what a handler holds. Each
            /// source needs at least maxCodeWordIndex elements or Array.Copy throws.
            /// </summary>
            public CodeWordDataEventArgs(
                ushort NbrOfCodeWordsFound, 
                ushort DOESource,
				uint TachCount,
                ushort[] arrCodeWordIndex,
                uint[]  arrCodeWordHt,
                int[]   arrCodeWordYOff)
            {
                m_uNbrOfCodeWordsFound = NbrOfCodeWordsFound;
                m_uDOESource = DOESource;
				m_uTachometerCount = TachCount;
                Array.Copy(arrCodeWordIndex, m_arrCodeWordIndex, maxCodeWordIndex);
                Array.Copy(arrCodeWordHt, m_arrCodeWordHeight, maxCodeWordIndex);
                Array.Copy(arrCodeWordYOff, m_arrCodeWordYOffset, maxCodeWordIndex);
             }
        }
        /// <summary>
        /// Serializes subscribe and unsubscribe on the code-word event through the explicit add and
        /// remove accessors below.
        /// </summary>
        private readonly object m_CodeWordDataRxEventLock = new object();

        private event CodeWordDataRcvdEventHandler m_CodeWordDataRcvdEvent;

        public event CodeWordDataRcvdEventHandler CodeWordDataRcvdEvent
        {
            add 
            {
                lock(m_CodeWordDataRxEventLock) { m_CodeWordDataRcvdEvent += value; }
            }
            remove
            {
                lock(m_CodeWordDataRxEventLock) { m_CodeWordDataRcvdEvent -= value; }
            }
        }

        /// <summary>
        /// Called on the code-word receive thread, so subscribers run there, and any handler that
        /// touches Windows Forms controls must marshal to the UI thread itself. An exception from a
        /// handler lands in the listener's generic catch, which shows a message and ends that
        /// listener.
        /// </summary>
        protected virtual void OnCodeWordDataReceivedFromTunnel(CodeWordDataEventArgs arg)
        {
            if (m_CodeWordDataRcvdEvent != null)
            {
                m_CodeWordDataRcvdEvent(this, arg);
            }
        }

        /// <summary>
        /// Set by StopCodeWordDataRxThread and polled as the receive loop's exit condition; being
        /// auto-reset, the wait that observes it also clears it.
        /// </summary>
        AutoResetEvent m_hExitGetCodeWordDataThread = new AutoResetEvent(false);
        /// <summary>
        /// Set once per published code-word packet; GetRangerCodeWordData resets it and then waits
        /// on it when the caller asks for the next packet.
        /// </summary>
        AutoResetEvent m_hCodeWordDataRxEvent = new AutoResetEvent(false);

        /// <summary>
        /// Local UDP port that the code-word listener binds and uses in its multicast endpoint; the
        /// focus listener uses the tunnel's configured port instead.
        /// </summary>
        private int m_nCodeWordServerPort = 10008;

        /// <summary>
        /// Runs CodeWordDataReceiveThread through BeginInvoke; non-null means a listener was
        /// started and StopCodeWordDataRxThread has not yet joined it.
        /// </summary>
        private MethodInvoker miCodeWordDataRx = null;
        private IAsyncResult resultCodeWordRx;

        /// <summary>
        /// Guards the code-word fields below as a unit, so a reader never pairs the count from one
        /// packet with arrays from another.
        /// </summary>
        private readonly object m_CodeWordDataLock = new object();

        /// <summary>
        /// Latest published code-word packet, written only by the receive thread and read only by
        /// GetRangerCodeWordData, both under m_CodeWordDataLock.
        /// </summary>
        private uint m_uCodeWordTachometerCount;
        private ushort m_uDOESource;
        private ushort m_uNbrOfCodeWordsFound;
        private ushort[] m_arrCodeWordIndex    = new ushort[maxCodeWordIndex];
        private uint[]  m_arrCodeWordLocation  = new uint[maxCodeWordIndex];
        private uint[]  m_arrCodeWordHeight    = new uint[maxCodeWordIndex];
        private int[]   m_arrCodeWordYOffset   = new int[maxCodeWordIndex];

		private string m_strMountingPosition;

        /// <summary>
        /// Caller-supplied buffer that GetRangerFocusData fills with the latest focus values.
        /// </summary>
        public class PELRALIORangerFocusData 
        {
            public uint m_uZHeightInMilliInches;
            public int m_nLeftEdgeInMilliInches;
            public int m_nRightEdgeInMilliInches;
            public uint m_uTachometerCount;
        }

        /// <summary>
        /// Per-packet focus data for FocusDataRcvdEvent subscribers; unlike the polled copy it also
        /// carries the box number and the condition word.
        /// </summary>
        public class FocusDataEventArgs : EventArgs
        {
            public uint uZHeightInMilliInches;
            public int nLeftEdgeInMilliInches;
            public int nRightEdgeInMilliInches;
			public uint uTachometerCount;
            public uint uBoxNumber;
            public uint uCondition;

            public FocusDataEventArgs() 
            { 
                uZHeightInMilliInches = uTachometerCount = uBoxNumber = uCondition = 0;
                nLeftEdgeInMilliInches = nRightEdgeInMilliInches = 0; 
            }
			public FocusDataEventArgs(
                uint ZHt_MilliInch, 
                int LE_MilliInch, 
                int RE_MilliInch,
				uint TachCount, 
                uint BoxNbr, 
                uint Condition)
            {
                uZHeightInMilliInches = ZHt_MilliInch;
                nLeftEdgeInMilliInches = LE_MilliInch;
                nRightEdgeInMilliInches = RE_MilliInch;
                uTachometerCount = TachCount;
				uBoxNumber = BoxNbr;
				uCondition = Condition;
            }
        }

        /// <summary>
        /// Bit flags for FocusDataEventArgs.uCondition; only the lowest bit has a name here.
        /// </summary>
        [Flags]
        public enum eFocusDataCondition : uint { kFocusDataConditionEncoderTrigger = 0x1 }


        /// <summary>
        /// Set by StopFocusDataRxThread and polled every millisecond by the focus loop as its exit
        /// condition.
        /// </summary>
        AutoResetEvent m_hExitFocusDataRxThread = new AutoResetEvent(false);
        /// <summary>
        /// Set after each decoded focus packet is stored; GetRangerFocusData resets it and waits on
        /// it when the caller asks for the next packet.
        /// </summary>
        AutoResetEvent m_hFocusDataRxEvent = new AutoResetEvent(false);

        public delegate void FocusDataRcvdEventHandler(object sender, FocusDataEventArgs arg);

        private readonly object m_FocusDataRxEventLock = new object();

        private event FocusDataRcvdEventHandler m_FocusDataRcvdEvent;

        public event FocusDataRcvdEventHandler FocusDataRcvdEvent
        {
            add 
            {
                lock(m_FocusDataRxEventLock) { m_FocusDataRcvdEvent += value; }
            }
            remove
            {
                lock(m_FocusDataRxEventLock) { m_FocusDataRcvdEvent -= value; }
            }
        }

        /// <summary>
        /// Runs on the focus receive thread with the same threading rules as the code-word event:
        /// handlers execute off the UI thread, and an exception ends the listener.
        /// </summary>
        protected virtual void OnFocusDataReceivedFromTunnel(FocusDataEventArgs arg)
        {
            if (m_FocusDataRcvdEvent != null)
            {
                m_FocusDataRcvdEvent(this, arg);
            }
        }


        /// <summary>
        /// Runs FocusDataReceiveThread through BeginInvoke; the async result is kept so the stop
        /// method can join the thread.
        /// </summary>
        MethodInvoker miRangerFocusDataRx = null;
        private IAsyncResult resultRangerFocusDataRx;
        private readonly object m_FocusDataLock = new object();

        /// <summary>
        /// Latest focus values, written by the receive thread under m_FocusDataLock. Box number and
        /// condition are not kept here and reach only event subscribers.
        /// </summary>
        private uint m_uZHeightInMilliInches;
        private int m_nLeftEdgeInMilliInches;
        private int m_nRightEdgeInMilliInches;
        private uint m_uTachometerCount;

        private double m_dOperatingRangeLeftInInches;
        private double m_dOperatingRangeRightInInches;

        //*************************************************************************
        // Public Properties
        //*************************************************************************
        public double OperatingRangeLeftInInches
        {
            get { return m_dOperatingRangeLeftInInches; }
            set 
            {
                // The sign is dropped and the value is capped at the limit. For example, -25.0
                // becomes 25.0 and then 20.5, while 12.0 stays 12.0. SaveRequired then flags the
                // change for a later write back to the XML.
                m_dOperatingRangeLeftInInches = Math.Abs(value);
                m_dOperatingRangeLeftInInches = (m_dOperatingRangeLeftInInches < OperatingRangeLimitInInches) ?
                    m_dOperatingRangeLeftInInches : OperatingRangeLimitInInches;
                SaveRequired = true;
            }
        }

        public double OperatingRangeRightInInches
        {
            get { return m_dOperatingRangeRightInInches; }
            set 
            {
                // Same rule as the left side: absolute value capped at
                // OperatingRangeLimitInInches, then flagged for saving.
                m_dOperatingRangeRightInInches = Math.Abs(value);
                m_dOperatingRangeRightInInches = (m_dOperatingRangeRightInInches < OperatingRangeLimitInInches) ?
                    m_dOperatingRangeRightInInches : OperatingRangeLimitInInches;
                SaveRequired = true;
            }
        }
        public double OperatingRangeLimitInInches {get {return 20.5;}}
        public double MaximumHeightAboveConveyorSurfaceInInches {get {return 76.5;}}
        /// <summary>
        /// Worked values: at a range of 75.291 the second term vanishes, giving 14.56. At 40.0, 2 ×
        /// 35.291 × tan(5.8°) ≈ 70.582 × 0.10158 ≈ 7.17, giving about 21.73. Closer targets
        /// therefore give larger separations.
        /// </summary>
        public double FirstOrderDotSeparationAtFarDistanceInInches(double RangeToTargetInInches) 
            {return 14.56 + 2.0*(75.291-RangeToTargetInInches)*Math.Tan(Math.PI*5.8/180.0);}
        public double MinimumHeightAboveConveyorSurfaceInInches {get {return 40.0;}}

        //*************************************************************************
        // parameters
        //*************************************************************************
		private string m_strRangerType = String.Empty;
        /// <summary>
        /// Six slots, all starting as empty strings.
        /// </summary>
        public string[] m_arrAutoCalibrationDataFilenames = new string[6] {"", "", "", "", "", ""};

        //*************************************************************************
        // Constructor / Destructor
        //*************************************************************************
        public Ranger(Tunnel hTunnel) :
            base(hTunnel, "Ranger", TunnelComponentType.Ranger)
        {
            // Sets the device's Telnet login and a default IP address; TryAssignIPAddressToDevice
            // replaces the IP when discovery finds a matching device.
            m_strTelnetUserName = "root";
            m_strTelnetPassword = "root";

            this.SetDeviceIPAddress("192.168.0.40");
        }

        private bool m_bDisposed = false;
        /// <summary>
        /// Standard dispose pattern. The flag makes repeated calls do nothing, and base.Dispose
        /// sits in finally so base cleanup runs even if stopping a listener throws. Listeners are
        /// joined only on the disposing path, not from a finalizer.
        /// </summary>
        protected override void Dispose(bool disposing) 
        {
            if (!m_bDisposed) 
            {
                try 
                {
                    if (disposing)
                    {
                        StopCodeWordDataRxThread();
                        StopFocusDataRxThread();
                    }
                    m_bDisposed = true;
                } 
                finally 
                {
                    base.Dispose(disposing);
                }
            }
        }

        /// <summary>
        /// Joins both listeners before base shutdown, so no thread is still receiving or raising
        /// events during base teardown; the result is always 0.
        /// </summary>
        public override int Shutdown()
        {
            int ret = 0;

            StopCodeWordDataRxThread();
            StopFocusDataRxThread();

            base.Shutdown();

            return ret;
        }


		// Class Functions
		public override int initialize()
		{
			// Order matters: base setup, then parameters are read from XML, and only after that is
			// the pose checked against the yaw that was loaded.
			base.initialize();
            UpdateTunnelParameters(true);

            // Check Yaw of the Ranger sensor
            if (Math.Abs(this.DevicePose.m_dYaw) > 0.001 && Math.Abs(this.DevicePose.m_dYaw-180.0) > 0.001)
            {
                // Reached when yaw is more than 0.001 from both 0 and 180. For example, 90 or
                // 179.99 fails, while 179.9995 passes. A warning is logged and yaw is forced to 0,
                // and initialization continues.
                Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid yaw angle of: " + DevicePose.m_dYaw.ToString("0.00") + ". It must be 0 or 180 degrees.");
                DevicePose.m_dYaw = 0;
            }

            // Only the first three bytes of this MAC matter for matching in
            // TryAssignIPAddressToDevice. When conversion succeeds, the round trip through the
            // byte array rewrites the string in the converter's own format.
            m_strDeviceMACID = "00-0E-13-00-00-00";
            if (TunnelDevice.ConvertMACIDStringToByteArray(m_strDeviceMACID, ref m_arrDeviceMACID) == (int)ZALDETIA.AIN.Ralsavio.ZALDETIA_ERR_CODES.ERR_SUCCESS)
            {
                TunnelDevice.ConvertMACIDByteArrayToString(m_arrDeviceMACID, ref m_strDeviceMACID);
            }

			// Each listener binds its socket on its own pool thread, so a bind failure appears
			// later as a message box from that thread; it is never returned here.
			StartFocusDataRxThread();
			StartCodeWordDataRxThread();
			return 0;
		}

        /// <summary>
        /// Works in both directions on the same XML section: with bReadParam true it loads fields
        /// from the document, and with false it writes the fields back into it. It returns 0 or -1
        /// and records the result in XMLParameterDataValid.
        /// </summary>
        public override int UpdateTunnelParameters(bool bReadParam)
        {
            int status = 0;
            string textNodeName = "Ranger_Configuration";
            try
            {
                // A missing section, element or Name attribute raises an exception here or before
                // the inner try blocks. The outer catch handles it, returns -1 and marks the XML
                // data invalid.
                XmlNode xmlNode = Tunnel.TunnelParameterXMLDoc.DocumentElement[textNodeName];
                XmlAttribute xmlAttrib = xmlNode.Attributes["Name"];
                ComponentName = xmlAttrib.Value;

                if (xmlNode.HasChildNodes)
                {

                    XmlNode xnMountingPosition = xmlNode["Mounting_Position"];
                    XmlAttribute xmlMountingPositionAttrib = xnMountingPosition.Attributes["Value"];
                    m_strMountingPosition = xmlMountingPositionAttrib.Value;
                    // The mounting-position node goes to UpdateTunnelDeviceParameters in the same
                    // read or write direction as this call.
                    UpdateTunnelDeviceParameters(bReadParam, xnMountingPosition);

                    XmlNode xnRangerOperatingRange = xmlNode["Ranger_Operating_Range"];

                    XmlAttribute xmlPoseAttribute = xnRangerOperatingRange.Attributes["Left"];
                    try
                    {
                        if (bReadParam)
                        {
                            // Reading converts user units to inches and drops the sign; writing
                            // converts the stored magnitude back to user units with three
                            // decimals.
                            m_dOperatingRangeLeftInInches = Math.Abs(Tunnel.ConvertUserUnitsToInches(System.Convert.ToDouble(xmlPoseAttribute.Value)));
                        }
                        else 
                        {
                            xmlPoseAttribute.Value = Tunnel.ConvertInchToUserUnits(Math.Abs(m_dOperatingRangeLeftInInches)).ToString("0.000");
                        }
                    }
                    catch
                    {
                        // Each side has its own try, so a missing or unparsable Left attribute
                        // gets a fallback value and a warning, and processing still continues with
                        // Right.
                        m_dOperatingRangeLeftInInches = -20.0;
                        Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "Left");
                    }


                    xmlPoseAttribute = xnRangerOperatingRange.Attributes["Right"];
                    try
                    {
                        if (bReadParam)
                        {
                            m_dOperatingRangeRightInInches = Math.Abs(Tunnel.ConvertUserUnitsToInches(System.Convert.ToDouble(xmlPoseAttribute.Value)));
                        }
                        else
                        {
                            xmlPoseAttribute.Value = Tunnel.ConvertInchToUserUnits(Math.Abs(m_dOperatingRangeRightInInches)).ToString("0.000");
                        }
                    }
                    catch
                    {
                        // Fallback for a missing or unparsable Right attribute, with its own
                        // warning.
                        m_dOperatingRangeRightInInches = 20.0;
                        Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "Right");
                    }

                }
                else
                {
                    // Only a message is shown in this case; status stays 0, so the data is still
                    // marked valid.
                    AV6010Install.AV6010_MessageBox("Error: No child nodes in <" + textNodeName + "> section of XML tunnel parameters file.");
                }

            }
            catch (Exception ex)
            {
                status = -1;
                if (bReadParam)
                {
                    AV6010Install.AV6010_MessageBox("Error: Could not read <" + textNodeName + "> section of XML tunnel parameters file.\r\nMessage: " + ex.Message);
                }
                else
                {
                    AV6010Install.AV6010_MessageBox("Error: Could not write <" + textNodeName + "> section of XML tunnel parameters file.\r\nMessage: " + ex.Message);
                }
            }
            finally
            {
                // Runs after success and failure alike, so the save flag is cleared even when
                // reading or writing failed.
                SaveRequired = false;
            }
            XMLParameterDataValid = (status == 0);
            return status;
        }

        /// <summary>
        /// Reset comes before the wait, so only a packet arriving after the call satisfies it. If
        /// none arrives within 250 ms the result is -1, but the buffer is still filled with the
        /// most recent values, which are zero before any packet.
        /// </summary>
        public int GetRangerFocusData(PELRALIORangerFocusData focusData, bool bWaitForNext)
		{
			int nRetVal = 0;
            if (bWaitForNext)
            {
                m_hFocusDataRxEvent.Reset();
                nRetVal = (m_hFocusDataRxEvent.WaitOne(250, false)) ? 0 : -1;
            }

			lock(m_FocusDataLock) 
			{
                focusData.m_uZHeightInMilliInches = m_uZHeightInMilliInches;
                focusData.m_nLeftEdgeInMilliInches = m_nLeftEdgeInMilliInches;
                focusData.m_nRightEdgeInMilliInches = m_nRightEdgeInMilliInches;
				focusData.m_uTachometerCount = m_uTachometerCount;
			}
			return nRetVal;
		}

        /// <summary>
        /// Same pattern as GetRangerFocusData with a 300 ms wait. On timeout it returns -1 and
        /// still copies the last published count, source and arrays. The copied count may exceed
        /// maxCodeWordIndex, so readers must cap it before indexing.
        /// </summary>
        public int GetRangerCodeWordData(CodeWordDataEventArgs codeWordData, bool bWaitForNext)
        {
            int nRetVal = 0;
            if (bWaitForNext)
            {
                m_hCodeWordDataRxEvent.Reset();
                nRetVal = (m_hCodeWordDataRxEvent.WaitOne(300, false)) ? 0 : -1;
            }

            lock(m_CodeWordDataLock)
            {
				codeWordData.m_uTachometerCount = m_uCodeWordTachometerCount;
                codeWordData.m_uNbrOfCodeWordsFound = m_uNbrOfCodeWordsFound;
                codeWordData.m_uDOESource = m_uDOESource;
                Array.Copy(m_arrCodeWordIndex, codeWordData.m_arrCodeWordIndex, maxCodeWordIndex);
                Array.Copy(m_arrCodeWordHeight, codeWordData.m_arrCodeWordHeight, maxCodeWordIndex);
                Array.Copy(m_arrCodeWordYOffset, codeWordData.m_arrCodeWordYOffset, maxCodeWordIndex);
            }
            return nRetVal;
        }

        /// <summary>
        /// Opens the calibration wizard without blocking. Main-form controls stay disabled until
        /// the WizardClosed handler re-enables them, which happens whether or not the wizard
        /// finished.
        /// </summary>
        public override void FormClickHandler(object sender, EventArgs e) 
        {
            startWizardButton = (Button) sender;

            Tunnel.MainForm.EnableUIControls(false);
            ZALDETIA.AV6010.RangerInstallWizard.RangerWizardForm frmRangerWizard = new ZALDETIA.AV6010.RangerInstallWizard.RangerWizardForm(Tunnel.MainForm, this);
            frmRangerWizard.WizardClosed += new RangerWizardForm.WizardClosedEventHandler(frmRangerWizard_WizardClosed);
            frmRangerWizard.Show();
            frmRangerWizard.Activate();

        }

        Button startWizardButton;

        /// <summary>
        /// Logs success or failure from the wizard's finished flag, then always re-enables the main
        /// form.
        /// </summary>
        private void frmRangerWizard_WizardClosed(object sender, WizardFormClosedEventArgs args)
        {
            if (args.m_bWizardFinished)
            {
                Tunnel.MainForm.addInfoMessage("Successful RangeFinder Calibration.");
            }
            else
            {
                Tunnel.MainForm.addErrorMessage("Failed RangeFinder Calibration.");
            }

            Tunnel.MainForm.EnableUIControls(true);
        }

        /// <summary>
        /// Compares only the first three MAC bytes against m_arrDeviceMACID. If they match and
        /// DoesIPAddressMatch accepts the IP, the full MAC and the IP are adopted. The return value
        /// reflects only the prefix match, so true can come back with nothing assigned.
        /// </summary>
        public override bool TryAssignIPAddressToDevice(string strMACID, string strIPAddr)
        {
            byte[] byteMACID = new byte[m_nMACIDSizeInBytes];
            ConvertMACIDStringToByteArray(strMACID, ref byteMACID);

            bool bRetVal = true;

            // Compare first three bytes
            for (int i=0; i<3; ++i)
            {
                if (byteMACID[i] != m_arrDeviceMACID[i])
                {
                    bRetVal = false;
                }
            }

            if (bRetVal == true && DoesIPAddressMatch(strIPAddr)) 
            {
                ConvertMACIDStringToByteArray(strMACID, ref m_arrDeviceMACID);
                ConvertMACIDByteArrayToString(m_arrDeviceMACID, ref m_strDeviceMACID);
                Tunnel.MainForm.addInfoMessage(ComponentName + " has ip address: " + strIPAddr);

                this.SetDeviceIPAddress(strIPAddr);
                m_bDeviceIPAddressAssigned = true;
            }



            return bRetVal;
        }

  
        /// <summary>
        /// Copies the device pose into sensorPose, then always zeroes roll and pitch. X is also
        /// zeroed when the tunnel has no photoeye.
        /// </summary>
        public void ConvertDevicePoseToSensorPose(TunnelDevicePose devicePose, TunnelDevicePose sensorPose)
        {
            devicePose.getPose(sensorPose);
            if (!Tunnel.IsPhotoeyePresentInTunnel())
                sensorPose.m_dX = 0;
            sensorPose.m_dRoll = sensorPose.m_dPitch = 0;
        }

        /// <summary>
        /// Produces two CRLF-terminated lines: the component name, then the sensor pose in inches
        /// as six two-decimal numbers, for example "12.00, 0.00, 60.00, 0.00, 0.00, 180.00".
        /// </summary>
        public override string WriteAutoCalSetupParameters()
        {
            string dataStr = string.Empty;

            dataStr += ComponentName + "\r\n";

            // Works on a copy, so converting to sensor pose and to inches in place leaves
            // m_DevicePose unchanged.
            TunnelDevicePose devicePose = new TunnelDevicePose(m_DevicePose);
            ConvertDevicePoseToSensorPose(m_DevicePose, devicePose);

            TunnelDevice.ConvertDevicePoseFromUserUnitsToInches(devicePose, devicePose);
            dataStr += String.Format(
                "{0:F2}, {1:F2}, {2:F2}, {3:F2}, {4:F2}, {5:F2}", 
                devicePose.m_dX, devicePose.m_dY, devicePose.m_dZ,
                devicePose.m_dRoll, devicePose.m_dPitch, devicePose.m_dYaw);
            dataStr +=  "\r\n";

            return dataStr;
        }       

		private int StartCodeWordDataRxThread()
		{
			miCodeWordDataRx = new MethodInvoker(CodeWordDataReceiveThread);
			// Delegate BeginInvoke runs the loop on a thread-pool thread; the result is kept so
			// the stop method can pass it to EndInvoke.
			resultCodeWordRx = miCodeWordDataRx.BeginInvoke(null, null);
			return 0;
		}

		private int StopCodeWordDataRxThread()
        {
			// Signals the exit before joining. EndInvoke blocks until the loop next checks the
			// event, within 40 ms or after the current packet, and returns. Clearing the delegate
			// makes a second call only set the event.
			m_hExitGetCodeWordDataThread.Set();
			if (miCodeWordDataRx != null)
			{
				miCodeWordDataRx.EndInvoke(resultCodeWordRx);
				miCodeWordDataRx = null;
			}
			return 0;
		}
		/// <summary>
		/// Listens for code-word packets until the exit event is set or an exception occurs.
		/// Scratch arrays are reused across packets, so slots beyond the current count keep values
		/// from earlier packets.
		/// </summary>
		private void CodeWordDataReceiveThread()
		{
            bool BJoin = true;

            const string strServiceThreadName = "AV6010 Install -- Ranger CodeWord Data Rx Service Thread";
            UdpClient udpServer = null;
            IPEndPoint udpEndPoint = null;

            ushort[] arrTmp_CodeWordIndex  = new UInt16[maxCodeWordIndex];
            uint[]  arrTmp_CodeWordLocation  = new uint[maxCodeWordIndex];
            uint[]  arrTmp_CodeWordHeight    = new uint[maxCodeWordIndex];
            int[]   arrTmp_CodeWordYOffset   = new int[maxCodeWordIndex];

            try
            {
                IPAddress localAddr = IPAddress.Parse( Tunnel.strLocalIPAddress );
                IPEndPoint localdp = new IPEndPoint( localAddr, m_nCodeWordServerPort );
                udpServer = new UdpClient();
                // Address sharing must be set before Bind to take effect; it lets other sockets on
                // this host bind the same port.
                udpServer.ExclusiveAddressUse = false;
                udpServer.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
                udpServer.Client.Bind(localdp);

                IPAddress remoteAddr = IPAddress.Parse(Tunnel.strUDPMultiCastServerIPAddr);
                if (BJoin)
                    udpServer.JoinMulticastGroup( remoteAddr, localAddr );

                udpEndPoint = new IPEndPoint(remoteAddr, m_nCodeWordServerPort);

                // The 40 ms wait both paces the loop and checks for exit. Each pass reads at most
                // one datagram, so bursts queue in the socket buffer.
                while (m_hExitGetCodeWordDataThread.WaitOne(40, false) == false)
                {
                    // Receive is called only when data is already waiting, so it returns promptly
                    // and the loop keeps checking the exit event.
                    if (udpServer.Available > 0)
                    {
                        //Blocks date until data received (receives all data in transmission)
                        byte[] arrPacket = udpServer.Receive(ref udpEndPoint);  

                        ushort nbrOfCodeWordsFound = 0;

                        // Datagrams of 10 bytes or fewer are ignored. Longer ones carry a
                        // big-endian header: tachometer count in bytes 0–3, source in 4–5, an ID
                        // in 6–7 and the code-word count in 8–9.
                        if (arrPacket.Length > 10)
                        {
                            uint uTachCount = 0;
							int i;

							// Big-endian accumulation: bytes 00 01 02 03 give 0x00010203, which is
							// 66051.
							for (i=0; i<4; ++i)
							{
								uTachCount <<= 8;
								uTachCount += arrPacket[i]; 
							}

                            ushort uDOESource = arrPacket[4];
                            uDOESource <<= 8;
                            uDOESource += arrPacket[5];

                            ushort uCodeWordID = arrPacket[6];
                            uCodeWordID <<= 8;
                            uCodeWordID += arrPacket[7];

                            nbrOfCodeWordsFound = arrPacket[8];
                            nbrOfCodeWordsFound <<= 8;
                            nbrOfCodeWordsFound += arrPacket[9];

                            // A packet reporting zero code words publishes nothing: stored values,
                            // the wait handle and the event stay untouched.
                            if (nbrOfCodeWordsFound > 0)
                            {
                                ushort nbrOfCodeWordsToParse = nbrOfCodeWordsFound;

                                // Only up to maxCodeWordIndex records are parsed, but the
                                // published count keeps the packet's original value.
                                if (nbrOfCodeWordsToParse > maxCodeWordIndex)
                                    nbrOfCodeWordsToParse = maxCodeWordIndex;

                                ushort codeWordByteSize = 16;
                                
                                // Records start at byte 12 and are 16 bytes each, so three code
                                // words need 12 + 48 = 60 bytes. Bytes 10–11 are not read.
                                int byteIndex = 12;

                                if (arrPacket.Length >= (byteIndex + (codeWordByteSize * nbrOfCodeWordsToParse))) 
                                {
                                    for (int ii=0; ii<nbrOfCodeWordsToParse; ++ii)
                                    {
                                        // Record layout: index in bytes 0–1, location in 4–7,
                                        // height in 8–11, Y offset in 12–15, all big-endian. Bytes
                                        // 2–3 are skipped.
                                        arrTmp_CodeWordIndex[ii] = (ushort) (arrPacket[byteIndex + 0] << 8);
                                        arrTmp_CodeWordIndex[ii] += arrPacket[byteIndex + 1];

                                        arrTmp_CodeWordLocation[ii] = 0;
                                        for (i=byteIndex+4; i<byteIndex+8; ++i)
                                        {
                                            arrTmp_CodeWordLocation[ii] <<= 8;
                                            arrTmp_CodeWordLocation[ii] += arrPacket[i]; 
                                        }
                                        arrTmp_CodeWordHeight[ii] = 0;
                                        for (i=byteIndex+8; i<byteIndex+12; ++i)
                                        {
                                            arrTmp_CodeWordHeight[ii] <<= 8;
                                            arrTmp_CodeWordHeight[ii] += arrPacket[i]; 
                                        }
                                        arrTmp_CodeWordYOffset[ii] = 0;
                                        for (i=byteIndex+12; i<byteIndex+16; ++i)
                                        {
                                            arrTmp_CodeWordYOffset[ii] <<= 8;
                                            // In the default unchecked arithmetic, the top byte
                                            // ends up in the sign bit, so FF FF FF F6 yields -10.
                                            arrTmp_CodeWordYOffset[ii] += arrPacket[i]; 
                                        }
                                        byteIndex += codeWordByteSize;
                                    }
                                }
                                else
                                {
                                    // A packet too short for its records parses nothing. It is
                                    // still published with a count of 0, the handle is set and the
                                    // event is raised.
                                    nbrOfCodeWordsFound = 0;
                                }

                                // Header and arrays are replaced together under the lock so
                                // pollers see one consistent packet.
                                lock (m_CodeWordDataLock)
                                {
									m_uCodeWordTachometerCount = uTachCount;
                                    m_uNbrOfCodeWordsFound = nbrOfCodeWordsFound;
                                    m_uDOESource = uDOESource;
                                    Array.Copy(arrTmp_CodeWordIndex, m_arrCodeWordIndex, maxCodeWordIndex);
                                    Array.Copy(arrTmp_CodeWordHeight, m_arrCodeWordHeight, maxCodeWordIndex);
                                    Array.Copy(arrTmp_CodeWordYOffset, m_arrCodeWordYOffset, maxCodeWordIndex);
                                }
                                // Set after the lock is released, so a woken GetRangerCodeWordData
                                // immediately reads the new values.
                                m_hCodeWordDataRxEvent.Set();

                                // Trigger the event for this server app to receive some UDP multicast-received data...
                                CodeWordDataEventArgs eventarg 
                                    = new CodeWordDataEventArgs(nbrOfCodeWordsFound, uDOESource, 
                                                    uTachCount, arrTmp_CodeWordIndex, arrTmp_CodeWordHeight, arrTmp_CodeWordYOffset);
                                OnCodeWordDataReceivedFromTunnel(eventarg);
                            }
                        }
                    }
                }
            }
            catch (SocketException se)
            {
                // Winsock error 10004 (interrupted call) ends the thread silently. Error 10048
                // (address already in use) gets a port-conflict message, and other socket errors
                // get a generic one.
                if (se.ErrorCode != 10004)
                {
                    if (se.ErrorCode == 10048)
                    {
                        AV6010Install.AV6010_MessageBox("Caught Socket exception #" + se.ErrorCode.ToString() + "\r\nConflict with LinearSensorSim app for use of port #5000.\r\n" + se.ToString(), strServiceThreadName);
                    }
                    else
                    {
                        AV6010Install.AV6010_MessageBox("Caught Socket exception #" + se.ErrorCode.ToString() + "\r\n" + se.ToString(), strServiceThreadName);
                    }
                }
            }
            catch (Exception e)
            {
                AV6010Install.AV6010_MessageBox("Caught Generic exception.\r\n" + e.ToString(), strServiceThreadName);
            }
			finally
			{
                // Closes the socket on every exit path. After an exception the listener is not
                // restarted, so later waiting polls time out with -1.
                if (udpServer != null)
                    udpServer.Close();
                udpServer = null;
                udpEndPoint = null;

                arrTmp_CodeWordIndex  = null;
                arrTmp_CodeWordLocation  = null;
                arrTmp_CodeWordHeight    = null;
                arrTmp_CodeWordYOffset   = null;
			}
		}



        //*************************************************************************
        // private implementation
        //*************************************************************************
        private int StartFocusDataRxThread()
		{
            // Starts FocusDataReceiveThread on a pool thread and keeps the async result for
            // StopFocusDataRxThread.
            miRangerFocusDataRx = new MethodInvoker(FocusDataReceiveThread);
            resultRangerFocusDataRx = miRangerFocusDataRx.BeginInvoke(null, null);
            return 0;
		}

		private int StopFocusDataRxThread()
		{
			// Same stop sequence as the code-word listener; with a 1 ms poll interval, the join
			// normally returns almost at once.
			m_hExitFocusDataRxThread.Set();
			if (miRangerFocusDataRx != null)
			{
				miRangerFocusDataRx.EndInvoke(resultRangerFocusDataRx);
				miRangerFocusDataRx = null;
			}
            return 0;
		}


        /// <summary>
        /// Listens for focus packets on the tunnel's multicast port until the exit event is set or
        /// an exception ends it.
        /// </summary>
        void FocusDataReceiveThread()
		{
            const string strServiceThreadName = "AV6010 Install -- Ranger Focus Data Rx Service Thread";
            bool BJoin = true;

            // The client is created before the try block, so the finally block can close it
            // without a null check.
            UdpClient udpServer = new UdpClient();
            IPEndPoint udpEndPoint = null;

            try
            {
                IPAddress localAddr = IPAddress.Parse( Tunnel.strLocalIPAddress );
                IPEndPoint localdp = new IPEndPoint( localAddr, Tunnel.nUDPMultiCastServerServerPort );
                udpServer.ExclusiveAddressUse = false;
                udpServer.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
                udpServer.Client.Bind(localdp);

                IPAddress remoteAddr = IPAddress.Parse(Tunnel.strUDPMultiCastServerIPAddr);
                if (BJoin)
                    udpServer.JoinMulticastGroup( remoteAddr, localAddr );

                udpEndPoint = new IPEndPoint(remoteAddr, Tunnel.nUDPMultiCastServerServerPort);

                // A 1 ms wait gives a much tighter poll than the code-word loop, still reading at
                // most one datagram per pass.
                while (m_hExitFocusDataRxThread.WaitOne(1, false) == false)
                {
                    if (udpServer.Available > 0)
                    {
                        //Blocks date until data received (receives all data in transmission)
                        byte[] arrPacket = udpServer.Receive(ref udpEndPoint);  

                        // Only 25-byte datagrams whose first byte matches the expected type are
                        // decoded; all others are dropped without notice.
                        if (arrPacket.Length == 25)
                        {
                            byte msgType = arrPacket[0];
                            if (msgType == 65)
                            {
                                uint nbrTach = 0;
                                int i;

                                // Layout after the type byte, big-endian: tachometer in 1–4, Z
                                // height in 5–8, left edge in 9–12, right edge in 13–16, condition
                                // in 17–20 and box number in 21–22. Bytes 23–24 are not read.
                                for (i=1; i<1+4; ++i)
                                {
                                    nbrTach <<= 8;
                                    nbrTach += arrPacket[i]; 
                                }
                                uint ZHeightInMilliInches = 0;
                                for (i=5; i<5+4; ++i)
                                {
                                    ZHeightInMilliInches <<= 8;
                                    ZHeightInMilliInches += arrPacket[i]; 
                                }
                                int leftEdgeInMilliInches = 0;
                                for (i=9; i<9+4; ++i)
                                {
                                    // Signed accumulation wraps in the default unchecked
                                    // arithmetic, so FF FF FF F6 becomes -10 milli-inches.
                                    leftEdgeInMilliInches <<= 8;
                                    leftEdgeInMilliInches += arrPacket[i]; 
                                }
                                int rightEdgeInMilliInches = 0;
                                for (i=13; i<13+4; ++i)
                                {
                                    rightEdgeInMilliInches <<= 8;
                                    rightEdgeInMilliInches += arrPacket[i]; 
                                }

                                uint ConditionData = 0;
                                for (i=17; i<17+4; ++i)
                                {
                                    ConditionData <<= 8;
                                    ConditionData += arrPacket[i]; 
                                }

                                uint nbrBoxNbr = 0;
                                for (i=21; i<21+2; ++i)
                                {
                                    nbrBoxNbr <<= 8;
                                    nbrBoxNbr += arrPacket[i]; 
                                }
                            
                                // Only the four polled fields are stored; box number and condition
                                // go only into the event arguments.
                                lock(m_FocusDataLock)
                                {
                                    m_uZHeightInMilliInches = ZHeightInMilliInches;
                                    m_nLeftEdgeInMilliInches = leftEdgeInMilliInches;
                                    m_nRightEdgeInMilliInches = rightEdgeInMilliInches;
                                    m_uTachometerCount = nbrTach;
                                }
                                // Set outside the lock, once the stored values are complete, to
                                // wake any GetRangerFocusData caller waiting for the next packet.
                                m_hFocusDataRxEvent.Set();

                                // Trigger the event for this server app to receive some UDP multicast-received data...
                                FocusDataEventArgs eventarg 
                                    = new FocusDataEventArgs(ZHeightInMilliInches, leftEdgeInMilliInches, rightEdgeInMilliInches, nbrTach, nbrBoxNbr, ConditionData);
                                OnFocusDataReceivedFromTunnel(eventarg);
                            }
                        }
                    }
                }
            }
            catch (SocketException se)
            {
                // Same Winsock handling as the code-word listener: 10004 is silent, 10048 is
                // reported as a port-sharing conflict, and other codes get a generic message.
                if (se.ErrorCode != 10004)
                {
                    if (se.ErrorCode == 10048)
                    {
                        AV6010Install.AV6010_MessageBox("Caught Socket exception #" + se.ErrorCode.ToString() + "\r\nPerhaps there is a sharing conflict with another app for use of port #5000.\r\n" + se.ToString(), strServiceThreadName);
                    }
                    else
                    {
                        AV6010Install.AV6010_MessageBox("Caught Socket exception #" + se.ErrorCode.ToString() + "\r\n" + se.ToString(), strServiceThreadName);
                    }
                }
            }
            catch (Exception e)
            {
                AV6010Install.AV6010_MessageBox("Caught Generic exception.\r\n" + e.ToString(), strServiceThreadName);
            }
			finally
			{
                // Closes the socket on every exit path; the focus listener does not restart after
                // an exception.
                udpServer.Close();
                udpServer = null;
                udpEndPoint = null;
			}
        }

    }
}
