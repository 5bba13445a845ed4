/*
 * Gives tunnel components that sit on the network a MAC ID, an IP address, a mounting pose and a
 * telnet connection. The static converters turn dash-separated hex MAC strings and dot-separated
 * decimal IP strings into fixed-length byte arrays and back, and they report failures as negative
 * codes rather than exceptions. The instance keeps each identity both as a string and as bytes.
 * TryAssignIPAddressToDevice and DoesIPAddressMatch compare byte arrays, and SetDeviceIPAddress
 * keeps the two IP forms in step. UpdateTunnelDeviceParameters moves the six pose values between
 * m_DevicePose and a mount-pose XML node. The telnet methods connect to the stored IP address and
 * must be opened before commands are sent.
 */
using System;
using System.Xml;
using System.Text;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    public class TunnelDevice : TunnelComponent
    {
        #region Fields

        /// <summary>
        /// Byte lengths that every converter checks its array against; a wrong-length array returns
        /// -10.
        /// </summary>
        protected const int m_nIPAddrSizeInBytes = 4;
        protected const int m_nMACIDSizeInBytes = 6;

        /// <summary>
        /// Set only when TryAssignIPAddressToDevice finds a MAC match; the constructor starts it
        /// false.
        /// </summary>
        protected bool m_bDeviceIPAddressAssigned;

        #region IDisposable Members

        private bool m_bDisposed;

        #endregion  //IDisposable Members

        #endregion //Fields

        #region Properties

        public string strDeviceIPAddr
        {
            get
            {
                return this.m_strIPAddress;
            }
        }

        public string getTunnelDeviceMACID
        {
            get
            {
                return m_strDeviceMACID;
            }
        }

        public bool HasIPAddressBeenAssignedToDevice
        {
            get
            {
                return this.m_bDeviceIPAddressAssigned;
            }
        }

        #endregion //Properties

        #region Methods

        /// <summary>
        /// Parses a MAC string into the caller's six-byte array, filled in place. Returns 0 on
        /// success, -10 for a wrong array length, -20 when fewer than six fields are found, and -30
        /// when any exception is thrown, for example a null argument or a field that is not a valid
        /// hex byte. For "0A-1B-2C-3D-4E-5F" the fields split at each '-' give 10, 27, 44, 61, 78,
        /// 95.
        /// </summary>
        public static int ConvertMACIDStringToByteArray(
        string strMACID,
        ref byte[] btMACID)

        {
            int nRetval = 0;

            try
            {
                if (btMACID.GetLength(0) != m_nMACIDSizeInBytes)
                {
                    nRetval = -10;
                }
                else
                {
                    int i = 0;
                    {
                        // The array is zeroed first, so after a failure any bytes that were not
                        // parsed read as 0.
                        for (i = 0; i < m_nMACIDSizeInBytes; i++)
                        {
                            btMACID[i] = 0;
                        }
                    }

                    char chSeparator = '-';
                    int nStart = 0;
                    int nSeparatorIndex = 0;

                    i = 0;
                    do
                    {
                        // The last field takes everything to the end of the string. With seven
                        // fields, the sixth becomes "55-66", which Convert.ToByte rejects, giving
                        // -30.
                        if (i == (m_nMACIDSizeInBytes - 1))
                        {
                            nSeparatorIndex = strMACID.Length;
                        }
                        else
                        {
                            nSeparatorIndex =
                                strMACID.IndexOf(chSeparator, nStart);
                        }

                        if (nSeparatorIndex != -1)
                        {
                            string strVal =
                                strMACID.Substring(nStart, nSeparatorIndex - nStart);
                            btMACID[i] = Convert.ToByte(strVal, 16);
                            i++;
                            nStart = nSeparatorIndex + 1;
                        }
                    }
                    while (i < m_nMACIDSizeInBytes && nStart < strMACID.Length && nSeparatorIndex != -1);

                    if (i != m_nMACIDSizeInBytes)
                    {
                        nRetval = -20;
                    }
                }
            }
            catch
            {
                nRetval = -30;
            }

            return nRetval;
        }

        /// <summary>
        /// Formats six bytes as uppercase hex pairs joined by '-'. The output is preset to all
        /// zeros, so a caller gets that string with -10 (wrong length) or -20 (exception).
        /// </summary>
        public static int ConvertMACIDByteArrayToString(
            byte[] btMACID,
            ref string strMACID)
        {
            int nRetval = 0;
            strMACID = "00-00-00-00-00-00";

            try
            {
                if (btMACID.GetLength(0) != m_nMACIDSizeInBytes)
                {
                    nRetval = -10;
                }
                else
                {
                    StringBuilder sb = new StringBuilder();
                    for (int i = 0; i < m_nMACIDSizeInBytes; i++)
                    {
                        char ch;
                        // Each nibble maps to '0'-'9' (0x30 plus the value) or 'A'-'F' (0x41 plus
                        // the value minus 10). For 0xAB the high nibble 10 gives 'A' and the low
                        // nibble 11 gives 'B'.
                        byte b = (byte)((btMACID[i] & 0xf0) >> 4);
                        if (b < 10)
                            ch = (char)(b + 0x30);
                        else
                            ch = (char)(b - 10 + 0x41);
                        sb.Append(ch);

                        b = (byte)(btMACID[i] & 0x0f);
                        if (b < 10)
                            ch = (char)(b + 0x30);
                        else
                            ch = (char)(b - 10 + 0x41);
                        sb.Append(ch);

                        if (i < (m_nMACIDSizeInBytes - 1))
                            sb.Append(@"-");
                    }
                    strMACID = sb.ToString();
                }
            }
            catch
            {
                nRetval = -20;
            }

            return nRetval;
        }
        #endregion //Methods

        #region IP address routines

        /// <summary>
        /// The normalized IP string; SetDeviceIPAddress rebuilds it from m_arrDeviceIPAddr, so the
        /// two always describe the same bytes.
        /// </summary>
        private string m_strIPAddress = string.Empty;

        protected byte[] m_arrDeviceIPAddr = new byte[m_nIPAddrSizeInBytes];

        /// <summary>
        /// The MAC bytes that incoming MAC strings are compared against. The constructor sets only
        /// the MAC string, so this array stays zeroed here.
        /// </summary>
        protected byte[] m_arrDeviceMACID = new byte[m_nMACIDSizeInBytes];

        protected string m_strDeviceMACID = string.Empty;

        public virtual bool
            TryAssignIPAddressToDevice(
            string strMACID,
            string strIPAddr)
        {
            byte[] btIDMACBytes = new byte[m_nMACIDSizeInBytes];

            // The conversion's result code is not checked; on a parse failure the comparison uses
            // the partly zeroed array.
            ConvertMACIDStringToByteArray(strMACID, ref btIDMACBytes);

            bool bMatched = true;
            // All six bytes are compared, and any single difference clears bMatched.
            for (int i = 0; i < m_nMACIDSizeInBytes; i++)
            {
                if (btIDMACBytes[i] != this.m_arrDeviceMACID[i])
                {
                    bMatched = false;
                }
            }

            // On a match the address is logged, stored through SetDeviceIPAddress and marked as
            // assigned; on no match nothing changes.
            if (bMatched)
            {
                this.Tunnel.MainForm.addInfoMessage(ComponentName + " has ip address: " + strIPAddr);
                this.SetDeviceIPAddress(strIPAddr);
                this.m_bDeviceIPAddressAssigned = true;
            }
            return bMatched;
        }

        protected int SetDeviceIPAddress(string strDeviceIPAddress)
        {
            int nRetval = 0;
            this.m_strIPAddress = strDeviceIPAddress;

            nRetval = ConvertIPAddrStringToByteArray(this.m_strIPAddress, ref this.m_arrDeviceIPAddr);
            ConvertIPAddrByteArrayToString(this.m_arrDeviceIPAddr, ref this.m_strIPAddress);

            return nRetval;
        }

        public bool DoesIPAddressMatch(string strIPAddress)
        {
            byte[] btIDIPBytes = new byte[m_nIPAddrSizeInBytes];

            // Parse errors are not checked, so an unparsable input compares as zeros in the octets
            // that were not read.
            ConvertIPAddrStringToByteArray(strIPAddress, ref btIDIPBytes);

            bool bMatched = true;
            for (int i = 0; i < m_nIPAddrSizeInBytes; i++)
            {
                if (btIDIPBytes[i] != this.m_arrDeviceIPAddr[i])
                {
                    bMatched = false;
                }
            }

            return bMatched;
        }

        /// <summary>
        /// Same splitting scheme as the MAC parser, but with '.' separators, base-10 octets and
        /// four fields. An octet above 255 makes Convert.ToByte throw, which gives -30; too few
        /// fields give -20 and a wrong array length gives -10.
        /// </summary>
        public static int ConvertIPAddrStringToByteArray(
            string strIPAddr,
            ref byte[] btIPAddr)
        {
            int nRetval = 0;

            try
            {
                if (btIPAddr.GetLength(0) != m_nIPAddrSizeInBytes)
                {
                    nRetval = -10;
                }
                else
                {
                    int i = 0;
                    {
                        for (i = 0; i < m_nIPAddrSizeInBytes; i++)
                        {
                            btIPAddr[i] = 0;
                        }
                    }

                    char chSeparator = '.';
                    int nStart = 0;
                    int nSeparatorIndex = 0;

                    i = 0;
                    do
                    {
                        if (i == (m_nIPAddrSizeInBytes - 1))
                        {
                            nSeparatorIndex = strIPAddr.Length;
                        }
                        else
                        {
                            nSeparatorIndex =
                                strIPAddr.IndexOf(chSeparator, nStart);
                        }

                        if (nSeparatorIndex != -1)
                        {
                            string strVal =
                                strIPAddr.Substring(nStart, nSeparatorIndex - nStart);
                            btIPAddr[i] = Convert.ToByte(strVal, 10);
                            i++;
                            nStart = nSeparatorIndex + 1;
                        }
                    }
                    while (i < m_nIPAddrSizeInBytes && nStart < strIPAddr.Length && nSeparatorIndex != -1);

                    if (i != m_nIPAddrSizeInBytes)
                    {
                        nRetval = -20;
                    }

                }
            }
            catch
            {
                nRetval = -30;
            }
            return nRetval;
        }

        public static int ConvertIPAddrByteArrayToString(
            byte[] btIPAddr,
            ref string strIPAddr)
        {
            int nRetval = 0;
            strIPAddr = "0.0.0.0";

            try
            {
                if (btIPAddr.GetLength(0) != m_nIPAddrSizeInBytes)
                {
                    nRetval = -10;
                }
                else
                {
                    StringBuilder sb = new StringBuilder();
                    for (int i = 0; i < m_nIPAddrSizeInBytes; i++)
                    {
                        byte b = btIPAddr[i];
                        sb.Append(b.ToString());
                        if (i < (m_nIPAddrSizeInBytes - 1))
                            sb.Append(@".");
                    }
                    strIPAddr = sb.ToString();
                }
            }
            catch
            {
                nRetval = -20;
            }

            return nRetval;
        }
        #endregion //IP addressing

        #region Pose routines

        /// <summary>
        /// Mount angles and X/Y/Z offsets; UpdateTunnelDeviceParameters reads and writes them
        /// without unit conversion.
        /// </summary>
        protected TunnelDevicePose m_DevicePose;
        protected bool m_bExternalMirrorInUse;
        protected string m_strFTPUserName;
        protected string m_strFTPPassword;
        /// <summary>
        /// Credentials that OpenTelnetSession passes to the telnet client along with the stored IP
        /// string.
        /// </summary>
        protected string m_strTelnetUserName;
        protected string m_strTelnetPassword;

        public TunnelDevice(
            Tunnel hTunnel,
            string strName,
            TunnelComponentType eType)
            : base(hTunnel, strName, eType)
        {
            this.m_DevicePose = new TunnelDevicePose();
            this.m_bDeviceIPAddressAssigned = false;

            m_strDeviceMACID = "00-00-00-00-00-00";

            // The component type selects which default IP the device starts with.
            // SetDeviceIPAddress fills both the string and the byte form of it.
            if (eType == TunnelComponentType.Ranger)
            {
                this.SetDeviceIPAddress("192.168.0.40");
            }
            else
            {
                this.SetDeviceIPAddress("192.168.0.50");
            }

            return;
        }

        protected override void Dispose(
            bool disposing)
        {
            if (!this.m_bDisposed)
            {
                try
                {
                    this.m_bDisposed = true;
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
        }

        public override int initialize()
        {
            base.initialize();
            return 0;
        }

        public virtual int Shutdown()
        {
            return 0;
        }

        protected virtual TunnelDevicePose DevicePose
        {
            get
            {
                return this.m_DevicePose;
            }
        }

        public virtual TunnelDevicePose getDevicePose()
        {
            // Returns a new TunnelDevicePose built from the stored pose rather than the stored
            // instance itself.
            return new TunnelDevicePose(this.m_DevicePose);
        }

        public static void ConvertDevicePoseFromUserUnitsToInches(
            TunnelDevicePose userUnitsPose,
            TunnelDevicePose poseInInches)
        {
            // getPose fills the target first. Only X, Y and Z then go through unit conversion, so
            // whatever getPose set for the angles is left unchanged.
            userUnitsPose.getPose(poseInInches);
            poseInInches.m_dX = Tunnel.ConvertUserUnitsToInches(userUnitsPose.m_dX);
            poseInInches.m_dY = Tunnel.ConvertUserUnitsToInches(userUnitsPose.m_dY);
            poseInInches.m_dZ = Tunnel.ConvertUserUnitsToInches(userUnitsPose.m_dZ);
        }
        public static void ConvertDevicePoseFromInchesToUserUnits(
            TunnelDevicePose poseInInches,
            TunnelDevicePose userUnitsPose)
        {
            poseInInches.getPose(userUnitsPose);
            userUnitsPose.m_dX = Tunnel.ConvertInchToUserUnits(poseInInches.m_dX);
            userUnitsPose.m_dY = Tunnel.ConvertInchToUserUnits(poseInInches.m_dY);
            userUnitsPose.m_dZ = Tunnel.ConvertInchToUserUnits(poseInInches.m_dZ);
        }

        public virtual int updateDevicePose(TunnelDevicePose aPose)
        {
            // Marks the component for saving; the pose reaches the XML only when
            // UpdateTunnelDeviceParameters runs in write mode.
            this.m_DevicePose.setPose(aPose);
            this.SaveRequired = true;
            return 0;
        }

        /// <summary>
        /// Reads (bReadParam true) or writes the Roll/Pitch/Yaw attributes of the Angles child and
        /// the X/Y/Z attributes of the Offsets child of mountPoseNode. Each attribute has its own
        /// try, so one bad value becomes 0 with a warning while the rest still load. A missing
        /// Angles or Offsets child, or a null mountPoseNode, throws into the outer catch and
        /// returns -1. Values already read before that point stay in the pose.
        /// </summary>
        public virtual int UpdateTunnelDeviceParameters(
            bool bReadParam,
            XmlNode mountPoseNode)
        {
            int nRetval = 0;

            try
            {
                XmlNode angleNode = mountPoseNode["Angles"];

                XmlAttribute anglesAttr = angleNode.Attributes["Roll"];
                try
                {
                    if (bReadParam)
                    {
                        this.m_DevicePose.m_dRoll = Convert.ToDouble(anglesAttr.Value);
                    }
                    else
                    {
                        // Angles are written with two decimals and offsets with three, all taken
                        // from the pose as stored.
                        anglesAttr.Value = this.m_DevicePose.m_dRoll.ToString("0.00");
                    }
                }
                catch
                {
                    // When the attribute itself is missing, anglesAttr is null, so the warning
                    // names the attribute directly.
                    this.m_DevicePose.m_dRoll = 0;
                    this.Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "Roll");
                }

                anglesAttr = angleNode.Attributes["Pitch"];
                try
                {
                    if (bReadParam)
                    {
                        this.m_DevicePose.m_dPitch = Convert.ToDouble(anglesAttr.Value);
                    }
                    else
                    {
                        anglesAttr.Value = this.m_DevicePose.m_dPitch.ToString("0.00");
                    }
                }
                catch
                {
                    this.m_DevicePose.m_dPitch = 0;
                    this.Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "Pitch");
                }

                anglesAttr = angleNode.Attributes["Yaw"];
                try
                {
                    if (bReadParam)
                    {
                        this.m_DevicePose.m_dYaw = Convert.ToDouble(anglesAttr.Value);
                    }
                    else
                    {
                        anglesAttr.Value = this.m_DevicePose.m_dYaw.ToString("0.00");
                    }
                }
                catch
                {
                    this.m_DevicePose.m_dYaw = 0;
                    this.Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "Yaw");
                }

                // Indexing returns null when Offsets is absent; the Attributes access then throws
                // into the outer catch.
                XmlNode offsetNode = mountPoseNode["Offsets"];

                XmlAttribute offsetsAttr = offsetNode.Attributes["X"];
                try
                {
                    if (bReadParam)
                    {
                        this.m_DevicePose.m_dX = Convert.ToDouble(offsetsAttr.Value);
                    }
                    else
                    {
                        offsetsAttr.Value = this.m_DevicePose.m_dX.ToString("0.000");
                    }
                }
                catch
                {
                    this.m_DevicePose.m_dX = 0;
                    this.Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "X");
                }

                offsetsAttr = offsetNode.Attributes["Y"];
                try
                {
                    if (bReadParam)
                    {
                        this.m_DevicePose.m_dY = Convert.ToDouble(offsetsAttr.Value);
                    }
                    else
                    {
                        offsetsAttr.Value = this.m_DevicePose.m_dY.ToString("0.000");
                    }
                }
                catch
                {
                    this.m_DevicePose.m_dY = 0;
                    this.Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "Y");
                }

                offsetsAttr = offsetNode.Attributes["Z"];
                try
                {
                    if (bReadParam)
                    {
                        this.m_DevicePose.m_dZ = Convert.ToDouble(offsetsAttr.Value);
                    }
                    else
                    {
                        offsetsAttr.Value = this.m_DevicePose.m_dZ.ToString("0.000");
                    }
                }
                catch
                {
                    this.m_DevicePose.m_dZ = 0;
                    this.Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid pose data for attribute: " + "Z");
                }

            }
            catch (Exception e)
            {
                nRetval = -1;
                if (bReadParam)
                    AV6010Install.AV6010_MessageBox("Error: Could not read tunnel device pose parameters from device '" + ComponentName + "'.\r\nMessage: " + e.Message);
                else
                    AV6010Install.AV6010_MessageBox("Error: Could not write tunnel device pose parameters to device '" + ComponentName + "'.\r\nMessage: " + e.Message);
            }
            finally
            {
                // Cleared after every read or write, as in the other parameter readers.
                this.SaveRequired = false;
            }
            return nRetval;
        }

        #endregion //Pose

        #region Telnet routines

        /// <summary>
        /// True only after a connect that returned 0; SendTelnetCommand refuses to send while it is
        /// false.
        /// </summary>
        private bool m_bIsTelnetSessionOpen = false;

        private TelnetClient telnetClient = new TelnetClient();

        public virtual int OpenTelnetSession()
        {
            int nRetVal = 0;
            // An open session is closed first. That nulls the client, so the check below creates a
            // fresh one before connecting.
            if (this.m_bIsTelnetSessionOpen)
            {
                this.CloseTelnetSession();
            }
            if (this.telnetClient == null)
            {
                this.telnetClient = new TelnetClient();
            }

            this.m_bIsTelnetSessionOpen = false;
            nRetVal = this.telnetClient.ConnectTelnetByIPAddr(strDeviceIPAddr, this.m_strTelnetUserName, this.m_strTelnetPassword);
            // The client's connect call signals success with 0; any other value leaves the session
            // marked closed and is returned unchanged.
            this.m_bIsTelnetSessionOpen = (nRetVal != 0) ? false : true;
            return nRetVal;
        }

        /// <summary>
        /// Returns -1 without sending when no session is open. Otherwise the reply is cleared and
        /// then filled by the client, and the method returns 0 whatever the send reports.
        /// </summary>
        public virtual int SendTelnetCommand(string strTxText, ref string strReply)
        {
            int nRetVal = 0;
            if (this.m_bIsTelnetSessionOpen)
            {
                strReply = "";
                this.telnetClient.SendTelnetCommand(strTxText, ref strReply, true);
            }
            else
            {
                nRetVal = -1;
            }

            return nRetVal;
        }

        public virtual int CloseTelnetSession()
        {
            int nRetVal = 0;

            if (this.telnetClient != null)
            {
                // After closing, the client is dropped, so the next OpenTelnetSession creates a
                // new one. Calling this again is harmless because of the null check.
                this.telnetClient.CloseTelnetSession();
                this.telnetClient = null;
            }

            this.m_bIsTelnetSessionOpen = false;

            return nRetVal;
        }
        #endregion //Telnet routines
    }
}
