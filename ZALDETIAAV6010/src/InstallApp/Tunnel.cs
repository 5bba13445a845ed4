/*
 * Builds and manages the in-memory model of a scanning tunnel for the install application. The
 * constructor creates local folders, and initialize() then picks the PC network interface that
 * faces the tunnel. The tunnel's XML parameter file is fetched by FTP, loaded into an XmlDocument
 * and parsed by CreateTunnelComponents. That method builds the photoeye, ranger, light curtain,
 * camera and conveyor objects and matches devices to heartbeat MAC/IP pairs. Edits to the document
 * set a save-required flag. SaveXMLParameterToTunnelCommand writes the document to disk and
 * uploads it on a worker thread behind a modal progress form. Unit settings are static, so the
 * conversion helpers follow the last file parsed by any instance.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Collections;
using System.Windows.Forms;
using System.Net.NetworkInformation;
using System.Threading;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Summary description for Tunnel.
    /// </summary>
    public class Tunnel : System.IDisposable
    {
        #region Class Private Data Members

        /// <summary>
        /// Static, so every Tunnel instance and the static conversion helpers share it. It is set
        /// only when CreateTunnelComponents reads the Units element, and false (inches) until then.
        /// </summary>
        private static bool m_bUseMetricUnits = false;
        /// <summary>
        /// Multiplier from inches to user units: 1.0 for English and 2.54 for metric. Until a file
        /// has been parsed, the conversions pass values through unchanged.
        /// </summary>
        private static double m_dUserUnitsConversionFactor = 1.0;
        /// <summary>
        /// Holds the loaded parameter file. It is set to null when a load fails, and later readers
        /// check for that.
        /// </summary>
        private XmlDocument m_TunnelParameterXMLDoc = new XmlDocument();
        private bool m_bDisposed; // to detect redundant calls
        /// <summary>
        /// Default of 105 inches, used when the file has no IDS_Interface data at all. A
        /// TransmitPoint attribute that is present but cannot be parsed yields 0.0 instead.
        /// </summary>
        private double m_dTunnelIDSTransmitPtInInches = (210.0 / 2.0);    // default value
        private AV6010Install m_hMainForm = null;
        private Ranger m_hRanger = null;
        private Conveyor m_hConveyor = null;
        private Photoeye m_hPhotoeye = null;
        private LightCurtain m_hLightCurtain = null;
        /// <summary>
        /// Set by NodeChangedHandler whenever a node value in the document changes.
        /// SaveXMLParameterToTunnelCommand.Execute clears it only after a successful save and
        /// upload.
        /// </summary>
        private bool m_bTunnelParamSaveRequired = false;
        /// <summary>
        /// True unless the IDS Criteria attribute reads "No Transfer" (case-insensitive), or the
        /// attribute is missing or unreadable.
        /// </summary>
        private bool m_bTunnelIDSTransferEnabled = false;

        //Tunnel XML Parameter File access data members.
        private static string m_strServerXMLParameterFileName = "leapfrog_configuration.xml";
        private string m_strLocalXMLParameterFileName = "TunnelConfiguration.xml";
        /// <summary>
        /// Built once at type initialisation from the application settings, so a change to the
        /// setting at run time does not alter these FTP paths.
        /// </summary>
        private static string m_strTunnelFTPServer = "ftp://" + Properties.Settings.Default.TunnelIPAddress + "/";

        //Make the FTP server file directory paths for getting and saving XML packet message parameter files.
        private static string m_strFTPGetXMLFileDirPath = m_strTunnelFTPServer + "xml/";
        /// <summary>
        /// Static initialisers run in textual order, which is why this and the line above must stay
        /// below m_strTunnelFTPServer. Moved above it, they would be built from a null prefix and
        /// become just "xml/" and "update/".
        /// </summary>
        private static string m_strFTPPutXMLFileDirPath = m_strTunnelFTPServer + "update/";

        //SystemInitializer System data members.
        private Hashtable m_TunnelComponentCollection;  //Tunnel component collection
        /// <summary>
        /// Filled only after MAC/IP matching succeeds and is keyed by the device IP address. It is
        /// the table that GetTunnelDeviceFromIPAddress searches.
        /// </summary>
        private Hashtable m_TunnelDeviceCollection;     //Tunnel device collection

        private int m_nNbrOfCamerasInTunnel = 0;
        private int m_nNbrOfRangersInTunnel = 0;
        private string m_strTunnelName = "";
        /// <summary>
        /// Read from the Update_Count attribute, or 0 when that attribute is missing or not an
        /// integer.
        /// </summary>
        private int m_nTunnelParameterUpdateCount = 0;
        /// <summary>
        /// The tunnel address from settings. The network check pings it before any FTP download.
        /// </summary>
        private string m_strTunnelDHCPServer = Properties.Settings.Default.TunnelIPAddress;
        /// <summary>
        /// Replaced during initialize(), first by the loopback address and then by the chosen
        /// interface's address.
        /// </summary>
        private string m_strLocalIPAddr = "192.168.0.61";
        /// <summary>
        /// True only when the PC address was found on the tunnel subnet. When false, the FTP
        /// download first asks the user for confirmation.
        /// </summary>
        private bool m_bTunnelAssignedIPAddr = false;

        private string m_strUDPMultiCastServerIPAddr = "225.255.0.1";
        private int m_nUDPMultiCastServerServerPort = 5000;
        /// <summary>
        /// These three paths stay empty until the constructor builds them under the application's
        /// local directory.
        /// </summary>
        private string m_strLocalXMLFilePath = string.Empty;
        private string m_strLocalDataFilePath = string.Empty;
        private string m_strLocalImageFilePath = string.Empty;

        private Button startWizardButton;
        private System.Net.NetworkInformation.NetworkInterface[] networkInterfaces;
        /// <summary>
        /// The interface picked in initialize(), either by address match or by the user. The retry
        /// loop ends only once it is non-null.
        /// </summary>
        private System.Net.NetworkInformation.NetworkInterface intraLeapFrogInterface;

        /// <summary>
        /// Exists only while CreateDeviceMACIDCollection's modal dialog is open. The completion
        /// handler disposes it and sets it back to null.
        /// </summary>
        private AcquireDeviceListForm formTunnelDeviceListStatus;

        /// <summary>
        /// Ranger is also the value used when the Focus_Source Input_Mode attribute is missing or
        /// unreadable.
        /// </summary>
        private eTunnelFocusSourceInput m_eTunnelFocusSource = eTunnelFocusSourceInput.Ranger;
        private bool m_bPhotoeyePresent = false;

        //Tunnel Focus Source.
        private enum eTunnelFocusSourceInput : int
        {
            /// <summary>
            /// Fixed focus also suppresses creation of the photoeye component, even when the file
            /// declares one.
            /// </summary>
            Fixed = 0,
            Ranger,
            LightCurtain,
            DM3500,
            /// <summary>
            /// Used when Input_Mode is present but matches none of the recognised strings. The
            /// ranger is then not created, and its name is logged as a warning.
            /// </summary>
            Unknown
        }
        #endregion

        #region Class Public Properties

        /// <summary>
        /// Static and shared: the same file name is used for the FTP get, the FTP put and the local
        /// working copy.
        /// </summary>
        public static string strServerParameterFileName { get { return m_strServerXMLParameterFileName; } }

        public string strLocalParameterFileName { get { return m_strLocalXMLParameterFileName; } }

        public static string strFTPGetXMLFileDirPath { get { return m_strFTPGetXMLFileDirPath; } }

        public static string strFTPPutXMLFileDirPath { get { return m_strFTPPutXMLFileDirPath; } }

        /// <summary>
        /// Can return null after a failed load, so callers must check before dereferencing it.
        /// </summary>
        public XmlDocument TunnelParameterXMLDoc { get { return m_TunnelParameterXMLDoc; } }

        /// <summary>
        /// Keyed by ComponentName. Holds the photoeye, ranger, light curtain, cameras and conveyor,
        /// whichever were created.
        /// </summary>
        public Hashtable TunnelComponentCollection { get { return m_TunnelComponentCollection; } }

        /// <summary>
        /// Empty until CreateTunnelComponents finishes MAC matching without errors.
        /// </summary>
        public Hashtable TunnelDeviceCollection { get { return m_TunnelDeviceCollection; } }

        /// <summary>
        /// Drives the camera loop in CreateTunnelComponents. Cameras are numbered 1 through this
        /// count.
        /// </summary>
        public int NbrOfCamerasInTunnel { get { return m_nNbrOfCamerasInTunnel; } }

        public int NbrOfRangersInTunnel { get { return m_nNbrOfRangersInTunnel; } }

        public string TunnelName { get { return m_strTunnelName; } }

        public AV6010Install MainForm { get { return m_hMainForm; } }

        public Ranger getRanger { get { return m_hRanger; } }

        public Conveyor getConveyor { get { return m_hConveyor; } }

        public Photoeye getPhotoeye { get { return m_hPhotoeye; } }

        public LightCurtain getLightCurtain { get { return m_hLightCurtain; } }

        public string TunnelDHCPServerIPAddr { get { return m_strTunnelDHCPServer; } }

        public string strLocalIPAddress { get { return m_strLocalIPAddr; } }

        public string strUDPMultiCastServerIPAddr { get { return m_strUDPMultiCastServerIPAddr; } }

        public int nUDPMultiCastServerServerPort { get { return m_nUDPMultiCastServerServerPort; } }

        // Local XML File Path
        public string LocalXMLParameterFileDirectoryPath
        {
            get
            {
                return m_strLocalXMLFilePath;
            }
        }
        public string LocalDataFileDirectoryPath
        {
            get
            {
                return m_strLocalDataFilePath;
            }
        }

        public string LocalImageFileDirectoryPath
        {
            get
            {
                return m_strLocalImageFilePath;
            }
        }
       

        /// <summary>
        /// The local working copy keeps the server's file name inside the local xml folder, so
        /// downloads, loads, saves and uploads all go through this one path.
        /// </summary>
        public string strLocalXMLParameterFileWithPath
        {
            get
            {
                return LocalXMLParameterFileDirectoryPath + "\\" + m_strServerXMLParameterFileName;
            }
        }

        //Follows Tunnel ID Server Interface (IDS) specification for specifying the transmit point.
        public double TunnelIDSTransmitPtInInches { get { return m_dTunnelIDSTransmitPtInInches; } }

        /// <summary>
        /// Reflects the last parsed IDS Criteria attribute and decides whether transmit-point
        /// conflicts are shown as warning boxes or only logged.
        /// </summary>
        public bool IsTunnelIDSTransferEnabled { get { return m_bTunnelIDSTransferEnabled; } }

        /// <summary>
        /// Lets callers decide whether the in-memory document still has to be written to disk and
        /// uploaded.
        /// </summary>
        public bool IsTunnelParameterSaveRequired { get { return m_bTunnelParamSaveRequired; } }

        /// <summary>
        /// Backed by the static flag, so it reads the same on every instance.
        /// </summary>
        public bool UseMetricUnits {get { return m_bUseMetricUnits; } }

        public bool UseEnglishUnits { get { return !m_bUseMetricUnits; } }
        #endregion

        #region Static Methods

        /// <summary>
        /// Multiplies by the shared factor. With metric units, 105 inches becomes 105 × 2.54 =
        /// 266.7 cm; with English units the value is returned unchanged.
        /// </summary>
        public static double ConvertInchToUserUnits(double valueInInches)
        {
            return (valueInInches * m_dUserUnitsConversionFactor);
        }

        /// <summary>
        /// Inverse of ConvertInchToUserUnits: 266.7 / 2.54 gives 105 inches in metric mode. The
        /// factor is never zero because it is only ever set to 1.0 or 2.54.
        /// </summary>
        public static double ConvertUserUnitsToInches(double valueInUserUnits)
        {
            return (valueInUserUnits / m_dUserUnitsConversionFactor);
        }

        /// <summary>
        /// The label follows the same static flag as the conversion factor, so labels and numbers
        /// stay consistent.
        /// </summary>
        public static string GetUserUnitsString()
        {
            if (m_bUseMetricUnits == false)
            {
                return "inch";
            }
            else
            {
                return "cm";
            }
        }
        #endregion

        #region Class Public Methods
        /// <summary>
        /// Creates the xml, data and image folders under the main form's local directory. Each
        /// failure only shows a message box, so construction still completes and later file writes
        /// into a missing folder can fail.
        /// </summary>
        public Tunnel(AV6010Install hMainForm)
        {
            m_hMainForm = hMainForm;

            // Create Local XML File folder
            m_strLocalXMLFilePath = m_hMainForm.ApplicationLocalDirectoryPath + @"\xml";
            try
            {
                // CreateDirectory returns without error when the folder already exists, so this
                // step repeats harmlessly on every start.
                System.IO.Directory.CreateDirectory(m_strLocalXMLFilePath);
            }
            catch (Exception e)
            {
                AV6010Install.AV6010_ErrorMessageBox("Unable to create directory: '" + m_strLocalXMLFilePath + "'. Exception: " + e.ToString());
            }

            // Create Local Data File folder
            m_strLocalDataFilePath = m_hMainForm.ApplicationLocalDirectoryPath + @"\data";
            try
            {
                System.IO.Directory.CreateDirectory(m_strLocalDataFilePath);
            }
            catch (Exception e)
            {
                AV6010Install.AV6010_ErrorMessageBox("Unable to create directory: '" + m_strLocalDataFilePath + "'. Exception: " + e.ToString());
            }
           
            // Create Local Image File folder
            m_strLocalImageFilePath = m_hMainForm.ApplicationLocalDirectoryPath + @"\image";
            try
            {
                System.IO.Directory.CreateDirectory(m_strLocalImageFilePath);
            }
            catch (Exception e)
            {
                AV6010Install.AV6010_ErrorMessageBox("Unable to create directory: '" + m_strLocalImageFilePath + "'. Exception: " + e.ToString());
            }


            // Logging only starts after the folders are in place. The two tables below must exist
            // before CreateTunnelComponents runs.
            m_hMainForm.addInfoMessage("Start Create Tunnel");

            // The component table is keyed by name, and Hashtable.Add throws on a repeated key.
            // This is why camera names are checked for duplicates before they are inserted.
            m_TunnelComponentCollection = new System.Collections.Hashtable();
            m_TunnelDeviceCollection = new System.Collections.Hashtable();

            // Add Node Changed Event Handler
            TunnelParameterXMLDoc.NodeChanged += new XmlNodeChangedEventHandler(NodeChangedHandler);
        }

        /// <summary>
        /// Finds the local network interface that faces the tunnel and records its address. Returns
        /// 0 on success, -20 when the PC has no interfaces, -1 when the user aborts, and -10 when
        /// the user cancels the interface selection form.
        /// </summary>
        public int initialize()
        {
            int nRetStatus = 0;
            // Starts from loopback so that the address has a valid value even if no interface is
            // chosen.
            m_strLocalIPAddr = System.Net.IPAddress.Loopback.ToString();
            m_bTunnelAssignedIPAddr = false;
            // This snapshot is scanned below; the Retry choice takes a fresh one.
            networkInterfaces = NetworkInterface.GetAllNetworkInterfaces();

            // With no interfaces at all there is nothing to retry, so the method returns -20
            // without entering the loop.
            if (networkInterfaces.Length == 0)
            {
                MainForm.addErrorMessage("No network interfaces detected in this PC.");
                string strMsg = @"Error: No network interfaces have been detected in this PC.  Cannot connect to tunnel.";
                AV6010Install.AV6010_ErrorMessageBox( strMsg );
                nRetStatus = -20; // Error could not obtain leapfrog device address
            }
            else
            {
                // Repeats the scan and the user prompt until an interface is found or the user
                // chooses Abort or cancels the selection.
                do
                {
                    foreach (NetworkInterface networkInterface in networkInterfaces)
                    {
                        IPInterfaceProperties ipProperties = networkInterface.GetIPProperties();
                        UnicastIPAddressInformationCollection unicastIPinfoCol = ipProperties.UnicastAddresses;

                        foreach (System.Net.NetworkInformation.UnicastIPAddressInformation uniIPinfo in unicastIPinfoCol)
                        {
                            // An address qualifies when its first three octets equal the tunnel
                            // subnet prefix tested here. Any address family passes this check,
                            // since both IPv4 and IPv6 byte arrays have at least three bytes.
                            byte[] ipBytes = uniIPinfo.Address.GetAddressBytes();
                            if( ipBytes[0] == 192 && ipBytes[1] == 168 && ipBytes[2] == 0)
                            {
                                // No break follows, so if several addresses match, the last one in
                                // enumeration order is kept.
                                intraLeapFrogInterface = networkInterface;
                                m_strLocalIPAddr = uniIPinfo.Address.ToString();
                                m_bTunnelAssignedIPAddr = true;
                            }
                        }
                    }

                    // Reached only when no address matched. The user then chooses Abort, Retry or
                    // Ignore.
                    if (intraLeapFrogInterface == null)
                    {
                        string strMsg = "This PC has not been assigned a valid intra-AV6010 IP Address." + System.Environment.NewLine + System.Environment.NewLine;
                        strMsg += "1) Verify that this PC is connected to an intra-AV6010 network port of a tunnel device." + System.Environment.NewLine + System.Environment.NewLine;
                        strMsg += "2) Using Window's Control Panel, verify the configuration of the PC's network device's TCP/IP properties." + System.Environment.NewLine;
                        strMsg += "It should be set as 'Obtain an IP Address automatically'." + System.Environment.NewLine + System.Environment.NewLine;
                        strMsg += "If it's connected and properly configured, then wait ten seconds and select 'Retry' ." + System.Environment.NewLine;

                        // Ignore falls back to a manually chosen interface with a non-tunnel
                        // address; Retry rescans after a fresh enumeration.
                        DialogResult res = System.Windows.Forms.MessageBox.Show(strMsg, AV6010Install.strDefaultWndCaption, System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore, System.Windows.Forms.MessageBoxIcon.Warning);
                        if (res == DialogResult.Ignore)
                        {
                            // With only one interface there is nothing to choose, so it is taken
                            // without showing the selection form.
                            if (networkInterfaces.Length == 1)
                            {
                                intraLeapFrogInterface = networkInterfaces[0];
                            }
                            else
                            {
                                // Cancelling the form sets -10, which ends the loop through the
                                // while condition after the lines below run.
                                NetworkInterfaceSelectForm networkInterfaceSelectForm = new NetworkInterfaceSelectForm();
                                if (networkInterfaceSelectForm.ShowDialog() != DialogResult.OK)
                                {
                                    nRetStatus = -10; // Abort
                                }

                                intraLeapFrogInterface = networkInterfaceSelectForm.selectedInterface;
                            }
                            // Takes the first unicast address of the chosen interface, whatever
                            // its subnet.
                            m_strLocalIPAddr = intraLeapFrogInterface.GetIPProperties().UnicastAddresses[0].Address.ToString();
                            // Marks the address as not assigned by the tunnel, so
                            // GetTunnelParameterFileFromServer will ask before attempting FTP.
                            m_bTunnelAssignedIPAddr = false;
                        }
                        else if (res == DialogResult.Abort)
                        {
                            // Abort leaves the interface null and sets the status, which ends the
                            // loop.
                            nRetStatus = -1; // Abort
                        }
                        else if (res == DialogResult.Retry)
                        {
                            // Retry refreshes the interface list. The loop condition then rescans
                            // because the interface is still null.
                            networkInterfaces = NetworkInterface.GetAllNetworkInterfaces();
                        }
                    }
                }
                while (intraLeapFrogInterface == null && nRetStatus == 0);

                // Logs whether the address came from the tunnel's DHCP server or from the user's
                // manual choice.
                if (intraLeapFrogInterface != null)
                {
                    if (m_bTunnelAssignedIPAddr)
                    {
                        MainForm.addInfoMessage("Using IP Address of " + m_strLocalIPAddr + " assigned to this PC by tunnel's DHCP server.");
                    }
                    else
                    {
                        MainForm.addWarningMessage("Using a default IP Address of " + m_strLocalIPAddr + ".");
                    }
                }
                else
                {
                    MainForm.addErrorMessage("Network interface is not available.");
                }
            }

            return nRetStatus;
        }

        /// <summary>
        /// Fixed focus mode suppresses the photoeye in CreateTunnelComponents.
        /// </summary>
        public bool IsTunnelInFixedFocusMode()
        {
            return (m_eTunnelFocusSource == eTunnelFocusSourceInput.Fixed);
        }

        public bool IsRangeFinderTheTunnelFocusSource()
        {
            return (m_eTunnelFocusSource == eTunnelFocusSourceInput.Ranger);
        }

        public bool IsLightCurtainTheTunnelFocusSource()
        {
            return (m_eTunnelFocusSource == eTunnelFocusSourceInput.LightCurtain);
        }

        public bool IsPhotoeyePresentInTunnel()
        {
            return m_bPhotoeyePresent;
        }

        #endregion

        #region IDisposable members
        /// <summary>
        /// Calls Dispose(true) and then suppresses the finalizer, so the finalizer runs no second
        /// pass.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);

        }

        /// <summary>
        /// Releases nothing; it only records that disposal happened.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
            }
            m_bDisposed = true;
        }

        /// <summary>
        /// Finalizer path, reached only when Dispose was never called.
        /// </summary>
        ~Tunnel()
        {
            Dispose(false);
        }
        #endregion

        #region XMLDoc Change Event Handler

        /// <summary>
        /// Any node value change in the parameter document marks it as needing a save. Component
        /// updates that edit the document therefore make CreateTunnelComponents trigger an upload.
        /// </summary>
        private void NodeChangedHandler(Object src, XmlNodeChangedEventArgs args)
        {
            XmlNodeType type = args.Node.NodeType;
            // This flag is what the IsTunnelParameterSaveRequired check in CreateTunnelComponents
            // reads.
            m_bTunnelParamSaveRequired = true;
        }
        #endregion

        #region XML Configuration File Handlers

        /// <summary>
        /// Download first, then load. A download failure returns its code at once and leaves the
        /// document as it was.
        /// </summary>
        public int GetTunnelConfigurationFile()
        {
            int nRetStatus = 0;
            nRetStatus = GetTunnelParameterFileFromServer();
            if (nRetStatus != 0)
            {
                return nRetStatus;
            }
            
            nRetStatus = LoadTunnelParameterDoc(strLocalXMLParameterFileWithPath);
            return nRetStatus;
        }

        /// <summary>
        /// Loads the given file into the parameter document. Returns 0 on success, -1 if no reader
        /// was obtained, and -2 on any exception. After -2 the document is null, and
        /// CreateTunnelComponents then skips parsing.
        /// </summary>
        private int LoadTunnelParameterDoc(string strLocalTunnelParamFilename)
        {
            int nRetStatus = 0;

            // Check to see if the XmlDocument object exists.
            if (m_TunnelParameterXMLDoc == null)
            {
                // Recreates the document if an earlier failed load set it to null.
                m_TunnelParameterXMLDoc = new System.Xml.XmlDocument();
            }

            // Need to move whitespace for round trip saving to preserve the format
            TunnelParameterXMLDoc.PreserveWhitespace = true;

            // Declared outside the try so that the finally block can close it on every path.
            System.Xml.XmlReader reader = null;

            try
            {
                System.Xml.XmlReaderSettings settings = new System.Xml.XmlReaderSettings();
                // Fragment conformance lets the reader accept content that is not a single
                // well-formed document. Keeping whitespace and comments lets a later save
                // reproduce the file closely.
                settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment;
                settings.IgnoreWhitespace = false;
                settings.IgnoreComments = false;
                settings.IgnoreProcessingInstructions = true;
                //Use new XmlReader since load doesn't seem to handle
                reader = System.Xml.XmlReader.Create(strLocalTunnelParamFilename, settings);
                // On this branch the finally block still runs, but the reader is null so nothing
                // is closed.
                if (reader == null)
                {
                    nRetStatus = -1;
                    return nRetStatus;
                }
                else
                {
                    TunnelParameterXMLDoc.Load(reader);
                }
            }
            catch (Exception ex)
            {
                AV6010Install.AV6010_ErrorMessageBox("Error: Could not open tunnel parameter file '" + strLocalTunnelParamFilename + "' from disk.\r\nError message: " + ex.Message);
                // Clears the document so that later steps see the failure as a null document.
                m_TunnelParameterXMLDoc = null;
                nRetStatus = -2;
            }
            finally
            {
                // Close the XmlReader.
                if (reader != null)
                {
                    // Closing the reader releases the file handle, so the same path can be
                    // overwritten by the next download or save.
                    reader.Close();
                }
            }
            return nRetStatus;
        }
        #endregion

        #region Tunnel Component Camera Methods

        /// <summary>
        /// Parses System_Configuration, creates each component, adds form buttons in mounting
        /// order, and matches devices to heartbeat MAC/IP pairs. It then saves and uploads changed
        /// parameters, checks transmit points and starts the camera interfaces. Creation goes on
        /// after a parse failure, and a later failure code overwrites an earlier one. A non-zero
        /// result shows a fatal error box.
        /// </summary>
        public int CreateTunnelComponents()
        {
            int nRetStatus = 0;
            string strModifiedErrorMsg = string.Empty;

            XmlNode SystemConfigNode = null;

            string strSystemConfigNodeName;
            string strUpdateCountNodeName;
            string strNbrOfCamerasNodeName;
            string strNbrOfRangersNodeName;
            string strTunnelNameNodeName;
            string strUnitsNodeName;
            string strIDSInterfaceNodeName;
            string strTransmitPointNodeName;
            string strTransmitCriteriaNodeName;
            string strFocusSourceNodeName;
            string strFocusSourceInputModeNodeName;
            string strPackageDetectNodeName;
            string strPackageDetectInputModeNodeName;

            // When the last load failed, the document is null and every parsed value keeps its
            // field default. Components are still created from those defaults.
            if (TunnelParameterXMLDoc != null)
            {
                strSystemConfigNodeName = "System_Configuration";
                strUpdateCountNodeName = string.Empty;
                try
                {
                    // If the document has no System_Configuration element, this returns null. The
                    // three attribute reads below fall back to their defaults, and the Name lookup
                    // then throws into the outer catch, which gives -100.
                    SystemConfigNode = TunnelParameterXMLDoc.DocumentElement[strSystemConfigNodeName];

                    XmlAttribute SystemConfigNodeAttr = null;
                    
                    strUpdateCountNodeName = "Update_Count";
                    try
                    {
                        // A missing attribute causes a null dereference and a non-integer causes a
                        // format error. Both land in the catch, which logs a warning and uses the
                        // default.
                        SystemConfigNodeAttr = SystemConfigNode.Attributes[strUpdateCountNodeName];
                        m_nTunnelParameterUpdateCount = Convert.ToInt32(SystemConfigNodeAttr.Value);
                    }
                    catch
                    {
                        MainForm.addWarningMessage("Tunnel has invalid data for attribute '" + strUpdateCountNodeName + "' of element <" + strSystemConfigNodeName + ">; using default value.");
                        // The update count defaults to 0.
                        m_nTunnelParameterUpdateCount = 0;
                    }

                    strNbrOfCamerasNodeName = "Number_of_Cameras";
                    try
                    {
                        SystemConfigNodeAttr = SystemConfigNode.Attributes[strNbrOfCamerasNodeName];
                        m_nNbrOfCamerasInTunnel = Convert.ToInt32(SystemConfigNodeAttr.Value);
                    }
                    catch
                    {
                        MainForm.addWarningMessage("Tunnel has invalid data for attribute '" + strNbrOfCamerasNodeName + "' of element <" + strSystemConfigNodeName + ">; using default value.");
                        // One camera is assumed when the count is missing or invalid, so a single
                        // camera is still created.
                        m_nNbrOfCamerasInTunnel = 1;
                    }

                    strNbrOfRangersNodeName = "Number_of_Rangers";
                    try
                    {
                        SystemConfigNodeAttr = SystemConfigNode.Attributes[strNbrOfRangersNodeName];
                        m_nNbrOfRangersInTunnel = Convert.ToInt32(SystemConfigNodeAttr.Value);
                    }
                    catch
                    {
                        MainForm.addWarningMessage("Tunnel has invalid data for attribute '" + strNbrOfRangersNodeName + "' of element <" + strSystemConfigNodeName + ">; using default value.");
                        // One ranger is assumed by default. With a non-Ranger focus source this
                        // default alone triggers the mismatch warning below.
                        m_nNbrOfRangersInTunnel = 1;
                    }

                    // The placeholder name stays when the Name attribute is absent. Unlike the
                    // attributes above, an absent Name produces no warning.
                    m_strTunnelName = "NoTunnelNameAssigned";
                    strTunnelNameNodeName = "Name";
                    SystemConfigNodeAttr = SystemConfigNode.Attributes[strTunnelNameNodeName];
                    if (SystemConfigNodeAttr != null)
                    {
                        m_strTunnelName = SystemConfigNodeAttr.Value;
                    }

                    strUnitsNodeName = "Units";
                    // Units is a child element, not an attribute. A missing element means English
                    // units with a factor of 1.0.
                    XmlNode unitsNode = SystemConfigNode[strUnitsNodeName];
                    if (unitsNode == null)
                    {
                        MainForm.addWarningMessage("Unable to determine units from XML parameter file -- default to English.");
                        m_bUseMetricUnits = false;
                        m_dUserUnitsConversionFactor = 1.0;
                    }
                    else
                    {
                        string unitString = unitsNode.InnerXml.ToLower();
                        // Matches on substring after lowercasing, so text such as "Metric" or
                        // "metric (cm)" both select metric.
                        m_bUseMetricUnits = unitString.Contains("metric");
                        if (m_bUseMetricUnits)
                        {
                            // A factor of 2.54 converts inches to centimetres, and every later
                            // ConvertUserUnitsToInches call depends on it. This is why Units is
                            // read before TransmitPoint.
                            m_dUserUnitsConversionFactor = 2.54;
                        }
                        else
                        {
                            m_dUserUnitsConversionFactor = 1.0;
                        }
                    }


                    strIDSInterfaceNodeName = string.Empty;
                    // The optional sections below are read only if the node has any children.
                    // Without children the status becomes -110 and the field defaults remain.
                    if (SystemConfigNode.HasChildNodes == true)
                    {
                        strIDSInterfaceNodeName = "IDS_Interface";
                        strTransmitPointNodeName = "TransmitPoint";
                        XmlNode IDSInterfaceNode = SystemConfigNode[strIDSInterfaceNodeName];
                        try
                        {
                            XmlAttribute IDSInterfaceNodeAttr = null;
                            IDSInterfaceNodeAttr = IDSInterfaceNode.Attributes[strTransmitPointNodeName];
                            // The file stores the transmit point in user units, so it is converted
                            // to inches. In metric mode, 254 becomes 100 inches.
                            m_dTunnelIDSTransmitPtInInches = ConvertUserUnitsToInches(Convert.ToDouble(IDSInterfaceNodeAttr.Value));
                            // A negative value is only reported; it stays stored and is still used
                            // in the camera checks later.
                            if (m_dTunnelIDSTransmitPtInInches < 0.0)
                            {
                                MainForm.addErrorMessage("Attribute '" + strTransmitPointNodeName + "' of element <" + strIDSInterfaceNodeName + "> cannot be negative value.");
                            }
                        }
                        catch
                        {
                            // A missing IDS_Interface element or attribute resets the point to 0.0
                            // rather than to the 105-inch field default.
                            m_dTunnelIDSTransmitPtInInches = 0.0;
                            MainForm.addWarningMessage("Tunnel has invalid data for attribute '" + strTransmitPointNodeName + "' of element <" + strIDSInterfaceNodeName + ">; using default value.");
                        }

                        strTransmitCriteriaNodeName = "Criteria";
                        try
                        {
                            XmlAttribute IDSInterfaceNodeAttr = null;
                            IDSInterfaceNodeAttr = IDSInterfaceNode.Attributes[strTransmitCriteriaNodeName];
                            string strValue = IDSInterfaceNodeAttr.Value.Trim();
                            // Any Criteria text other than "No Transfer" (after trimming,
                            // case-insensitive) enables IDS transfer, including empty text.
                            m_bTunnelIDSTransferEnabled = (string.Compare("No Transfer", strValue, true) == 0) ? false : true;
                        }
                        catch
                        {
                            m_bTunnelIDSTransferEnabled = false;
                            MainForm.addWarningMessage("Tunnel has invalid data for attribute '" + strTransmitCriteriaNodeName + "' of element <" + strIDSInterfaceNodeName + ">; using default value.");
                        }

                        strFocusSourceNodeName = "Focus_Source";
                        strFocusSourceInputModeNodeName = "Input_Mode";
                        XmlNode focusSourceNode = SystemConfigNode[strFocusSourceNodeName];
                        try
                        {
                            XmlAttribute focusSourceNodeAttr = null;
                            focusSourceNodeAttr = focusSourceNode.Attributes[strFocusSourceInputModeNodeName];
                            string strValue = focusSourceNodeAttr.Value.Trim();
                            // Starts from Unknown so that a value matching none of the four names
                            // below stays Unknown.
                            m_eTunnelFocusSource = eTunnelFocusSourceInput.Unknown;
                            if (string.Compare("Ranger", strValue, true) == 0)
                            {
                                m_eTunnelFocusSource = eTunnelFocusSourceInput.Ranger;
                            }
                            else if (string.Compare("Fixed", strValue, true) == 0)
                            {
                                m_eTunnelFocusSource = eTunnelFocusSourceInput.Fixed;
                            }
                            else if (string.Compare("LightCurtain", strValue, true) == 0)
                            {
                                m_eTunnelFocusSource = eTunnelFocusSourceInput.LightCurtain;
                            }
                            else if (string.Compare("DM3500", strValue, true) == 0)
                            {
                                m_eTunnelFocusSource = eTunnelFocusSourceInput.DM3500;
                            }

                            // A quick check
                            if ((!IsRangeFinderTheTunnelFocusSource()) && (m_nNbrOfRangersInTunnel != 0))
                            {
                                // Warns when a ranger count is set but the ranger will not be
                                // created, because ranger creation depends only on the focus
                                // source.
                                MainForm.addWarningMessage("A RangeFinder is not the focus source, however, the number of RangerFinders listed in the tunnel is not zero.");
                            }
                        }
                        catch
                        {
                            // A missing Focus_Source element or Input_Mode attribute falls back to
                            // Ranger, which then requires exactly one ranger.
                            m_eTunnelFocusSource = eTunnelFocusSourceInput.Ranger;
                            MainForm.addWarningMessage("Tunnel has invalid data for attribute '" + strFocusSourceInputModeNodeName + "' of element <" + strFocusSourceNodeName + ">; using default value.");
                        }

                        strPackageDetectNodeName = "Package_Detect";
                        strPackageDetectInputModeNodeName = "Input_Mode";
                        // Reset before parsing so that a missing Package_Detect section leaves no
                        // photoeye from an earlier call.
                        m_bPhotoeyePresent = false;
                        XmlNode packageDetectNode = SystemConfigNode[strPackageDetectNodeName];
                        try
                        {
                            XmlAttribute packageDetectNodeAttr = null;
                            packageDetectNodeAttr = packageDetectNode.Attributes[strPackageDetectInputModeNodeName];
                            string strValue = packageDetectNodeAttr.Value.Trim();

                            // Check to see if a PhotoEye is being used for Package Detection
                            m_bPhotoeyePresent = (string.Compare("Photoeye", strValue, true) == 0) || (string.Compare("PE", strValue, true) == 0);
                            // Only "Photoeye" or "PE", compared without regard to case, mark the
                            // photoeye present; any other value leaves it absent.
                            if (m_bPhotoeyePresent)
                            {
                                MainForm.addInfoMessage("A Photoeye is being used for Package Detection.");
                            }
                        }
                        catch
                        {
                            MainForm.addWarningMessage("Tunnel has invalid data for attribute '" + strPackageDetectInputModeNodeName + "' of element <" + strPackageDetectNodeName + ">; using default value.");
                        }
                    }
                    else
                    {
                        // Without children none of the sections above could be read. The status is
                        // set here but creation still continues below.
                        nRetStatus = -110;
                        AV6010Install.AV6010_MessageBox("Error: Required child nodes do not exist in <" + SystemConfigNode.Name + "> section of XML tunnel parameters file.");
                    }


                }
                catch (Exception e)
                {
                    // Catches failures outside the per-attribute try blocks, such as a missing
                    // root or a missing System_Configuration node.
                    nRetStatus = -100;
                    AV6010Install.AV6010_MessageBox("Error: Could not read 'System_Configuration' section of XML tunnel parameter file from disk. Error message: " + e.Message);
                }
            }

            // Create the Photoeye object (if defined)
            m_hPhotoeye = null; // Reset first
            // The photoeye is created only when the file declares one and the focus mode is not
            // Fixed. It is inserted into the component table first, so a camera with the same name
            // is later treated as a duplicate.
            if (IsPhotoeyePresentInTunnel() && !IsTunnelInFixedFocusMode())
            {
                m_hPhotoeye = new Photoeye(this, "Photoeye");
                if (m_hPhotoeye != null)
                {
                    m_hPhotoeye.initialize();
                    m_TunnelComponentCollection.Add(m_hPhotoeye.ComponentName, m_hPhotoeye);
                    MainForm.AddTunnelComponentActionToForm(m_hPhotoeye, m_hPhotoeye.ComponentName, new System.EventHandler(m_hPhotoeye.FormClickHandler));
                }
                else
                {
                    MainForm.addErrorMessage("Unable to create Photoeye component.");
                }
            }

            // Create the Ranger object
            if (IsRangeFinderTheTunnelFocusSource())
            {
                // Exactly one ranger is required when it is the focus source. A count of 0 or 2
                // both give -200 and no ranger object.
                if (NbrOfRangersInTunnel == 1)
                {
                    m_hRanger = new Ranger(this);
                    if (m_hRanger != null)
                    {
                        m_hRanger.initialize();
                        m_TunnelComponentCollection.Add(m_hRanger.ComponentName, m_hRanger);
                        MainForm.AddTunnelComponentActionToForm(m_hRanger, m_hRanger.ComponentName, new System.EventHandler(m_hRanger.FormClickHandler));
                    }
                    else
                    {
                        MainForm.addErrorMessage("Unable to create RangeFinder component.");
                    }
                }
                else
                {
                    // This code may be overwritten by a later failure code in this method.
                    nRetStatus = -200;
                    MainForm.addErrorMessage(NbrOfRangersInTunnel.ToString() + " RangeFinders specifed in XML parameter file.  XML file needs to be corrected");
                    AV6010Install.AV6010_MessageBox("Error: XML tunnel parameter file specifies " + NbrOfRangersInTunnel.ToString() + " RangeFinders.\r\nThere must be one RangeFinder; XML file must be corrected.");
                }
            }
            else
            {
                // Cleared so that getRanger returns null whenever the ranger is not the focus
                // source.
                m_hRanger = null;
                string strTmp = "The focus source for the Tunnel's cameras is: " + m_eTunnelFocusSource.ToString();
                if (m_eTunnelFocusSource == eTunnelFocusSourceInput.Unknown)
                {
                    MainForm.addWarningMessage(strTmp);
                }
                else
                {
                    MainForm.addInfoMessage(strTmp);
                }
            }
            
            // Create the LightCurtain object
            m_hLightCurtain = null;
            // The light curtain is cleared first and created only when it is the focus source.
            // Like the photoeye, it gets a form button.
            if (IsLightCurtainTheTunnelFocusSource())
            {
                m_hLightCurtain = new LightCurtain(this, "Light Curtain");
                if (m_hLightCurtain != null)
                {
                    m_hLightCurtain.initialize();
                    m_TunnelComponentCollection.Add(m_hLightCurtain.ComponentName, m_hLightCurtain);
                    MainForm.AddTunnelComponentActionToForm(m_hLightCurtain, m_hLightCurtain.ComponentName, new System.EventHandler(m_hLightCurtain.FormClickHandler));
                }
                else
                {
                    MainForm.addErrorMessage("Unable to create Light Curtain component.");
                }
            }


            // Create the camera objects
            Hashtable tempCameraCollection = new Hashtable();
            // Cameras are numbered from 1. A count of 0 or less creates none, and the later checks
            // then find no cameras.
            for (int ii = 1; (ii <= NbrOfCamerasInTunnel); ii++)
            {
                Camera hCamera = new Camera(this, ii);
                if (hCamera != null)
                {
                    // An initialisation failure sets -350, but the camera is still added unless
                    // its name is a duplicate.
                    if (hCamera.initialize() != 0)
                    {
                        nRetStatus = -350;
                        string strErrMsg = "Error: detected invalid XML parameter data for camera number " + ii.ToString() + ", named '" + hCamera.ComponentName + "' in tunnel XML parameter.";
                        strErrMsg += System.Environment.NewLine + "Check the contents of the tunnel XML parameter file using the AV6010 web GUI.";
                        strErrMsg += System.Environment.NewLine + "This situation must be corrected in order to use this application.";
                        AV6010Install.AV6010_ErrorMessageBox(strErrMsg);
                    }
                    // The check runs against the whole component table, so a camera named like an
                    // existing photoeye, ranger or light curtain is skipped as well as a repeated
                    // camera name.
                    if (m_TunnelComponentCollection.ContainsKey(hCamera.ComponentName))
                    {
                        nRetStatus = -300;
                        MainForm.addErrorMessage("Duplicate camera name of '" + hCamera.ComponentName + "' detected in XML parameter file.");
                        string strErrMsg = "Error: camera name of '" + hCamera.ComponentName + "' found in tunnel XML parameter file more than once.";
                        strErrMsg += System.Environment.NewLine + "This second camera instance will be ignored.  Check the contents of the tunnel XML parameter file using the AV6010 web GUI.";
                        strErrMsg += System.Environment.NewLine + "This situation must be corrected in order to use this application.";
                        AV6010Install.AV6010_ErrorMessageBox(strErrMsg);
                    }
                    else
                    {
                        // The temporary table holds cameras that have no form button yet. The
                        // ordering passes below remove each camera once its button is added.
                        tempCameraCollection.Add(hCamera.ComponentName, hCamera);
                        m_TunnelComponentCollection.Add(hCamera.ComponentName, hCamera);
                    }
                }
            }

            // Top Front Mounted cameras
            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                // Each pass enumerates the full component table and looks each key up in the
                // temporary table. Non-camera keys and cameras already placed return null and are
                // skipped. Removing entries is allowed because the table being enumerated is a
                // different one.
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    if (hCamera.IsTopFrontMountedCamera())
                    {
                        MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                        tempCameraCollection.Remove(strCameraKey);
                    }
                }
            }

            // Top Mounted cameras
            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    // Second pass: cameras on top that are not top-back. Top-front cameras were
                    // removed in the first pass, so they are not added twice.
                    if ((hCamera.IsTopMountedCamera()) && (!hCamera.IsTopBackMountedCamera()))
                    {
                        MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                        tempCameraCollection.Remove(strCameraKey);
                    }
                }
            }

            // Top Back Mounted cameras
            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    // Top-back cameras come last among the top-mounted ones, so the buttons read
                    // front, top, back.
                    if (hCamera.IsTopBackMountedCamera())
                    {
                        MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                        tempCameraCollection.Remove(strCameraKey);
                    }
                }
            }

            // Left side (from upstream)
            // Front
            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    // Left side, first pass: cameras that can view the package front.
                    if (hCamera.IsLeftSideMountedCamera())
                    {
                        if (hCamera.CanViewPackageFrontSide())
                        {
                            MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                            tempCameraCollection.Remove(strCameraKey);
                        }
                    }
                }
            }

            // Back
            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    if (hCamera.IsLeftSideMountedCamera())
                    {
                        // Left side, second pass: the remaining left cameras that cannot view the
                        // back side.
                        if (!hCamera.CanViewPackageBackSide())
                        {
                            MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                            tempCameraCollection.Remove(strCameraKey);
                        }
                    }
                }
            }

            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                // Special camera
                    if (hCamera.IsLeftSideMountedCamera())
                    {
                        // Left side, third pass: left cameras that can view the back side.
                        if (hCamera.CanViewPackageBackSide())
                        {
                            MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                            tempCameraCollection.Remove(strCameraKey);
                        }
                    }
                }
            }

            // Right side (from upstream)
            // Front
            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    // The right side repeats the three left-side passes in the same order.
                    if (hCamera.IsRightSideMountedCamera())
                    {
                        if (hCamera.CanViewPackageFrontSide())
                        {
                            MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                            tempCameraCollection.Remove(strCameraKey);
                        }
                    }
                }
            }

            // Back
            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    if (hCamera.IsRightSideMountedCamera())
                    {
                        if (!hCamera.CanViewPackageBackSide())
                        {
                            MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                            tempCameraCollection.Remove(strCameraKey);
                        }
                    }
                }
            }

            foreach (string strCameraKey in m_TunnelComponentCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                if (hCamera != null)
                {
                    // Special camera
                    if (hCamera.IsRightSideMountedCamera())
                    {
                        if (hCamera.CanViewPackageBackSide())
                        {
                            MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
                            tempCameraCollection.Remove(strCameraKey);
                        }
                    }
                }
            }

            // Any camera that no pass placed, for example one with no side flags, gets its button
            // last. Within every pass the order follows Hashtable enumeration, not camera number.
            foreach (string strCameraKey in tempCameraCollection.Keys)
            {
                Camera hCamera = (Camera)tempCameraCollection[strCameraKey];
                MainForm.AddTunnelComponentActionToForm(hCamera, hCamera.ComponentName + " Camera", new System.EventHandler(hCamera.FormClickHandler));
            }

            // Create the Conveyor object
            m_hConveyor = new Conveyor(this, "Conveyor");
            // The conveyor is created on every call and added to the component table, but it gets
            // no form button.
            if (m_hConveyor != null)
            {
                m_hConveyor.initialize();
                m_TunnelComponentCollection.Add(m_hConveyor.ComponentName, m_hConveyor);
            }
            else
            {
                MainForm.addErrorMessage("Unable to create Conveyor component.");
            }

            {
                // Receives the heartbeat MAC-to-IP pairs collected while the progress dialog was
                // shown.
                Hashtable collectionOfMACIDs = new System.Collections.Hashtable(); ;
                {
                    // Blocks until the progress dialog is closed by the listener's completion
                    // event.
                    int nNbrOfMACIDsFound = CreateDeviceMACIDCollection(ref collectionOfMACIDs);
                    if (nNbrOfMACIDsFound != 0)
                    {
                        // Check all component devices that require an IP address for a match IP address
                        foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
                        {
                            TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                            // Only cameras and rangers have network addresses. Each one is offered
                            // every heard MAC/IP pair until the device accepts one.
                            if ((hTunnelComponent.ComponentType == TunnelComponentType.Camera) || (hTunnelComponent.ComponentType == TunnelComponentType.Ranger))
                            {
                                TunnelDevice hTunnelDevice = (TunnelDevice)hTunnelComponent;
                                string strIPAddress = string.Empty;

                                foreach (string strStatusMsgMACID in collectionOfMACIDs.Keys)
                                {
                                    strIPAddress = (string)collectionOfMACIDs[strStatusMsgMACID];
                                    // The device decides whether the MAC matches its own. The
                                    // first accepted pair ends the search for that device.
                                    if (hTunnelDevice.TryAssignIPAddressToDevice(strStatusMsgMACID, strIPAddress) == true)
                                    {
                                        break;
                                    }
                                }
                            }
                        }

                    }

                    // No heartbeat at all is reported as a network or firewall problem. In desktop
                    // simulation mode the status is left unchanged so the application can still
                    // run without hardware.
                    if (collectionOfMACIDs.Count == 0)
                    {
                        MainForm.addErrorMessage("No Camera or RangeFinder status messages were received.  Check for a sync network or firewall problem.");
                        string strMsg = "This PC did not receive a status / heartbeat message from any AV6010 device in the tunnel.";
                        strMsg += System.Environment.NewLine;
                        strMsg += "Check that all of the devices are connected to the tunnel's sync network and that it's operating properly.";
                        strMsg += System.Environment.NewLine;
                        strMsg += System.Environment.NewLine;
                        strMsg += "Check that this PC does not have a firewall program that's preventing this application from accessing network ports.";
                        AV6010Install.AV6010_ErrorMessageBox("Error: No Camera or RangeFinder devices were detected." + System.Environment.NewLine + System.Environment.NewLine + strMsg);
                        if (!AV6010Install.IsDesktopSimulationMode())
                        {
                            // Outside simulation this is fatal and ends in the error box at the
                            // end of the method.
                            nRetStatus = -300;
                        }
                    }
                    else
                    {
                        strModifiedErrorMsg = string.Empty;
                        // Check for any components that weren't found on the network
                        foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
                        {
                            TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                            if ((hTunnelComponent.ComponentType == TunnelComponentType.Camera) || (hTunnelComponent.ComponentType == TunnelComponentType.Ranger))
                            {
                                TunnelDevice hTunnelDevice = (TunnelDevice)hTunnelComponent;
                                // Lists devices from the file that no heartbeat matched, naming
                                // each device and its MAC ID.
                                if (hTunnelDevice.HasIPAddressBeenAssignedToDevice == false)
                                {
                                    strModifiedErrorMsg += "Device name '" + hTunnelDevice.ComponentName + "' with MAC ID '" + hTunnelDevice.getTunnelDeviceMACID + "' was not detected in tunnel." + System.Environment.NewLine;
                                }
                                else
                                {
                                    // Matched MACs are removed, so the heard table ends up holding
                                    // only devices that are missing from the file.
                                    if (collectionOfMACIDs.ContainsKey(hTunnelDevice.getTunnelDeviceMACID) == true)
                                    {
                                        collectionOfMACIDs.Remove(hTunnelDevice.getTunnelDeviceMACID);
                                    }
                                }
                            }
                        }

                        // Display any errors that were found.
                        if (strModifiedErrorMsg.Length != 0)
                        {
                            // Unmatched file devices give -200. If heard devices are also missing
                            // from the file, the -100 below overwrites it.
                            MainForm.addErrorMessage("IP Address assignment error.  At least one devices' IP address could not be determined.");
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += "The MAC addresses in the tunnel's parameter file for the devices listed above do not match any ";
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += "of the MAC address reported in the heartbeat messages received on the sync network.";
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += "If a new or replacement device has NOT just been installed in the tunnel then check ";
                            strModifiedErrorMsg += "that all devices are on, their status is OK, and that they are properly connected to ";
                            strModifiedErrorMsg += "the AV6010 sync network.  This situation must be corrected prior to using this application.";
                            AV6010Install.AV6010_ErrorMessageBox("Error: IP Address assignment error." + System.Environment.NewLine + System.Environment.NewLine + strModifiedErrorMsg);
                            nRetStatus = -200;
                        }

                        strModifiedErrorMsg = string.Empty;
                        // Check for any devices that were found on the sync network but were not specified in the tunnel's parameter file.
                        if (collectionOfMACIDs.Count != 0)
                        {
                            // The leftover heard entries are devices on the network that the
                            // parameter file does not describe.
                            MainForm.addErrorMessage(collectionOfMACIDs.Count.ToString() + " devices found in tunnel not found in parameter file.");
                            strModifiedErrorMsg += "Error: there were " + collectionOfMACIDs.Count + " devices detected in tunnel but not found in XML parameter file." + System.Environment.NewLine + System.Environment.NewLine;

                            foreach (string strMACID in collectionOfMACIDs.Keys)
                            {
                                string ipAddr = (string)collectionOfMACIDs[strMACID];
                                strModifiedErrorMsg += "Device MAC ID '" + strMACID + "' with IP address of '" + ipAddr + "' was not found in Tunnel's parameter file." + System.Environment.NewLine;
                            }
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += "The MAC addresses reported in heartbeat messages received on the sync network from the devices listed ";
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += "above do not match any of the MAC addresses contained in the tunnel's parameter file.";
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += System.Environment.NewLine;
                            strModifiedErrorMsg += "If a new or replacement device has just been installed in the tunnel then its network ";
                            strModifiedErrorMsg += "association must be made via the AV6010 GUI 'System Configuration' page prior to using ";
                            strModifiedErrorMsg += "this application.";
                            AV6010Install.AV6010_ErrorMessageBox(strModifiedErrorMsg);
                            // This is the last code that can be set in this block, so it wins over
                            // -200 when both conditions hold.
                            nRetStatus = -100;
                        }

                        // Registration, saving, checks and camera start-up run only when every
                        // step above succeeded.
                        if (nRetStatus == 0)
                        {
                            //Add the devices to the Device Page Table now we know their IP addresses
                            foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
                            {
                                TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                                if ((hTunnelComponent.ComponentType == TunnelComponentType.Camera) || (hTunnelComponent.ComponentType == TunnelComponentType.Ranger))
                                {
                                    TunnelDevice hTunnelDevice = (TunnelDevice)hTunnelComponent;
                                    if (hTunnelDevice.HasIPAddressBeenAssignedToDevice == true)
                                    {
                                        // Keyed by IP address, so two devices reporting the same
                                        // address would make Hashtable.Add throw.
                                        m_TunnelDeviceCollection.Add(hTunnelDevice.strDeviceIPAddr, hTunnelDevice);
                                    }
                                }
                            }

                            //Save any data for components that need updating
                            foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
                            {
                                TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                                // Components write their pending values into the document. Those
                                // edits fire NodeChanged, which can set the tunnel's save-required
                                // flag checked next.
                                if (hTunnelComponent.SaveRequired)
                                {
                                    hTunnelComponent.UpdateTunnelParameters(false);
                                }
                            }

                            //Update the Tunnel parameters
                            if (IsTunnelParameterSaveRequired)
                            {
                                // Execute writes the document to disk, refreshing from all
                                // components, and then uploads it behind a modal progress form.
                                // Its return value is not checked here.
                                SaveXMLParameterToTunnelCommand saveXMLParameterToTunnelCommand = new SaveXMLParameterToTunnelCommand(this);
                                saveXMLParameterToTunnelCommand.Execute();
                            }

                            //Check for problems with tunnel parameter settings
                            foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
                            {
                                TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                                if (hTunnelComponent.ComponentType == TunnelComponentType.Camera)
                                {
                                    Camera hTunnelCamera = (Camera)hTunnelComponent;
                                    // Warns when a camera's host message transmit point is at or
                                    // before the tunnel's IDS point. It is a warning box when IDS
                                    // transfer is enabled and only a log entry otherwise.
                                    if (hTunnelCamera.HostMsgTransmitPtInInches <= TunnelIDSTransmitPtInInches)
                                    {
                                        strModifiedErrorMsg = string.Format("Tunnel's Image Transmit point is greater than {0} camera's host message transmit point.", hTunnelCamera.ComponentName);
                                        if (IsTunnelIDSTransferEnabled)
                                        {
                                            strModifiedErrorMsg += System.Environment.NewLine + "Use the WebGUI to correct this condition otherwise the operation of IDS may be effected.";
                                            AV6010Install.AV6010_WarningMessageBox(strModifiedErrorMsg);
                                        }
                                        else
                                        {
                                            MainForm.addInfoMessage(strModifiedErrorMsg);
                                        }
                                    }
                                    // The camera X pose is taken as user units and converted, so
                                    // the comparison is in inches. In metric mode an X of 254 is
                                    // 100 inches and is flagged against a host point of 100 or
                                    // less.
                                    if (ConvertUserUnitsToInches(hTunnelCamera.getDevicePose().m_dX) >= hTunnelCamera.HostMsgTransmitPtInInches)
                                    {
                                        strModifiedErrorMsg = string.Format("{0} camera's X pose value is greater than its host message transmit point.", hTunnelCamera.ComponentName);
                                        strModifiedErrorMsg += System.Environment.NewLine + "Use the WebGUI to correct this condition otherwise barcode results may not be transmitted to host.";
                                        AV6010Install.AV6010_WarningMessageBox(strModifiedErrorMsg);
                                    }
                                    // The same X position is compared with the tunnel IDS point,
                                    // and the message is chosen by the same rule as the first
                                    // check.
                                    if (ConvertUserUnitsToInches(hTunnelCamera.getDevicePose().m_dX) >= TunnelIDSTransmitPtInInches)
                                    {
                                        strModifiedErrorMsg = string.Format("{0} camera's X pose value is greater than Tunnel's Image Transmit point.", hTunnelCamera.ComponentName);
                                        if (IsTunnelIDSTransferEnabled)
                                        {
                                            strModifiedErrorMsg += System.Environment.NewLine + "Use the WebGUI to correct this condition otherwise the operation of IDS may be effected.";
                                            AV6010Install.AV6010_WarningMessageBox(strModifiedErrorMsg);
                                        }
                                        else
                                        {
                                            MainForm.addInfoMessage(strModifiedErrorMsg);
                                        }
                                    }
                                }
                            }
                            foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
                            {
                                TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                                if (hTunnelComponent.ComponentType == TunnelComponentType.Camera)
                                {
                                    Camera hTunnelCamera = (Camera)hTunnelComponent;
                                    // Camera interfaces start only after all checks and saves, so
                                    // a failed setup never starts image retrieval.
                                    hTunnelCamera.initializeCameraInterface();// Start the image retrieval thread if one doesn't exist
                                }
                            }
                        }
                    }
                }

                // Any non-zero status from the steps above produces this single fatal message, and
                // the caller gets the code.
                if (nRetStatus != 0)
                {
                    AV6010Install.AV6010_ErrorMessageBox("Fatal Error: Unable to successfully create tunnel components, application will exit.");
                }
                return nRetStatus;
            }
        }

        /// <summary>
        /// Checks every camera's line rate against the 18800 lines-per-second limit at the conveyor
        /// setpoint. Every camera is checked and each one over the limit is logged.
        /// </summary>
        public bool IsLineRateValid()
        {
            bool bLineRateValid = true;
            // Dividing feet per minute by 5 gives inches per second, since 12/60 = 1/5. For
            // example, 600 ft/min becomes 120 in/s.
            double dScanRate = getConveyor.GetConveyorSetpointSpeedInFeetPerMinute()/5.0;
            foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
            {
                TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                if (hTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera hCamera = (Camera)hTunnelComponent;
                    double dLinesPerSec = dScanRate * hCamera.CameraLPI;
                    // Lines per second equals inches per second times lines per inch. At 120 in/s,
                    // an LPI of 150 gives 18000 and passes, while 160 gives 19200 and is flagged.
                    if (dLinesPerSec > 18800.0)
                    {
                        MainForm.addWarningMessage(hCamera.ComponentName + " camera exceeds the maximum line rate.");
                        bLineRateValid = false;
                    }
                }
            }
            return bLineRateValid;
        }

        /// <summary>
        /// Asks each camera for its focus-motor status and returns true if any camera reports
        /// non-zero. The loop does not stop early, so every faulty camera is logged.
        /// </summary>
        public bool DoesTunnelCameraFSMFaultExist()
        {
            bool bErr = false;
            foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
            {
                TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                if (hTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera hCamera = (Camera)hTunnelComponent;
                    int nCommStatus = 0;
                    int nPWMStat = 0;
                    string strErr = string.Empty;
                    int nRetStatus = hCamera.CheckCameraFSMStatus(out nCommStatus, out nPWMStat, out strErr);

                    if (nRetStatus != 0)
                    {
                        // The PWM status is shown in hex: a value of 26 prints as 0x1A.
                        MainForm.addErrorMessage(hCamera.ComponentName + " camera has a focus motor fault, PWM status=0x" + nPWMStat.ToString("X"));
                        bErr = true;
                    }
                }
            }
            return bErr;
        }
        #endregion

        #region Interfaces

        /// <summary>
        /// Closing the form ends the ShowDialog call in CreateDeviceMACIDCollection. The field is
        /// then cleared, so later progress events must not arrive after this point.
        /// </summary>
        void statusMessageCompleted( object sender, TunnelStatusMessageListner.TunnelStatusMessageCompletedEventArgs arg )
        {
            this.formTunnelDeviceListStatus.Close();
            this.formTunnelDeviceListStatus.Dispose();
            this.formTunnelDeviceListStatus = null;
        }

        /// <summary>
        /// Forwards the listener's percentage, status and message to the open progress form.
        /// </summary>
        void statusMessageProgressChange( TunnelStatusMessageListner.TunnelStatusMessageProgressChangeEventArgs arg )
        {
            this.formTunnelDeviceListStatus.SetProgress(arg.ProgressPercentage, arg.Status, arg.Message);
        }

        /// <summary>
        /// Starts the asynchronous heartbeat listener and blocks in a modal progress dialog until
        /// the completion handler closes it. Returns the number of entries the table holds at that
        /// point.
        /// </summary>
        private int CreateDeviceMACIDCollection(ref Hashtable collectionOfMACIDs)
        {
            // Both handlers are attached before the listener starts, so no completion or progress
            // event is missed.
            TunnelStatusMessageListner statusMessageListner = new TunnelStatusMessageListner(this);
            statusMessageListner.TunnelStatusMessageCompleted += new TunnelStatusMessageListner.TunnelStatusMessageCompletedEventHandler(statusMessageCompleted);
            statusMessageListner.TunnelStatusMessageProgressChange += new TunnelStatusMessageListner.TunnelStatusMessageProgressChangeEventHandler(statusMessageProgressChange);

            // Progress bar form set up
            formTunnelDeviceListStatus = new AcquireDeviceListForm();

            Guid operationId = Guid.NewGuid();

            statusMessageListner.CreateDeviceMACIDCollectionAsync( ref collectionOfMACIDs, operationId );

            // The form is created before the asynchronous start because the progress handler
            // writes to it. ShowDialog returns only when statusMessageCompleted closes it.
            formTunnelDeviceListStatus.ShowDialog();

            // Zero here means no device heartbeat was collected, which CreateTunnelComponents
            // treats as an error outside simulation.
            return collectionOfMACIDs.Count;
        }

        /// <summary>
        /// Writes the parameter document twice: once as a timestamped archive copy in the local xml
        /// folder and once over the working file used for upload. Returns -1 when no document is
        /// loaded; save exceptions reach the caller.
        /// </summary>
        private int SaveTunnelParameterDocToDisk(bool bRefreshDocContentsPriorToSave)
        {
            int nRetStatus = 0;

            if (TunnelParameterXMLDoc != null)
            {
                // When requested, every component first writes its current values into the
                // document, so the files reflect the live objects.
                if (bRefreshDocContentsPriorToSave)
                {
                    // Save the data currently in the Tunnel_Component objects.
                    foreach (string strTunnelComponentKey in TunnelComponentCollection.Keys)
                    {
                        TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                        hTunnelComponent.UpdateTunnelParameters(false);
                    }
                }

                // Save to disk so we can track any changes.
                string timeStamp = DateTime.Now.ToString("yyyyMMddHHmmss");
                // The archive name is "AvConfigToTunnel_" plus a yyyyMMddHHmmss timestamp, so each
                // save keeps a separate copy. Two saves within the same second would share a name.
                string saveCfgFileName = LocalXMLParameterFileDirectoryPath + @"\AvConfigToTunnel_";
                saveCfgFileName = saveCfgFileName + timeStamp;
                saveCfgFileName = saveCfgFileName + ".xml";
                TunnelParameterXMLDoc.Save(saveCfgFileName);
                // Overwrites the working copy that PutTunnelParameterFileToServer and the save
                // command upload.
                TunnelParameterXMLDoc.Save(strLocalXMLParameterFileWithPath);

            }
            else
            {
                nRetStatus = -1;
            }

            return nRetStatus;
        }

        /// <summary>
        /// Sends one ICMP echo to the tunnel's DHCP server address. Returns 0 on a successful reply
        /// and -10 on any other reply status.
        /// </summary>
        public int CheckIntraAV6010NetworkConnectionOK()
        {
            int nRetStatus = 0;

            Ping pingSender = new Ping();
            PingOptions options = new PingOptions();

            // Use the default Ttl value which is 128,
            // but change the fragmentation behavior.
            options.DontFragment = true;

            // Create a buffer of 32 bytes of data to be transmitted.
            string data = "aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa";
            // A 32-byte ASCII payload with DontFragment set and a 100 ms timeout. The default TTL
            // is kept.
            byte[] buffer = Encoding.ASCII.GetBytes(data);
            int timeout = 100; // in msec

            // A slow tunnel that answers after 100 ms counts as a failure.
            PingReply reply = pingSender.Send(TunnelDHCPServerIPAddr, timeout, buffer, options);
            if (reply.Status != IPStatus.Success)
            {
                nRetStatus = -10; // Failed
            }
            return nRetStatus;
        }

        /// <summary>
        /// Downloads the parameter file by FTP and writes it both as a timestamped
        /// "AvConfigFromTunnel_" archive and as the local working copy. Returns 0 on success, -1
        /// when declined or the URI is not FTP, -10 on a failed ping or simulation copy error, and
        /// -2 on a web error.
        /// </summary>
        public int GetTunnelParameterFileFromServer()
        {
            int nRetStatus = 0;

            // The timestamp uses yyyyMMddHHmmss, so each download leaves its own archive file.
            string timeStamp = DateTime.Now.ToString("yyyyMMddHHmmss");
            string getLocalCfgFileName = LocalXMLParameterFileDirectoryPath + @"\AvConfigFromTunnel_";
            getLocalCfgFileName = getLocalCfgFileName + timeStamp;
            getLocalCfgFileName = getLocalCfgFileName + ".xml";

            string strTunelFTpXMLPath = strFTPGetXMLFileDirPath + strServerParameterFileName;

            // In simulation mode nothing is fetched. The existing local working copy is archived,
            // and its absence is an error.
            if (AV6010Install.IsDesktopSimulationMode())
            {
                if (AV6010Install.AV6010_MessageBox("Simulation.  Get XML Configuration file from : " + strTunelFTpXMLPath + "?", MessageBoxButtons.YesNo) == DialogResult.No)
                {
                    return -1;
                }

                try
                {
                    if (File.Exists(strLocalXMLParameterFileWithPath))
                    {
                        // File.Copy without overwrite throws if the archive name already exists.
                        // The catch below turns that into -10.
                        File.Copy(strLocalXMLParameterFileWithPath, getLocalCfgFileName);
                        nRetStatus = 0; // success
                    }
                    else
                    {
                        AV6010Install.AV6010_ErrorMessageBox("Simulation.  Local XML Configuration file does not exist: " + strLocalXMLParameterFileWithPath);
                        nRetStatus = -10;
                    }
                }
                catch (Exception e)
                {
                    AV6010Install.AV6010_ErrorMessageBox("Simulation.  Caught execption getting local XML Configuration file: " + e.ToString());
                    nRetStatus = -10;
                }
                return nRetStatus;
            }


            // Special case when system was unable to perform a DHCP
            // if we didn't assign the IP address it, then it has was able to
            // successfully negotiate for one with DHCP server
            if (m_bTunnelAssignedIPAddr == false)
            {
                // Reached only when the PC address was not assigned by the tunnel. The user may
                // then decline the download, and the method returns -1.
                if (AV6010Install.AV6010_MessageBox("Get XML Configuration file from: " + strTunelFTpXMLPath + ", else used defaults?", MessageBoxButtons.YesNo) == DialogResult.No)
                {
                    return -1;
                }
            }

            // The ping runs before the FTP attempt so that a missing network link gets its own
            // clear message.
            if (CheckIntraAV6010NetworkConnectionOK() != 0)
            {
                string strMsg = "FTP get file failed. Network connection problem detected, unable to ping IP Address: " + TunnelDHCPServerIPAddr;
                MainForm.addErrorMessage(strMsg);
                AV6010Install.AV6010_ErrorMessageBox(strMsg);
                return -10;
            }		

            // The path is built from the static FTP prefix, so the scheme check fails only if that
            // prefix changes.
            Uri servUri = new Uri(strTunelFTpXMLPath);
            if (servUri.Scheme != Uri.UriSchemeFtp)
            {
                nRetStatus = -1;
                return nRetStatus;
            }

            try
            {
                System.Net.WebClient webClient = new System.Net.WebClient();
                webClient.Credentials = new System.Net.NetworkCredential("FTP_USER", "FTP_PASSWORD");

                // The whole file is read into memory and decoded as UTF-8 before it is written
                // out.
                byte[] newFileData = webClient.DownloadData(servUri.ToString());
                string fileString = System.Text.Encoding.UTF8.GetString(newFileData);
                System.IO.StreamWriter FTPFile;

                // The archive copy is written first; the working copy below is what
                // LoadTunnelParameterDoc then reads.
                FTPFile = new System.IO.StreamWriter(getLocalCfgFileName);
                FTPFile.Write(fileString);
                FTPFile.Close();

                // Overwrites any previous working copy, which replaces local edits that were never
                // uploaded.
                FTPFile = new System.IO.StreamWriter(strLocalXMLParameterFileWithPath);
                FTPFile.Write(fileString);
                FTPFile.Close();

            }
            catch (System.Net.WebException weberr)
            {
                AV6010Install.AV6010_MessageBox("Exception caught during attempt to get file from FTP server: " + servUri.ToString() + "\r\n" + weberr.ToString());
                nRetStatus = -2;
            }
            return nRetStatus;
        }

        /// <summary>
        /// Uploads the local working copy to the tunnel's update folder. Returns 0 on success, -1
        /// when the file is missing or the simulation prompt is declined, and -2 for a non-FTP URI
        /// or a web error.
        /// </summary>
        public int PutTunnelParameterFileToServer()
        {
            int nRetStatus = 0;
            string tunelFTpXMLPath = strFTPPutXMLFileDirPath + strServerParameterFileName;

            // Nothing is uploaded unless the working copy exists on disk.
            if (File.Exists(strLocalXMLParameterFileWithPath))
            {
                // Simulation mode only asks for confirmation and returns without uploading.
                if (AV6010Install.IsDesktopSimulationMode() )
                {
                    if (AV6010Install.AV6010_MessageBox("Simulation.  Save (put) XML Configuration file at: " + tunelFTpXMLPath + " on FTP server?", MessageBoxButtons.YesNo) == DialogResult.No)
                    {
                        return -1; // Abort
                    }
                    return 0;
                }


                Uri servUri = new Uri(tunelFTpXMLPath);
                if (servUri.Scheme != Uri.UriSchemeFtp)
                {
                    nRetStatus = -2;
                }
                else
                {
                    System.Net.WebClient req = new System.Net.WebClient();
                    req.Credentials = new System.Net.NetworkCredential("FTP_USER", "FTP_PASSWORD");
                    try
                    {
                        req.UploadFile(servUri, strLocalXMLParameterFileWithPath);
                        // Blocks the calling thread for 7 seconds after the upload, which delays
                        // the return of this method.
                        Thread.Sleep(7000);
                    }
                    catch (System.Net.WebException webex)
                    {
                        AV6010Install.AV6010_ErrorMessageBox("Error: Unable to update tunnel's configuration." + System.Environment.NewLine + "Exception: " + webex.ToString());
                        nRetStatus = -2;
                    }
                }
            }
            else
            {
                AV6010Install.AV6010_ErrorMessageBox("Cannot (update) put XML file to tunnel, the local XML configuration file: " + strLocalXMLParameterFileWithPath + " does not exist.");
                nRetStatus = -1;
            }

            return nRetStatus;
        }

        #region Auto Calibrate Wizard Methods

        /// <summary>
        /// Saves the document to disk and uploads it on a thread-pool thread while a modal progress
        /// form keeps the UI waiting. Execute must run on the UI thread, and the completion
        /// callback closes the form across threads.
        /// </summary>
        public class SaveXMLParameterToTunnelCommand
        {
            /// <summary>
            /// BeginInvoke on this delegate runs PutXMLParameterFileOnTunnel on a thread-pool
            /// thread.
            /// </summary>
            private delegate int paramSaveDelegate(string strLocalXMLParameterFileWithPath, string strServerTunnelParameterFileName);
            private Tunnel m_hTunnel;
            /// <summary>
            /// Written by the completion callback and read by Execute after ShowDialog returns.
            /// </summary>
            private int m_nFTPPutCompleteStatus;
            /// <summary>
            /// Created before BeginInvoke, so the callback never sees it null.
            /// </summary>
            private OperationShowProgressForm paramSaveForm;

            public SaveXMLParameterToTunnelCommand(Tunnel hTunnel)
            {
                m_hTunnel = hTunnel;
                m_nFTPPutCompleteStatus = 0;
            }
            
            /// <summary>
            /// Worker-thread body. It uploads the file and then sleeps 9 seconds, so the progress
            /// form stays open for that long. Returns 0, -1 if declined in simulation, or -2 on a
            /// web error.
            /// </summary>
            private int PutXMLParameterFileOnTunnel(string strLocalXMLParameterFileWithPath, string strServerTunnelParameterFileName)
            {
                int nRetStatus = 0;

                // In simulation mode only a prompt and a 2-second pause are run, which is still
                // long enough for the progress form to appear.
                if (AV6010Install.IsDesktopSimulationMode() == true)
                {
                    if (AV6010Install.AV6010_MessageBox("Simulation.  Save (put) XML Configuration file at: " + strServerTunnelParameterFileName + " on FTP server?", MessageBoxButtons.YesNo) == DialogResult.No)
                    {
                        return -1; // Abort
                    }
                    // Give form a chance to display when Simulation Mode is true
                    Thread.Sleep(2000); 
                    return 0;
                }

                // Execute has already checked that the URI is FTP, so this method does not check
                // the scheme again.
                Uri servUri = new Uri(strServerTunnelParameterFileName);
                System.Net.WebClient req = new System.Net.WebClient();
                req.Credentials = new System.Net.NetworkCredential("FTP_USER", "FTP_PASSWORD");
                try
                {
                    req.UploadFile(servUri, strLocalXMLParameterFileWithPath);
                    // The 9-second wait keeps the progress form visible after the upload returns.
                    Thread.Sleep(9000);
                }
                catch (System.Net.WebException webex)
                {
                    AV6010Install.AV6010_ErrorMessageBox("Error: Unable to update tunnel's configuration." + System.Environment.NewLine + "Exception: " + webex.ToString());
                    nRetStatus = -2;
                }

                return nRetStatus;
            }

            /// <summary>
            /// Writes the document to disk, refreshing it from components, and then uploads it. The
            /// tunnel's save-required flag ends up false only if everything succeeded; every
            /// failure sets it back to true.
            /// </summary>
            public int Execute()
            {
                int nRetStatus = 0;
                // A disk save failure (document is null) stops here, before any upload.
                nRetStatus = m_hTunnel.SaveTunnelParameterDocToDisk(true);
                if (nRetStatus != 0)
                {
                    m_hTunnel.m_bTunnelParamSaveRequired = true;
                    return nRetStatus;
                }

                string strTunelXMLParamFilePath = Tunnel.strFTPPutXMLFileDirPath + Tunnel.strServerParameterFileName;

                if (File.Exists(m_hTunnel.strLocalXMLParameterFileWithPath))
                {
                    // A non-FTP URI skips the upload and gives -2.
                    Uri servUri = new Uri(strTunelXMLParamFilePath);
                    if (servUri.Scheme != Uri.UriSchemeFtp)
                    {
                        nRetStatus = -2;
                    }
                    else
                    {
                        // Progress bar form set up
                        paramSaveForm = new OperationShowProgressForm();
                        // The form is configured before the worker starts so that the callback can
                        // close it at any time.
                        paramSaveForm.SetFormText("System parameter update is in progress.  Please wait.", "System Parameter Update");

                        paramSaveDelegate paramSaveDelMethod = new paramSaveDelegate(PutXMLParameterFileOnTunnel);
                        // The callback runs on the worker thread when the upload finishes. No
                        // state object is passed because the delegate is recovered from the
                        // AsyncResult.
                        IAsyncResult asyncResult = paramSaveDelMethod.BeginInvoke(m_hTunnel.strLocalXMLParameterFileWithPath, strTunelXMLParamFilePath, new AsyncCallback(FTPPutXMLFileCompletedCallback), null);

                        // Blocks until the callback closes the form. Disposing and clearing it
                        // afterwards means a later Execute call builds a fresh form.
                        paramSaveForm.ShowDialog();
                        paramSaveForm.Dispose();
                        paramSaveForm = null;

                        // Read after the dialog closes, when the callback has already stored the
                        // worker's result.
                        nRetStatus = m_nFTPPutCompleteStatus;
                    }
                }
                else
                {
                    AV6010Install.AV6010_ErrorMessageBox("Cannot (update) put XML file to tunnel, the local XML configuration file: " + m_hTunnel.strLocalXMLParameterFileWithPath + " does not exist.");
                    nRetStatus = -1;
                }
                // Success clears the flag; any failure keeps the document marked for a later save.
                if (nRetStatus == 0)
                {
                    m_hTunnel.m_bTunnelParamSaveRequired = false;
                }
                else
                {
                    m_hTunnel.m_bTunnelParamSaveRequired = true;
                }

                return nRetStatus;
            }

            /// <summary>
            /// Runs on the worker thread after the upload. It stores the result and closes the
            /// progress form on its own thread. An exception from the worker sets the status to -1
            /// and closes the form the same way.
            /// </summary>
            private void FTPPutXMLFileCompletedCallback(IAsyncResult ar)
            {
                try
                {
                    // retrieve the delegate
                    System.Runtime.Remoting.Messaging.AsyncResult result = (System.Runtime.Remoting.Messaging.AsyncResult)ar;
                    // BeginInvoke on a delegate returns an AsyncResult, which is how the original
                    // delegate is recovered for EndInvoke.
                    paramSaveDelegate del = (paramSaveDelegate)result.AsyncDelegate;

                    // This throws an execption if the delegate has one
                    int nRetStatus = del.EndInvoke(ar);

                    // Storing the status before closing the form makes sure Execute reads the
                    // final value once ShowDialog returns.
                    m_nFTPPutCompleteStatus = nRetStatus;

                    // The form belongs to the UI thread, so from the worker thread it is closed
                    // through Invoke.
                    if (paramSaveForm.InvokeRequired == true)
                    {
                        MethodInvoker methodInvokerDelegate = delegate() { paramSaveForm.Close(); };
                        paramSaveForm.Invoke(methodInvokerDelegate);
                    }
                    else
                    {
                        paramSaveForm.Close();
                    }
                }
                catch (Exception e)
                {
                    // The same close logic as above, so a failed upload never leaves the modal
                    // form blocking Execute.
                    m_nFTPPutCompleteStatus = -1;
                    if (paramSaveForm.InvokeRequired == true)
                    {
                        MethodInvoker methodInvokerDelegate = delegate() { paramSaveForm.Close(); };
                        paramSaveForm.Invoke(methodInvokerDelegate);
                    }
                    else
                    {
                        paramSaveForm.Close();
                    }
                    AV6010Install.AV6010_ErrorMessageBox("Caught execption during tunnel parameter save.  Cause: " + e.ToString());
                }
            }
        } // End Class SaveXMLParameterToTunnelCommand

        /// <summary>
        /// Outside simulation, it refuses to start while any camera has no assigned IP address and
        /// lists those cameras. Otherwise it disables the main form controls and opens the wizard
        /// without blocking. Controls are re-enabled only by the WizardClosed handler.
        /// </summary>
        public void AutoCalibrationWizardHandler(Object sender, EventArgs e)
        {
            if (AV6010Install.IsDesktopSimulationMode() == false)
            {
                string strErrMsg = string.Empty;
                foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
                {
                    TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                    if (hTunnelComponent.ComponentType == TunnelComponentType.Camera)
                    {
                        TunnelDevice hTunnelDevice = (TunnelDevice)hTunnelComponent;
                        if (hTunnelDevice.HasIPAddressBeenAssignedToDevice == false)
                        {
                            // Builds a comma-separated list of camera names, adding the separator
                            // only after the first name.
                            if (string.IsNullOrEmpty(strErrMsg) == false)
                            {
                                strErrMsg += ", ";
                            }
                            strErrMsg += hTunnelDevice.ComponentName;
                        }
                    }
                }
                if (string.IsNullOrEmpty(strErrMsg) == false)
                {
                    MainForm.addErrorMessage("Unable to perform Auto Calibration.  Heartbeat message not received from all cameras.");
                    strErrMsg = "A heartbeat message was not received from the following camera(s): " + strErrMsg + System.Environment.NewLine;
                    strErrMsg = strErrMsg + "Therefore, IP addresses have not been properly assigned and the tunnel cannot be calibrated." + System.Environment.NewLine;
                    strErrMsg = strErrMsg + "If these cameras exists in the system, then check that they are operational and that they are connected to the sync network." + System.Environment.NewLine;
                    strErrMsg = strErrMsg + "Otherwise, these camera should be removed from the system's XML configuration file.";

                    AV6010Install.AV6010_ErrorMessageBox(strErrMsg);
                    return;
                }
            }

            // The sender is cast to Button, so this handler must be wired only to button events.
            startWizardButton = (Button)sender;
            // Controls stay disabled after this method returns because the wizard is modeless;
            // re-enabling happens in the close handler.
            MainForm.EnableUIControls(false); //Disable buttons while running wizard


            ZALDETIA.AV6010.AutoCalibrateInstallWizard.AutoCalibrateWizard frmAutoCalibrateWizard = new ZALDETIA.AV6010.AutoCalibrateInstallWizard.AutoCalibrateWizard(MainForm, this);
            frmAutoCalibrateWizard.WizardClosed += new ZALDETIA.AV6010.AutoCalibrateInstallWizard.AutoCalibrateWizard.WizardClosedEventHandler(this.frmAutoCalibrateWizard_WizardClosed);
            // Show returns at once; the wizard's result arrives through WizardClosed.
            frmAutoCalibrateWizard.Show();
            frmAutoCalibrateWizard.Activate();
        }

        /// <summary>
        /// Logs the wizard outcome and re-enables the controls that AutoCalibrationWizardHandler
        /// disabled.
        /// </summary>
        private void frmAutoCalibrateWizard_WizardClosed(System.Object sender, WizardFormClosedEventArgs args)
        {
            if (args.m_bWizardFinished)
            {
                MainForm.addInfoMessage("Successful Auto Calibration.");
            }
            else
            {
                MainForm.addErrorMessage("Failed Auto Calibration.");
            }
            MainForm.EnableUIControls(true);
        }

        #endregion

        #region Verify Tunnel Calibration Wizard Methods

        /// <summary>
        /// Same pattern as the auto-calibration handler, but without the IP assignment precheck.
        /// </summary>
        public void VerifyWizardHandler(Object sender, EventArgs e)
        {
            startWizardButton = (Button)sender;
            MainForm.EnableUIControls(false);

            ZALDETIA.AV6010.VerifyTunnelCalibrationWizard.VerifyCalibrationWizard frmVerifyCalibrationWizard = new ZALDETIA.AV6010.VerifyTunnelCalibrationWizard.VerifyCalibrationWizard(MainForm, this);
            frmVerifyCalibrationWizard.WizardClosed += new ZALDETIA.AV6010.VerifyTunnelCalibrationWizard.VerifyCalibrationWizard.WizardClosedEventHandler(this.frmVerifyCalibrationWizard_WizardClosed);
            frmVerifyCalibrationWizard.Show();
            frmVerifyCalibrationWizard.Activate();
        }

        /// <summary>
        /// Re-enables controls whether verification finished or was cancelled.
        /// </summary>
        private void frmVerifyCalibrationWizard_WizardClosed(System.Object sender, WizardFormClosedEventArgs args)
        {
            if (args.m_bWizardFinished)
            {
                MainForm.addInfoMessage("Calibration Verified.");
            }
            else
            {
                MainForm.addWarningMessage("Verify Calibration Cancelled.");
            }
            MainForm.EnableUIControls(true);
        }
        #endregion

        #region Package Dimensioning Calibration Wizard methods

        /// <summary>
        /// Disables controls and opens the dimensioning wizard without blocking. Its close handler
        /// restores the controls.
        /// </summary>
        public void DimensioningWizardHandler(Object sender, EventArgs e)
        {
            startWizardButton = (Button)sender;
            MainForm.EnableUIControls(false);

            ZALDETIA.AV6010.PackageDimensioningWizard.DimensioningCalibrationWizard frmDimensioningCalibrationWizard 
                = new ZALDETIA.AV6010.PackageDimensioningWizard.DimensioningCalibrationWizard(MainForm, this);
            frmDimensioningCalibrationWizard.WizardClosed 
                += new ZALDETIA.AV6010.PackageDimensioningWizard.DimensioningCalibrationWizard.WizardClosedEventHandler(this.frmDimensioningCalibrationWizard_WizardClosed);

            frmDimensioningCalibrationWizard.Show();
            frmDimensioningCalibrationWizard.Activate();
        }

        /// <summary>
        /// Logs completion or cancellation and re-enables the main form controls.
        /// </summary>
        private void frmDimensioningCalibrationWizard_WizardClosed(System.Object sender, WizardFormClosedEventArgs args)
        {
            if (args.m_bWizardFinished)
            {
                MainForm.addInfoMessage("Package Dimensioning Calibration Completed.");
            }
            else
            {
                MainForm.addWarningMessage("Package Dimensioning Calibration Cancelled.");
            }
            MainForm.EnableUIControls(true);
        }
        #endregion

        /// <summary>
        /// Calls Shutdown on every camera and ranger. Other components are left alone, and 0 is
        /// returned in every case.
        /// </summary>
        public int Shutdown()
        {
            foreach (string strTunnelComponentKey in m_TunnelComponentCollection.Keys)
            {
                TunnelComponent hTunnelComponent = (TunnelComponent)m_TunnelComponentCollection[strTunnelComponentKey];
                if ((hTunnelComponent.ComponentType == TunnelComponentType.Camera) || (hTunnelComponent.ComponentType == TunnelComponentType.Ranger))
                {
                    TunnelDevice hTunnelDevice = (TunnelDevice)hTunnelComponent;
                    hTunnelDevice.Shutdown();
                }
            }
            return 0;
        }

        /// <summary>
        /// Searches the device table for the first device whose address matches and returns it
        /// through the ref parameter. On no match it returns false and sets the parameter to null.
        /// </summary>
        public bool GetTunnelDeviceFromIPAddress(string strIPAddr, ref TunnelDevice rTunnelDevice)
        {
            bool bRetStatus = false;
            rTunnelDevice = null;

            foreach (string strKey in m_TunnelDeviceCollection.Keys)
            {
                TunnelDevice hTunnelDevice = (TunnelDevice)m_TunnelDeviceCollection[strKey];
                // The match is delegated to each device rather than done as a key lookup, so the
                // device decides what counts as a match.
                if (hTunnelDevice.DoesIPAddressMatch(strIPAddr))
                {
                    rTunnelDevice = hTunnelDevice;
                    bRetStatus = true;
                    break;
                }
            }

            return bRetStatus;
        }
        #endregion
    }
}
