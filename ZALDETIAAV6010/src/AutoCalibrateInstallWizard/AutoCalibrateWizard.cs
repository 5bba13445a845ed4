/*
 * Drives a multi-page wizard that calibrates the mounting pose of every tunnel camera from two
 * boxes of known height passed along the conveyor. The user enters each box height. A
 * TunnelDataCaptureEx object then captures images and data asynchronously; in desktop simulation
 * mode, existing files are looked up instead. A timer cycles through the captured images for
 * review. A ComputeCameraPose run reads a parameter file written here and produces a results file,
 * which is parsed into AutoCalibrationResults, adjusted and shown per camera. Finish writes the
 * poses and the tachometer scale factor back into the tunnel and saves its XML parameters, while
 * page Show and Close events carry state between steps.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Xml;     //needed to use CLR XML library
using System.Collections;
using ZALDETIA.AV6010.InstallApp;
using ZALDETIA.AV6010.TunnelDataCapture;


namespace ZALDETIA.AV6010.AutoCalibrateInstallWizard
{
    public partial class AutoCalibrateWizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Signature of WizardClosed, raised from AutoCalibrateWizard_FormClosed to report whether
        /// the wizard ended through Finish.
        /// </summary>
        public delegate void WizardClosedEventHandler(object sender, WizardFormClosedEventArgs e);

        /// <summary>
        /// Holds one camera's block from the results file, filled by
        /// ReadAutoCalibCameraSpecificResults in the order name, location, camera pose, global
        /// pose, barcode count; both poses are stored already converted from inches to user units.
        /// </summary>
        private class AutoCalibrationCameraSpecificResults
        {
            public string m_strCameraName = string.Empty;
            public int m_nCameraLocation = 0;
            public int m_nNbrOfBarCodesFound = 0;
            public TunnelDevicePose m_CameraPose = new TunnelDevicePose();
            /// <summary>
            /// The global pose is the one adjusted in place on the user summary page and later
            /// written into the camera on Finish.
            /// </summary>
            public TunnelDevicePose m_GlobalPose = new TunnelDevicePose();
        }

        /// <summary>
        /// Header values of the results file as read by ReadAutoCalibResultsFile, plus every camera
        /// block keyed by camera name.
        /// </summary>
        private class AutoCalibrationResults
        {
            /// <summary>
            /// Zero is displayed as FAIL on the user summary page and any other value as PASS.
            /// </summary>
            public int m_nCalibStatus = 0;
            public int m_nExecutionTimeInMSec = 0;
            public double m_dErrorMeasure = 0.0;
            /// <summary>
            /// Shown to the user as counts per inch, and divided by the conveyor's nameplate
            /// resolution in counts per inch to give the tachometer scale factor.
            /// </summary>
            public double m_dTachResolutionInInches = 0.0;
            /// <summary>
            /// Number of camera blocks ReadAutoCalibResultsFile tries to read after the header; a
            /// file that ends sooner just yields fewer entries.
            /// </summary>
            public int m_nNbrOfCameras = 0;
            /// <summary>
            /// Keyed by the trimmed camera name from the file; a repeated name makes the reader
            /// stop with status -45.
            /// </summary>
            public Hashtable m_CameraResultsCollection = new Hashtable();
        }

        /// <summary>
        /// Local data directory with a trailing backslash; every image, parameter and results file
        /// path is built by appending a bare file name to it through ImageDirectoryPathName.
        /// </summary>
        private string m_strImageSaveDirPath = string.Empty;

        /// <summary>
        /// Bare image file names for each box, filled when a capture status page closes and cycled
        /// through by m_ctlImageDisplayTimer_Tick.
        /// </summary>
        StringCollection m_FileNamesOfFirstBoxImages = new StringCollection();
        StringCollection m_FileNamesOfSecondBoxImages = new StringCollection();
        /// <summary>
        /// Maps camera name to CameraSummaryTabPage; Hashtable.Add throws if two cameras share a
        /// component name.
        /// </summary>
        Hashtable cameraTabPagesCollection = new Hashtable();

        /// <summary>
        /// Timeout written into the parameter file and also the full scale of the pose progress
        /// bar: 270000 ms is 4.5 minutes, so 27000 ms elapsed reads as 10 percent.
        /// </summary>
        private const int ComputationTimeOutInMSec = 270000;

        /// <summary>
        /// Defaults shown when the box pages open; the box page Close handlers overwrite them only
        /// with validated values between 2 and 32 inches.
        /// </summary>
        private double m_dCalibBox1HeightInInches = 8.0; // first calibration box height, inches
        private double m_dCalibBox2HeightInInches = 12.0; // second calibration box height, inches

        /// <summary>
        /// True while the picture pages auto-advance; the timer keeps ticking when false but leaves
        /// the current image in place.
        /// </summary>
        private bool m_bBoxImageDisplayPlayEnabled = true;

        private AV6010Install m_hMainForm = null;
        private Tunnel m_hTunnel = null;
        private Ranger m_hRanger = null;
        private Conveyor m_hConveyor = null;

        public event WizardClosedEventHandler WizardClosed;
        /// <summary>
        /// Set true by the wizard's Finished event and reset to false on a cancel that is not
        /// intercepted; reported to WizardClosed listeners when the form closes.
        /// </summary>
        private bool m_bWizardClosedFromFinished = false;

        // tunnel data capture related work variables
        private TunnelDataCaptureEx m_tunnelDataCapture = null;
        /// <summary>
        /// Identifies the running capture so CancelAsync can target it, and gets a new Guid for
        /// each capture start. The m_tunnelDataCapture field above is non-null only between
        /// StartBoxCaptureStatusWizPg and FinishedWithBoxCaptureStatusWizPg, and the cancel and
        /// close handlers use that to decide whether to block.
        /// </summary>
        private Guid asyncOperationTaskID = Guid.Empty;
        /// <summary>
        /// Position of the next image to show in the current box's file name list; reset to 0
        /// whenever a capture finishes.
        /// </summary>
        private int m_nImageFilenameIndex = 0;
        private string m_strParameterFileName = string.Empty;
        private string m_strParameterFileNameWithPath = string.Empty;
        private string m_strAutoCalResultsFileName = string.Empty;
        /// <summary>
        /// Set only by the user summary page: true when the results file parsed and every tunnel
        /// camera had a result. It gates both leaving that page forward and saving XML on Finish.
        /// </summary>
        private bool m_bAutoCalUtilityDataValid = false;
        /// <summary>
        /// Replaced with a fresh object on each results file read, so the in-place pose adjustments
        /// made on the summary page apply once per read and never compound across visits.
        /// </summary>
        private AutoCalibrationResults m_AutoCalibrationResults = null;

        // Compute Camera Pose related work variables
        DateTime m_PoseCalculationStartTime = DateTime.Now;
        /// <summary>
        /// Identifies the pose computation started on the compute pose page;
        /// m_PoseCalculationStartTime above is reset at the same moment and feeds the progress
        /// timer.
        /// </summary>
        Guid asyncComputeCameraPoseOperationTaskID = Guid.Empty;
        /// <summary>
        /// Non-null from the start of a pose computation until ComputePoseCompleted; while it is
        /// set, cancel and close requests on the compute page are refused.
        /// </summary>
        ComputeCameraPose m_hComputeCameraPose = null;

        /// <summary>
        /// Ranger and conveyor handles are taken from the tunnel before the designer controls are
        /// built, and are reused for the whole wizard run. Summary tabs are created last because
        /// they need summaryTabCtrl from InitializeComponent.
        /// </summary>
        public AutoCalibrateWizard(AV6010Install hMainForm, Tunnel hTunnel)
        {
            m_hMainForm = hMainForm;
            m_hTunnel = hTunnel;
            m_hRanger = m_hTunnel.getRanger;
            m_hConveyor = m_hTunnel.getConveyor;
            InitializeComponent();

            m_bAutoCalUtilityDataValid = false;

            // The ranger's tunnel local data directory plus a backslash; capture images, the
            // parameter file and the results file all live there.
            m_strImageSaveDirPath = m_hRanger.Tunnel.LocalDataFileDirectoryPath + "\\";
            m_strParameterFileName = "AutoCalibInputParams.txt";
            // Must follow the assignment above, because ImageDirectoryPathName returns
            // m_strImageSaveDirPath; in the other order the path would lack its directory.
            m_strParameterFileNameWithPath = ImageDirectoryPathName + m_strParameterFileName;
            m_strAutoCalResultsFileName = "AutoCalibResults.txt";

            m_FileNamesOfFirstBoxImages.Clear();
            m_FileNamesOfSecondBoxImages.Clear();
           
            // register for wizard cancel event
            wizard1.CloseFromCancel +=new CancelEventHandler(wizard1_CloseFromCancel);
            // Both wizard-level handlers are registered here rather than in the designer code, and
            // removed again in Dispose.
            wizard1.CloseFromFinished += new Gui.Wizard.Wizard.FinishedEventHandler(wizard1_CloseFromFinished);

            // populate dynamic text strings of the wizard pages
            lblFirstBoxInstructions.Text = "1) Turn the conveyor system on." + Environment.NewLine;
            lblFirstBoxInstructions.Text += "2) Enter the height of the first calibration box." + Environment.NewLine;
            lblFirstBoxInstructions.Text += "3) When the first box is ready to be placed onto the conveyor, select 'Next' and then place the box on the conveyor.";

            lblSecondBoxInstructions.Text = "1) Enter the height of the second calibration box." + Environment.NewLine;
            lblSecondBoxInstructions.Text += "2) With the conveyor system on and the second box ready to be placed onto the conveyor, select 'Next' and then place the box on the conveyor.";

            lblComputePoseInstructions.Text = "1) Wait for the camera pose computations to finish.";
            lblComputePoseInstructions.Text += Environment.NewLine;
            lblComputePoseInstructions.Text += "When they have finished a message will appear beneath the progress indicator.";
            lblComputePoseInstructions.Text += Environment.NewLine;
            lblComputePoseInstructions.Text += "2) Then select 'Next'.";

            lblFinishPgInstructions.Text = "'Finish' button will save calibration results in Tunnel and update camera." + Environment.NewLine + Environment.NewLine;
            lblFinishPgInstructions.Text += "'Cancel' button will discard calibration changes.";

            // Unit labels and the summary column headers follow the tunnel's current user units,
            // the same units the box height text is parsed in.
            lblCalibBox1Units.Text = Tunnel.GetUserUnitsString();
            lblCalibBox2Units.Text = Tunnel.GetUserUnitsString();

            userSummaryListView.Columns[1].Text = "X Pose (" + Tunnel.GetUserUnitsString() + ")";
            userSummaryListView.Columns[2].Text = "Z Pose (" + Tunnel.GetUserUnitsString() + ")";
            userSummaryListView.Columns[3].Text = "Read Angle (degrees)";

            // Needs summaryTabCtrl, so it must come after InitializeComponent.
            CreateAndAddCameraSummaryTabs();

        }

        private void wizard1_Load(object sender, EventArgs e)
        {
            CenterToScreen();
        }

        private AV6010Install MainForm { get { return m_hMainForm; } }

        public Ranger getRanger
        { 
            get { return m_hRanger; } 
        }

        public Conveyor getConveyor
        { 
            get { return m_hConveyor; } 
        }

        /// <summary>
        /// Builds one TabPage hosting an AutoCalCameraSummaryCtrl for a single camera; the
        /// constructor only builds the page, and AddCameraTabPage must be called to place it in the
        /// tab control.
        /// </summary>
        public class CameraSummaryTabPage
        {
            private TabPage m_ctlCameraTabPage;
            private AutoCalCameraSummaryCtrl m_UserControl;
            private AutoCalibrateWizard m_hParentForm;
            private Camera m_hCamera;
            private TabControl m_hTabControl;

            public CameraSummaryTabPage(AutoCalibrateWizard parentForm, TabControl tabControl, Camera hCamera)
            {
                m_hParentForm = parentForm;
                m_hCamera = hCamera;
                m_hTabControl = tabControl;
                InitializeComponent();
            }

            /// <summary>
            /// The tab name is the camera's component name prefixed with tabPage, the tab text is
            /// the component name itself, and the page docks to fill the tab control.
            /// </summary>
            private void InitializeComponent()
            {
                m_UserControl = new AutoCalCameraSummaryCtrl(m_hCamera);
                m_ctlCameraTabPage = new TabPage();
                m_ctlCameraTabPage.SuspendLayout();
                // 
                // m_ctlCameraTabPage
                // 
                m_ctlCameraTabPage.Controls.Add(this.m_UserControl);
                m_ctlCameraTabPage.Location = new System.Drawing.Point(4, 28);
                m_ctlCameraTabPage.Name = "tabPage" + m_hCamera.ComponentName;
                m_ctlCameraTabPage.Padding = new System.Windows.Forms.Padding(3);
                m_ctlCameraTabPage.Size = new System.Drawing.Size(720, 413);
                m_ctlCameraTabPage.TabIndex = 0;
                m_ctlCameraTabPage.Text = m_hCamera.ComponentName;
                m_ctlCameraTabPage.UseVisualStyleBackColor = true;
                m_ctlCameraTabPage.Dock = DockStyle.Fill;
                m_ctlCameraTabPage.ResumeLayout(false);
            }

            /// <summary>
            /// Each call appends the page, bumps the tab control's TabIndex by one and reselects
            /// the first tab, so after all cameras are added the designer's Conveyor tab stays
            /// selected.
            /// </summary>
            public void AddCameraTabPage()
            {
                //suppress TabControl layout events (needed by .Net to keep control focus)
                m_hTabControl.SuspendLayout();
                m_hTabControl.Controls.Add(this.m_ctlCameraTabPage);
                m_hTabControl.TabIndex += 1;
                m_hTabControl.SelectedIndex = 0;
                m_hTabControl.ResumeLayout(false);
            }

        }

        /// <summary>
        /// Walks every tunnel component in the collection's key order and adds a summary tab for
        /// each camera; the return value is always 0.
        /// </summary>
        private int CreateAndAddCameraSummaryTabs()
        {
            //---build custom tab pages for each camera
            foreach (string strKey in m_hRanger.Tunnel.TunnelComponentCollection.Keys)
            {
                //----if the TunnelComponent is a Camera, create and add it's corresponding TabPage
                TunnelComponent aTunnelComponent = (TunnelComponent)m_hRanger.Tunnel.TunnelComponentCollection[strKey];
                if (aTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera theCamera = (Camera)aTunnelComponent;
                    CameraSummaryTabPage summaryTabPage = new CameraSummaryTabPage(this, this.summaryTabCtrl, theCamera);
                    cameraTabPagesCollection.Add(theCamera.ComponentName, summaryTabPage);
                    summaryTabPage.AddCameraTabPage();
                }
            }
            return 0;
        }

        /// <summary>
        /// Runs on Finish; AutoCalibrateWizard_FormClosed later passes this flag to WizardClosed.
        /// </summary>
        private void wizard1_CloseFromFinished(object sender, EventArgs e)
        {
            m_bWizardClosedFromFinished = true;
        }

        /// <summary>
        /// Turns a cancel request into an abort of the running step instead of a close. On a
        /// capture status page with a capture alive, the request is refused and CancelAsync is
        /// sent; the capture's completion handler then moves the wizard back. On the compute pose
        /// page with a computation alive, the request is refused and
        /// CancelComputeCameraPoseOperation is called. Otherwise the cancel proceeds and the
        /// finished flag is cleared.
        /// </summary>
        private void wizard1_CloseFromCancel(object sender, CancelEventArgs e)
        {
            Gui.Wizard.Wizard aWiz = sender as Gui.Wizard.Wizard;

            if ((aWiz != null) && (m_tunnelDataCapture != null))
            {
                if ((aWiz.Page == this.boxCaptureStatusWizPg) || (aWiz.Page == this.secondBoxCaptureStatusWizPg))
                {
                    e.Cancel = true;
                    m_tunnelDataCapture.CancelAsync(asyncOperationTaskID);
                    return;
                }
            }

            if ((aWiz != null) && (m_hComputeCameraPose != null) &&
                (aWiz.Page == this.computePoseWizPg))
            {
                e.Cancel = true;
                CancelComputeCameraPoseOperation();
                return;
            }

            m_bWizardClosedFromFinished = false;
        }

        /// <summary>
        /// Refuses any form close while a capture or pose computation object exists on its page;
        /// otherwise stops image cycling and releases both viewers' images before the form goes
        /// away.
        /// </summary>
        private void AutoCalibrateWizard_FormClosing(object sender, FormClosingEventArgs e)
        {
            // if the wizard is tunnel capture status page, then any form close sequence is destructive and needs to be cancelled
            if ((wizard1 != null) && (m_tunnelDataCapture != null))
            {
                if ((wizard1.Page == this.boxCaptureStatusWizPg) || (wizard1.Page == this.secondBoxCaptureStatusWizPg))
                {
                    e.Cancel = true;
                    return;
                }
            }

            if ((wizard1 != null) && (m_hComputeCameraPose != null) && 
                (wizard1.Page == this.computePoseWizPg))
            {
                e.Cancel = true;
                return;
            }

            // Stopping the timer first means no further tick loads a new image after the viewers
            // release theirs.
            m_ctlImageDisplayTimer.Stop();
            ctlFirstBoxImageViewer.ReleaseImage();
            ctlSecondBoxImageViewer.ReleaseImage();
        }

        /// <summary>
        /// Listeners receive m_bWizardClosedFromFinished, which is true when the Finished event
        /// fired.
        /// </summary>
        private void AutoCalibrateWizard_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (WizardClosed != null)
            {
                WizardFormClosedEventArgs args = new WizardFormClosedEventArgs();
                args.m_bWizardFinished = m_bWizardClosedFromFinished;
                WizardClosed(this, args);
            }
        }

        /// <summary>
        /// Completion callback of the asynchronous capture. Cancellation or a non-zero status moves
        /// the wizard back, and success moves it forward. Either move fires the capture page's
        /// Close handler, which calls FinishedWithBoxCaptureStatusWizPg to unsubscribe and collect
        /// file names.
        /// </summary>
        private void TunnelDataCaptureCompleted(object sender, TunnelDataCaptureEx.TunnelDataCaptureCompleteEventArgs arg)
        {
            if (arg.Cancelled || arg.Status != 0)
            {
                // if TunnelDataCaptureSuccess is false, double check the tunnel status, and if still false, re-display Start page (back/next from cancel/error)
                if (m_tunnelDataCapture.TunnelDataCaptureSuccess == false)
                {
                    // When the capture object reports failure, error lines are pulled from
                    // GetErrorStatus and appended until TunnelDataCaptureSuccess reports true,
                    // then shown in one message box.
                    string errorMessage = "Error.  Unable to capture images and data for calibration box." + Environment.NewLine + Environment.NewLine;
                    string lineMessage = string.Empty;
                    while (m_tunnelDataCapture.TunnelDataCaptureSuccess == false)
                    {
                        m_tunnelDataCapture.GetErrorStatus(out lineMessage);
                        errorMessage += lineMessage;
                        errorMessage += Environment.NewLine;
                    }

                    AV6010Install.AV6010_ErrorMessageBox(errorMessage);
                }
                else 
                {
                    // Reached when the capture object reports success: a cancel with status 0
                    // shows nothing, while a non-zero status shows the completion message.
                    if (arg.Status != 0)
                    {
                        AV6010Install.AV6010_ErrorMessageBox("Unable to capture and save image data from camera(s)." + Environment.NewLine + arg.CompletionMessage);
                    }
                }                
                // Back from a capture status page lands on the matching box height page, where
                // Next starts a new capture.
                wizard1.Back();
            }
            else
            {
                wizard1.Next();
            }
        }

        /// <summary>
        /// Progress callback. The percentage is clamped to the first capture bar's Minimum and
        /// Maximum and written to that bar unconditionally; then the status text and bar of
        /// whichever capture page is current are updated. With the default 0 to 100 range, a report
        /// of 120 becomes 100.
        /// </summary>
        private void TunnelProgressChange(TunnelDataCaptureEx.TunnelDataProgressEventArgs arg)
        {            
            int percentage = arg.ProgressPercentage;

            if (percentage > this.captureProgressBar.Maximum)
            {
                percentage = captureProgressBar.Maximum;
            }

            if (percentage < captureProgressBar.Minimum)
            {
                percentage = captureProgressBar.Minimum;
            }

            captureProgressBar.Value = percentage;
            
            // write correct status to status text string and progress bar
            if (wizard1.Page == boxCaptureStatusWizPg)
            {
                lblStatus.Text = arg.ProgressMessage;
                captureProgressBar.Value = percentage;
            }
            else
            {
                lblSecondBoxCaptureStatus.Text = arg.ProgressMessage;
                secondBoxCaptureProgressBar.Value = percentage;
            }
        }

        /// <summary>
        /// Starts the asynchronous capture for one box from the status page's ShowFromNext. In
        /// desktop simulation mode it moves straight to the next page, and the status page's
        /// CloseFromNext then runs the simulated file lookup.
        /// </summary>
        private int StartBoxCaptureStatusWizPg(TunnelDataCaptureEx.eBoxType boxType)
        {
            if (AV6010Install.IsDesktopSimulationMode())
            {
                wizard1.Next();
                return 0;
            }
            // entry from first box wizard page Next button
            wizard1.NextEnabled = false;
            // Navigation stays disabled until FinishedWithBoxCaptureStatusWizPg re-enables it
            // after the capture completes.
            wizard1.BackEnabled = false;

            if (boxType == TunnelDataCaptureEx.eBoxType.FirstCalibrationBox)
            {
                lblStatus.Text = "Waiting for devices to begin sending data.";
                captureProgressBar.Value = 0;
            }
            else
            {
                lblSecondBoxCaptureStatus.Text = "Waiting for devices to begin sending data.";
                secondBoxCaptureProgressBar.Value = 0;
            }

            // The capture object gets the tunnel, the ranger and the directory its images are
            // written to, which is the same directory the picture pages read from.
            TunnelDataCaptureEx.TunnelDataCaptureInputParams tunnelDataCaptureInputParams = new TunnelDataCaptureEx.TunnelDataCaptureInputParams();

            tunnelDataCaptureInputParams.m_hTunnel = m_hTunnel;                   //Tunnel object, passed in constructor
            tunnelDataCaptureInputParams.m_hRanger = this.getRanger;                    //Ranger object, passed in constructor
            tunnelDataCaptureInputParams.m_strImageDirectoryPath = this.ImageDirectoryPathName;

            // A new capture object is created for every start, so each run has its own event
            // subscriptions.
            m_tunnelDataCapture = new TunnelDataCaptureEx(tunnelDataCaptureInputParams);
            m_tunnelDataCapture.TunnelDataCaptureCompleted += new TunnelDataCaptureEx.TunnelDataCaputeCompletedEventHandler(this.TunnelDataCaptureCompleted);
            m_tunnelDataCapture.TunnelDataCaptureProgressChange +=new TunnelDataCaptureEx.TunnelDataCaptureProgressChangeEventHandler(TunnelProgressChange);
           
            // The task ID is kept so wizard1_CloseFromCancel can cancel exactly this run.
            asyncOperationTaskID = System.Guid.NewGuid();
            // Passes the main form's tunnel camera count and the box type; results come back
            // through the two handlers subscribed above.
            m_tunnelDataCapture.CaptureTunnelDataAsync(m_hMainForm.Tunnel.NbrOfCamerasInTunnel, boxType, asyncOperationTaskID);

            return 0;
        }

        /// <summary>
        /// Called from both Close handlers of each capture status page while wizard1.Page is still
        /// that page, which is how the code tells the first box from the second. In normal mode it
        /// unsubscribes, takes the capture's file name list for the current box, drops the capture
        /// object so cancel and close are no longer blocked, and re-enables navigation. In
        /// simulation mode it instead finds the expected image for each camera on disk.
        /// </summary>
        private void FinishedWithBoxCaptureStatusWizPg()
        {
            if (AV6010Install.IsDesktopSimulationMode() == false)
            {
                // unsubscribe to events
                m_tunnelDataCapture.TunnelDataCaptureCompleted -= new TunnelDataCaptureEx.TunnelDataCaputeCompletedEventHandler(this.TunnelDataCaptureCompleted);
                m_tunnelDataCapture.TunnelDataCaptureProgressChange -= new TunnelDataCaptureEx.TunnelDataCaptureProgressChangeEventHandler(TunnelProgressChange);

                // transfer FileNameCollection of images and start the background image 
                // display window and start the image scanning process..
                if (wizard1.Page == boxCaptureStatusWizPg)
                {
                    // Only the current box's list is replaced; a list from the other box's earlier
                    // capture is kept.
                    m_FileNamesOfFirstBoxImages = m_tunnelDataCapture.FirstBoxImageFileNameCollection;

                }
                else
                {
                    m_FileNamesOfSecondBoxImages = m_tunnelDataCapture.SecondBoxImageFileNameCollection;

                }
                // Restarts cycling at the first image and enables the timer; a tick while a
                // picture page is not current stops the timer without restarting it.
                m_nImageFilenameIndex = 0;
                m_ctlImageDisplayTimer.Enabled = true;

                //release object reference
                m_tunnelDataCapture = null;

                // re-enable the Back/Next navigation buttons
                wizard1.NextEnabled = true;
                wizard1.BackEnabled = true;
            }
            else
            {
                // Simulation mode: both lists are emptied, and for each camera a file named after
                // the camera plus First or Second plus Box.bmp must exist exactly once in the
                // local data directory. For a camera named C1 on the first box the name is
                // C1FirstBox.bmp.
                bool bReachedFailure = false;

                m_FileNamesOfFirstBoxImages.Clear();
                m_FileNamesOfSecondBoxImages.Clear();
                try
                {
                    DirectoryInfo hLocalDataDirectory = new DirectoryInfo(m_hTunnel.LocalDataFileDirectoryPath);
                    foreach (string strCompId in m_hTunnel.TunnelComponentCollection.Keys)
                    {
                        TunnelComponent aTC = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strCompId];
                        if (aTC.ComponentType == TunnelComponentType.Camera)
                        {
                            Camera aCam = (Camera)aTC;
                            string strFileName = aCam.ComponentName + ((wizard1.Page == boxCaptureStatusWizPg) ? "First" : "Second") + "Box.bmp";
                            FileInfo[] arrInfoItem = hLocalDataDirectory.GetFiles(strFileName);
                            // Each found name goes into the box list and into the camera's
                            // calibration file slot, index 0 for the first box and 1 for the
                            // second, which WriteAutoCalibInputParameterFile later reads.
                            if (arrInfoItem.Length == 1)
                            {
                                string strFoundFileName = Path.GetFileName(arrInfoItem[0].FullName);
                                if (wizard1.Page == boxCaptureStatusWizPg)
                                {
                                    m_FileNamesOfFirstBoxImages.Add(strFoundFileName);
                                    aCam.m_arrAutoCalibrationDataFilenames[0] = strFoundFileName;
                                }
                                else
                                {
                                    m_FileNamesOfSecondBoxImages.Add(strFoundFileName);
                                    aCam.m_arrAutoCalibrationDataFilenames[1] = strFoundFileName;
                                }
                            }
                            else
                            {
                                // A missing file reports an error but the loop continues, so every
                                // camera without its image is reported.
                                bReachedFailure = true;
                                AV6010Install.AV6010_ErrorMessageBox("No files exist matching the name '" + strFileName + "' in data directory '" + m_hTunnel.LocalDataFileDirectoryPath + "'.");
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    bReachedFailure = true;
                    AV6010Install.AV6010_ErrorMessageBox("Exception in simulation of data capture." + Environment.NewLine + ex.ToString());
                }
                // Ranger profile log names are set only when every camera image was found, using
                // the same slot layout as the cameras.
                if (bReachedFailure == false)
                {
                    if (wizard1.Page == boxCaptureStatusWizPg)
                    {
                        m_hRanger.m_arrAutoCalibrationDataFilenames[0] = "RangerFirstBoxProfile.log";
                    }
                    else
                    {
                        m_hRanger.m_arrAutoCalibrationDataFilenames[1] = "RangerSecondBoxProfile.log";
                    }
                    m_nImageFilenameIndex = 0;
                    m_ctlImageDisplayTimer.Enabled = true;
                }
                else
                {
                    // Any failure leaves both lists empty and the timer off, so the picture page
                    // shows nothing.
                    m_FileNamesOfFirstBoxImages.Clear();
                    m_FileNamesOfSecondBoxImages.Clear();
                    m_ctlImageDisplayTimer.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Shows the next image of the current box on every tick. The timer is stopped on entry and
        /// restarted only when a picture page is current, so ticks end on their own once the wizard
        /// leaves those pages. The interval is reset to 2000 ms here after the 10 ms kick used when
        /// a page opens or Resume is pressed.
        /// </summary>
        private void m_ctlImageDisplayTimer_Tick(object sender, EventArgs e)
        {
            string strFilename = string.Empty;
            int nNbrOfImageFilenames = 0;
            // disable the timer while the display operation is taking place..
            m_ctlImageDisplayTimer.Stop();
            m_ctlImageDisplayTimer.Interval = 2000;     // change the interval back to 2 seconds.

            if (wizard1.Page == AutoCalibFirstBoxPicturesWizPg)
            {
                nNbrOfImageFilenames = m_FileNamesOfFirstBoxImages.Count;
                
                if ((nNbrOfImageFilenames != 0) && (m_bBoxImageDisplayPlayEnabled == true))
                {
                    string strErrorMessage = string.Empty;
                    // The index wraps after the last name; with three images the order is 0, 1, 2,
                    // 0.
                    strFilename = m_FileNamesOfFirstBoxImages[m_nImageFilenameIndex];

                    m_nImageFilenameIndex++;
                    if (m_nImageFilenameIndex >= nNbrOfImageFilenames)
                    {
                        m_nImageFilenameIndex = 0;
                    }
                    
                    try
                    {
                        // The path is the image directory plus the bare name. Load errors are
                        // reported, but the timer still restarts, so the same file is tried again
                        // on the next pass of the cycle.
                        ctlFirstBoxImageViewer.SetImage(ImageDirectoryPathName + strFilename);
                        // Reasserts play mode so the viewer stays non-interactive and the buttons
                        // match after each new image.
                        SetImagePlayMode(true);
                    }
                    catch (FileNotFoundException)
                    {
                        strErrorMessage = String.Format("Error: Could not find or open the file '{0}'.  Check that file exists.", strFilename);
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMessage);
                    }
                    catch (OutOfMemoryException)
                    {
                        strErrorMessage = String.Format("Error: Invalid or unsupported image data format detected in file '{0}'.", strFilename);
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMessage);
                    }
                    catch (Exception ex)
                    {
                        strErrorMessage = String.Format("Error: Unable to open image file '{0}'.{1}Exception caught: '{2}'.", strFilename, Environment.NewLine, ex.ToString());
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMessage);
                    }
                }
                m_ctlImageDisplayTimer.Start();
            }
            else if (wizard1.Page == AutoCalibSecondBoxPicturesWizPg)
            {
                nNbrOfImageFilenames = m_FileNamesOfSecondBoxImages.Count;
                
                if ((nNbrOfImageFilenames != 0) && (m_bBoxImageDisplayPlayEnabled == true))
                {
                    string strErrorMessage = string.Empty;
                    // Same cycle as the first box branch, using the second box list and viewer;
                    // both branches share m_nImageFilenameIndex.
                    strFilename = m_FileNamesOfSecondBoxImages[m_nImageFilenameIndex];

                    m_nImageFilenameIndex++;
                    if (m_nImageFilenameIndex >= nNbrOfImageFilenames)
                    {
                        m_nImageFilenameIndex = 0;
                    }

                    try
                    {
                        ctlSecondBoxImageViewer.SetImage(ImageDirectoryPathName + strFilename);
                        SetImagePlayMode(true);
                    }
                    catch (FileNotFoundException)
                    {
                        strErrorMessage = String.Format("Error: Could not find or open the file '{0}'.  Check that file exists.", strFilename);
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMessage);
                    }
                    catch (OutOfMemoryException)
                    {
                        strErrorMessage = String.Format("Error: Invalid or unsupported image data format detected in file '{0}'.", strFilename);
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMessage);
                    }
                    catch (Exception ex)
                    {
                        strErrorMessage = String.Format("Error: Unable to open image file '{0}'.{1}Exception caught: '{2}'.", strFilename, Environment.NewLine, ex.ToString());
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMessage);
                    }
                }
                m_ctlImageDisplayTimer.Start();
            }
        }

        /// <summary>
        /// note: enabling the Play mode dis-abled user interaction with the image viewer window.
        ///       disabling the Play mode re-enables user interactions and disable play from
        ///       happening.
        /// </summary>
        /// <param name="bEnableImageDisplayPlayMode"></param>
        /// <returns></returns>
        private bool SetImagePlayMode(bool bEnableImageDisplayPlayMode)
        {
            // Returns the previous mode. Only the viewer and buttons of the current picture page
            // change, so on any other page this just sets the flag.
            bool bOldPlayMode = m_bBoxImageDisplayPlayEnabled;
            m_bBoxImageDisplayPlayEnabled = bEnableImageDisplayPlayMode;
            // Play disables interaction with the viewer and leaves only Pause clickable.
            if (m_bBoxImageDisplayPlayEnabled == true)
            {
                if (wizard1.Page == AutoCalibFirstBoxPicturesWizPg)
                {
                    ctlFirstBoxImageViewer.EnableUserInterAction(false);
                    btnFirstBoxImagesPlay.Enabled = false;
                    btnFirstBoxImagesPause.Enabled = true;
                }
                else if (wizard1.Page == AutoCalibSecondBoxPicturesWizPg)
                {
                    ctlSecondBoxImageViewer.EnableUserInterAction(false);
                    btnSecondBoxImagesPlay.Enabled = false;
                    btnSecondBoxImagesPause.Enabled = true;
                }
            }
            else
            {
                // Pause fits the current image to the viewer before handing control to the user,
                // and leaves only Resume clickable.
                if (wizard1.Page == AutoCalibFirstBoxPicturesWizPg)
                {
                    ctlFirstBoxImageViewer.FitImageToScreen();
                    ctlFirstBoxImageViewer.EnableUserInterAction(true);
                    btnFirstBoxImagesPlay.Enabled = true;
                    btnFirstBoxImagesPause.Enabled = false;
                }
                else if (wizard1.Page == AutoCalibSecondBoxPicturesWizPg)
                {
                    ctlSecondBoxImageViewer.FitImageToScreen();
                    ctlSecondBoxImageViewer.EnableUserInterAction(true);
                    btnSecondBoxImagesPlay.Enabled = true;
                    btnSecondBoxImagesPause.Enabled = false;
                }
            }
            return bOldPlayMode;
        }

        /// <summary>
        /// Returns the directory with its trailing backslash; callers append bare file names.
        /// </summary>
        public string ImageDirectoryPathName
        {
            get { return m_strImageSaveDirPath; }
        }

        /// <summary>
        /// Builds the text file read by the pose computation and writes it to
        /// m_strParameterFileNameWithPath, returning 0, or -1 if the write throws. The layout is
        /// image directory, results file name, timeout, camera count and ranger count. These are
        /// followed by the conveyor, ranger and per-camera setup blocks, then the literal 2 and one
        /// section per box.
        /// </summary>
        private int WriteAutoCalibInputParameterFile()
        {
            int nStatus = 0;
            string strParameterData = string.Empty;
            string strCompData = string.Empty;
            
            strParameterData += ImageDirectoryPathName;
            strParameterData += Environment.NewLine;
            strParameterData += m_strAutoCalResultsFileName;
            strParameterData += Environment.NewLine;
            strParameterData += ComputationTimeOutInMSec.ToString();
            strParameterData += Environment.NewLine;
            strParameterData += m_hTunnel.NbrOfCamerasInTunnel.ToString();
            strParameterData += Environment.NewLine;
            strParameterData += m_hTunnel.NbrOfRangersInTunnel.ToString();
            strParameterData += Environment.NewLine;

            strCompData = m_hConveyor.WriteAutoCalSetupParameters();
            strParameterData += (strCompData);

            strCompData = m_hRanger.WriteAutoCalSetupParameters();
            strParameterData += (strCompData);

            // Camera blocks are written in the key order of the component collection, and the two
            // file name loops below use the same order.
            foreach (string strKey in m_hTunnel.TunnelComponentCollection.Keys)
            {
                TunnelComponent aTunnelComponent = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strKey];
                if (aTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera aCamera = (Camera)aTunnelComponent;
                    strCompData = aCamera.WriteAutoCalSetupParameters();
                    strParameterData += (strCompData);
                }
            }
            // Each box section is a line with three copies of the box height to two decimals, then
            // the ranger data file name for that box, then one data file name per camera from the
            // matching slot. For an 8 inch box the height line is 8.00, 8.00, 8.00.
            strParameterData += "2";
            strParameterData += Environment.NewLine;
            strParameterData += string.Format("{0:F2}, {1:F2}, {2:F2}", m_dCalibBox1HeightInInches, m_dCalibBox1HeightInInches, m_dCalibBox1HeightInInches);
            strParameterData += Environment.NewLine;
            strParameterData += (m_hRanger.m_arrAutoCalibrationDataFilenames[0]);
            strParameterData += Environment.NewLine;
            
            foreach (string strKey in m_hTunnel.TunnelComponentCollection.Keys)
            {
                TunnelComponent aTunnelComponent = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strKey];
                if (aTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera aCamera = (Camera)aTunnelComponent;
                    strCompData = aCamera.m_arrAutoCalibrationDataFilenames[0];
                    strParameterData += (strCompData);
                    strParameterData += Environment.NewLine;
                }
            }

            // The second box section uses slot 1 of the ranger and camera file name arrays.
            strParameterData += string.Format("{0:F2}, {1:F2}, {2:F2}", m_dCalibBox2HeightInInches, m_dCalibBox2HeightInInches, m_dCalibBox2HeightInInches);
            strParameterData += Environment.NewLine;
            strParameterData += (m_hRanger.m_arrAutoCalibrationDataFilenames[1]);
            strParameterData += Environment.NewLine;

            foreach (string strKey in m_hTunnel.TunnelComponentCollection.Keys)
            {
                TunnelComponent aTunnelComponent = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strKey];
                if (aTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera aCamera = (Camera)aTunnelComponent;
                    strCompData = aCamera.m_arrAutoCalibrationDataFilenames[1];
                    strParameterData += (strCompData);
                    strParameterData += Environment.NewLine;
                }
            }

            // The writer is closed in finally, so the file is released even when WriteLine throws.
            StreamWriter sw = null;
            
            try
            { 
                //save ASCII parameter file 
                sw = new StreamWriter(m_strParameterFileNameWithPath);
                sw.WriteLine(strParameterData);
            }
            catch (SystemException ex)
            {
                AV6010Install.AV6010_MessageBox("Unable to write image parameter data used in calibration to file '" + m_strParameterFileNameWithPath + "'." +
                    Environment.NewLine + "Caught exception: " + ex.ToString());
		        nStatus = -1;
            }
            finally
            {
                if (sw != null) sw.Close();
            }
            return nStatus;
        }

        /// <summary>
        /// Reads the five lines of one camera block from the shared reader, advancing fileLineNbr
        /// so error messages name the file line. It returns 0 on success, -50 or -60 for an
        /// unparsable camera or global pose, and -40 if the stream ends before five lines. Bad or
        /// overflowing integers give -20 or -30, and any other exception gives -100.
        /// </summary>
        private int ReadAutoCalibCameraSpecificResults(StreamReader sr, string strResultsFileNameWithPath, ref AutoCalibrationCameraSpecificResults cameraResults, 
            ref int fileLineNbr, ref string strErrorMsg)
        {
            int status = 0;
            int lineCount =0;
            string strLine = string.Empty;

            try
            {
                TunnelDevicePose aCameraPose = new TunnelDevicePose();
                TunnelDevicePose aGlobalPose = new TunnelDevicePose();
                // The loop ends at five lines, at end of stream, or once a pose fails to parse.
                while ((sr.EndOfStream == false) && (lineCount < 5) && (status == 0))
                {
                    lineCount ++;
                    fileLineNbr ++;
                    strLine = sr.ReadLine();
                    switch (lineCount)
                    {
                        case 1:
                            cameraResults.m_strCameraName = strLine.Trim();
                            break;
                        case 2:
                            cameraResults.m_nCameraLocation = Convert.ToInt32(strLine);
                            break;
                        case 3:
                            // setPose may add its own text to strErrorMsg before the line number
                            // is appended here; the conversion to user units still runs after a
                            // failure, but the non-zero status ends the loop.
                            if (aCameraPose.setPose(strLine, ref strErrorMsg) == false)
                            {
                                strErrorMsg += Environment.NewLine + "Format of camera specific pose not valid at line #" + fileLineNbr.ToString();
                                status = -50;
                            }
                            // convert result from inches to user format
                            TunnelDevice.ConvertDevicePoseFromInchesToUserUnits(aCameraPose, cameraResults.m_CameraPose);
                            break;
                        case 4:
                            if (aGlobalPose.setPose(strLine, ref strErrorMsg) == false)
                            {
                                strErrorMsg += Environment.NewLine + "Format of camera global pose not valid at line #" + fileLineNbr.ToString();
                                status = -60;
                            }
                            // convert result from inches to user format
                            TunnelDevice.ConvertDevicePoseFromInchesToUserUnits(aGlobalPose, cameraResults.m_GlobalPose);
                            break;
                        case 5:
                            cameraResults.m_nNbrOfBarCodesFound = Convert.ToInt32(strLine);
                            break;
                        default:
                            break;
                    }
                }
                // Only reached without an earlier error when the file ran out mid-block; this
                // message replaces strErrorMsg instead of appending to it.
                if ((lineCount != 5) && (status == 0))
                {
                    status = -40;
                    strErrorMsg = "Unable to parse contents of auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                        Environment.NewLine + "Format of camera specific results not valid at line #" + fileLineNbr.ToString();
                }
            }
            catch (FormatException)
            {
                strErrorMsg = "Unable to parse contents of auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "Camera parameter format error at line #" + fileLineNbr.ToString() +
                    Environment.NewLine + "Text: " + strLine;
                status = -20;
            }
            catch (OverflowException)
            {
                strErrorMsg = "Unable to parse contents of auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "Camera parameter numeric value causes an overflow at line #" + fileLineNbr.ToString() +
                    Environment.NewLine + "Text: " + strLine;
                status = -30;
            }
            catch (Exception ex)
            {
                strErrorMsg = "Failed to read auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "Camera parameter value caught exception at line #" + fileLineNbr.ToString() +
                    Environment.NewLine + ex.ToString();
                status = -100;
            }
            return status;
        }

        /// <summary>
        /// Parses the results file into a new m_AutoCalibrationResults. The first six lines are a
        /// header, and the first of them is ignored. After that, one five-line block per camera is
        /// read until the header's camera count is reached, and the rest of the file is ignored.
        /// Any error message is shown in a box before returning the status: -1 file missing, -10
        /// directory missing, -20 format, -30 overflow, -45 duplicate camera name, -100 other, or
        /// the block reader's code.
        /// </summary>
        private int ReadAutoCalibResultsFile()
        {
            int status = 0;
            int camLineCount = 0;
            m_AutoCalibrationResults = new AutoCalibrationResults();
            string strErrorMessage = string.Empty;
            string strResultsFileNameWithPath = ImageDirectoryPathName + m_strAutoCalResultsFileName;
            int fileLineNbr = 0;
            string strLine = string.Empty;

            StreamReader sr = null;
            try
            {
                sr = new StreamReader(strResultsFileNameWithPath);
                // A file that ends early leaves the loop with status 0, so missing camera blocks
                // surface later in the summary page's per-camera lookup.
                while ((sr.EndOfStream == false) && (status == 0))
                {
                    // fileLineNbr is also advanced by the camera reader, so once it passes 6 only
                    // camera blocks are read.
                    if (fileLineNbr < 6)
                    {
                        fileLineNbr++;
                        strLine = sr.ReadLine();
                        switch (fileLineNbr)
                        {
                            case 1:
                                break;
                            case 2:
                                m_AutoCalibrationResults.m_nCalibStatus = Convert.ToInt32(strLine);
                                break;
                            case 3:
                                m_AutoCalibrationResults.m_nExecutionTimeInMSec = Convert.ToInt32(strLine);
                                break;
                            case 4:
                                m_AutoCalibrationResults.m_dErrorMeasure = Convert.ToDouble(strLine);
                                break;
                            case 5:
                                m_AutoCalibrationResults.m_dTachResolutionInInches = Convert.ToDouble(strLine);
                                break;
                            case 6:
                                m_AutoCalibrationResults.m_nNbrOfCameras = Convert.ToInt32(strLine);
                                break;
                            default:
                                break;
                        }
                    }
                    else if ((camLineCount < m_AutoCalibrationResults.m_nNbrOfCameras) && (status == 0))
                    {
                        // The camera reader shares this reader and line counter, so it continues
                        // exactly where the header or the previous block stopped.
                        AutoCalibrationCameraSpecificResults acsr = new AutoCalibrationCameraSpecificResults();
                        status = ReadAutoCalibCameraSpecificResults(sr, strResultsFileNameWithPath, ref acsr, ref fileLineNbr, ref strErrorMessage);
                        if (status == 0)
                        {
                            // Results are later looked up by camera name, so a duplicate name is
                            // rejected with -45, which ends the loop.
                            if (m_AutoCalibrationResults.m_CameraResultsCollection.ContainsKey(acsr.m_strCameraName))
                            {
                                strErrorMessage = "Unable to read auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                                    Environment.NewLine + "File contain duplicate camera name '" + acsr.m_strCameraName + "'.";
                                status = -45;
                            }
                            else
                            {
                                m_AutoCalibrationResults.m_CameraResultsCollection.Add(acsr.m_strCameraName, acsr);
                            }
                        }
                        // Counted even when the block failed; a failure status ends the loop
                        // anyway.
                        camLineCount++;
                    }
                    else
                    {
                        break;
                    }
                }
            }
            catch (FileNotFoundException)
            {
                strErrorMessage = "Unable to read auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "File Not Found.";
                status = -1;
            }
            catch (DirectoryNotFoundException)
            {
                strErrorMessage = "Unable to read auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "Directory Not Found.";
                status = -10;
            }
            catch (FormatException)
            {
                strErrorMessage = "Unable to parse contents of auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "Format error at line #" + fileLineNbr.ToString() + 
                    Environment.NewLine + "Text: " + strLine;
                status = -20;
            }
            catch (OverflowException)
            {
                strErrorMessage = "Unable to parse contents of auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "Numeric value causes an overflow at line #" + fileLineNbr.ToString()+ 
                    Environment.NewLine + "Text: " + strLine;
                status = -30;
            }
            catch (Exception ex)
            {
                strErrorMessage = "Failed to read auto-calibration results data file '" + strResultsFileNameWithPath + "'." +
                    Environment.NewLine + "Caught exception: " + ex.ToString();
                status = -100;
            }
            finally
            {
                // Closing in finally releases the file on every path.
                if (sr != null) sr.Close();
            }
            if (string.IsNullOrEmpty(strErrorMessage) == false)
            {
                AV6010Install.AV6010_ErrorMessageBox(strErrorMessage);
            }
            return status;
        }

        /// <summary>
        /// Before any capture, each camera is asked for its header table in simulation mode, or
        /// restored to its system configuration with illumination off on real hardware.
        /// </summary>
        private void AutoCalibStartWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            foreach (string strKey in m_hTunnel.TunnelComponentCollection.Keys)
            {
                TunnelComponent aTunnelComponent = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strKey];
                if (aTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera aCamera = (Camera)aTunnelComponent;
                    if (AV6010Install.IsDesktopSimulationMode() == true)
                    {
                        aCamera.getCameraHeaderTable();
                    }
                    else
                    {
                        aCamera.RestoreCameraToSystemConfiguration();
                        aCamera.SetCameraIlluminationMode(false);
                    }
                }
            }
        }

        /// <summary>
        /// Validates the first box height. parseFractionalData reads the text in user units, which
        /// are converted to inches and must fall within 2 to 32. Setting e.Page to this page keeps
        /// the wizard here with the error icon shown, and only a valid value replaces
        /// m_dCalibBox1HeightInInches. For example, 1.5 inches stays on the page and 10 inches is
        /// accepted.
        /// </summary>
        private void FirstBoxWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            // Clears any earlier error so a corrected value removes the icon.
            errorProvider1.SetError(lblCalibBox1Units, null);

            try
            {
                double userU = 0.0;
                if (AV6010Install.parseFractionalData(txtCalibBox1Height.Text, ref userU))
                {
                    double inchVal = Tunnel.ConvertUserUnitsToInches(userU);
                    if ((inchVal < 2.0) || (inchVal > 32.0))
                    {
                        errorProvider1.SetError(lblCalibBox1Units, "Box height is outside of valid range.");
                        e.Page = FirstBoxWizPg;
                    }
                    else
                    {
                        m_dCalibBox1HeightInInches = inchVal;
                    }
                }
                else
                {
                    errorProvider1.SetError(lblCalibBox1Units, "Invalid numerical format.");
                    e.Page = FirstBoxWizPg;
                }
            }
            catch
            {
                errorProvider1.SetError(lblCalibBox1Units, "Invalid numeric format.");
                e.Page = FirstBoxWizPg;
            }
        }

        /// <summary>
        /// Shows the stored height in user units to two decimals, so the default 8 inches appears
        /// as 8.00 when inches are the user units.
        /// </summary>
        private void FirstBoxWizPg_ShowFromNext(object sender, EventArgs e)
        {
            txtCalibBox1Height.Text = string.Format("{0:F2}", Tunnel.ConvertInchToUserUnits(m_dCalibBox1HeightInInches));
            txtCalibBox1Height.Focus();
        }

        /// <summary>
        /// Because the capture starts on show, reaching this page through Next starts a new capture
        /// each time in normal mode.
        /// </summary>
        private void boxCaptureStatusWizPg_ShowFromNext(object sender, EventArgs e)
        {
            StartBoxCaptureStatusWizPg(TunnelDataCaptureEx.eBoxType.FirstCalibrationBox);
        }

        private void boxCaptureStatusWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            FinishedWithBoxCaptureStatusWizPg();
        }

        private void boxCaptureStatusWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            FinishedWithBoxCaptureStatusWizPg();
        }

        /// <summary>
        /// A 10 ms interval makes the first image appear almost at once; the tick then resets the
        /// interval to 2000 ms.
        /// </summary>
        private void AutoCalibFirstBoxPicturesWizPg_ShowFromNext(object sender, EventArgs e)
        {
            m_ctlImageDisplayTimer.Interval = 10;
            m_ctlImageDisplayTimer.Start();
            SetImagePlayMode(true);
        }

        /// <summary>
        /// Reached by Back from the second box page; cycling resumes from the current index.
        /// </summary>
        private void AutoCalibFirstBoxPicturesWizPg_ShowFromBack(object sender, EventArgs e)
        {
            m_ctlImageDisplayTimer.Interval = 10;
            m_ctlImageDisplayTimer.Start();
            SetImagePlayMode(true);
        }

        /// <summary>
        /// Back skips the capture status page and returns to the box height page, so going forward
        /// again runs a full new capture.
        /// </summary>
        private void AutoCalibFirstBoxPicturesWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            m_ctlImageDisplayTimer.Stop();
            ctlFirstBoxImageViewer.ReleaseImage();
            e.Page = FirstBoxWizPg;     // always return to FirstBoxWizPg
        }

        /// <summary>
        /// Stops cycling and frees the viewer's image before moving on to the second box page.
        /// </summary>
        private void AutoCalibFirstBoxPicturesWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            m_ctlImageDisplayTimer.Stop();
            ctlFirstBoxImageViewer.ReleaseImage();
        }

        /// <summary>
        /// Resume re-enables cycling and shortens the interval so the next image comes quickly.
        /// </summary>
        private void btnFirstBoxImagesPlay_Click(object sender, EventArgs e)
        {
            SetImagePlayMode(true);
            m_ctlImageDisplayTimer.Interval = 10;
        }

        private void btnFirstBoxImagesPause_Click(object sender, EventArgs e)
        {
            SetImagePlayMode(false);
        }

        /// <summary>
        /// Applies the same checks as the first box, plus a minimum 3 inch difference from the
        /// first box height. With a first box of 8 inches, 10 is refused (difference 2) and 12 is
        /// accepted (difference 4). Anything below 2 or above 32 inches is refused before the
        /// difference check.
        /// </summary>
        private void SecondBoxWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            errorProvider1.SetError(lblCalibBox2Units, null);

            try
            {
                double inchValue = 0.0;
                double userU = 0.0;
                if (AV6010Install.parseFractionalData(txtCalibBox2Height.Text, ref userU))
                {
                    inchValue = Tunnel.ConvertUserUnitsToInches(userU);
                    if ((inchValue < 2.0) || (inchValue > 32.0))
                    {
                        errorProvider1.SetError(lblCalibBox2Units, "Box height is outside of valid range.");
                        e.Page = SecondBoxWizPg;
                    }
                    else if (Math.Abs(inchValue - m_dCalibBox1HeightInInches) < 3.0)
                    {
                        errorProvider1.SetError(lblCalibBox2Units, "Second box height must differ from first by at least 3 inches.");
                        e.Page = SecondBoxWizPg;
                    }
                    else
                    {
                        m_dCalibBox2HeightInInches = inchValue;
                    }
                }
                else
                {
                    errorProvider1.SetError(lblCalibBox2Units, "Invalid numerical format.");
                    e.Page = SecondBoxWizPg;
                }
            }
            catch
            {
                errorProvider1.SetError(lblCalibBox2Units, "Invalid numeric format entered.");
                e.Page = SecondBoxWizPg;
            }
        }

        private void SecondBoxWizPg_ShowFromNext(object sender, EventArgs e)
        {
            // Shows the stored second box height, 12.00 by default when inches are the user units.
            txtCalibBox2Height.Text = string.Format("{0:F2}", Tunnel.ConvertInchToUserUnits(m_dCalibBox2HeightInInches));
            txtCalibBox2Height.Focus();
        }

        private void secondBoxCaptureStatusWizPg_ShowFromNext(object sender, EventArgs e)
        {
            StartBoxCaptureStatusWizPg(TunnelDataCaptureEx.eBoxType.SecondCalibrationBox);
        }

        private void secondBoxCaptureStatusWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            FinishedWithBoxCaptureStatusWizPg();
        }

        private void secondBoxCaptureStatusWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            FinishedWithBoxCaptureStatusWizPg();
        }
        
        private void AutoCalibSecondBoxPicturesWizPg_ShowFromNext(object sender, EventArgs e)
        {
            m_ctlImageDisplayTimer.Interval = 10;
            m_ctlImageDisplayTimer.Start();
            SetImagePlayMode(true);
        }

        private void AutoCalibSecondBoxPicturesWizPg_ShowFromBack(object sender, EventArgs e)
        {
            m_ctlImageDisplayTimer.Interval = 10;
            m_ctlImageDisplayTimer.Start();
            SetImagePlayMode(true);
        }

        /// <summary>
        /// Back returns to the second box height page, skipping its capture status page.
        /// </summary>
        private void AutoCalibSecondBoxPicturesWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            m_ctlImageDisplayTimer.Stop();
            ctlSecondBoxImageViewer.ReleaseImage();
            e.Page = SecondBoxWizPg;     // always return to SecondBoxWizPg
        }

        private void AutoCalibSecondBoxPicturesWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            m_ctlImageDisplayTimer.Stop();
            ctlSecondBoxImageViewer.ReleaseImage();
        }
        
        private void btnSecondBoxImagesPause_Click(object sender, EventArgs e)
        {
            SetImagePlayMode(false);
        }

        private void btnSecondBoxImagesPlay_Click(object sender, EventArgs e)
        {
            // Resume re-enables cycling and shortens the interval so the next second box image
            // comes quickly.
            SetImagePlayMode(true);
            m_ctlImageDisplayTimer.Interval = 10;
        }

        private void computePoseWizPg_ShowFromBack(object sender, EventArgs e)
        {               
        }

        /// <summary>
        /// Starts the pose computation. Navigation is locked, the progress bar and finished label
        /// are reset, the parameter file is written, and the asynchronous computation is launched
        /// with a new task ID. The timer advances the bar by elapsed time while the computation's
        /// messages are appended to the text box. ComputePoseCompleted unlocks navigation.
        /// </summary>
        private void computePoseWizPg_ShowFromNext(object sender, EventArgs e)
        {
            wizard1.NextEnabled = false;
            wizard1.BackEnabled = false;

            ctlProgressBar.Value = 0;            
            lblPoseCalcFinished.Visible = false;

            // Written before the computation starts, because the computation is handed this file's
            // path.
            WriteAutoCalibInputParameterFile();

            m_hComputeCameraPose = new ComputeCameraPose();
            m_hComputeCameraPose.ComputePoseCompleted += new ComputeCameraPose.ComputePoseCompletedEventHandler(this.ComputePoseCompleted);
            m_hComputeCameraPose.PoseProgressChange += new ComputeCameraPose.ComputePoseProgressChangeEventHandler(this.UpdateComputePoseProgressChange);
            asyncComputeCameraPoseOperationTaskID = System.Guid.NewGuid();
            
            ctlProgressMsgRichTextBox.Clear();
            m_PoseCalculationStartTime = DateTime.Now;
            m_ctlComputePoseTimer.Enabled = true;
            // Launches with the parameter file path and task ID; messages and completion come back
            // through the handlers subscribed above.
            m_hComputeCameraPose.DoCameraPoseCalculationAsync(m_strParameterFileNameWithPath, asyncComputeCameraPoseOperationTaskID);
        }

        private void computePoseWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            // deactivate time update
            m_ctlComputePoseTimer.Enabled = false;
        }

        private void computePoseWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            // deactivate time update
            m_ctlComputePoseTimer.Enabled = false;
        }

        /// <summary>
        /// The bar is driven by elapsed time against the timeout, not by the computation's progress
        /// events.
        /// </summary>
        private void m_ctlComputePoseTimer_Tick(object sender, EventArgs e)
        {
            //------update progress bar on every tick event
            TimeSpan elapsedTime = DateTime.Now - m_PoseCalculationStartTime;
            // Example: 135000 ms elapsed gives 13500000 / 270000 = 50; beyond 270 seconds the
            // value exceeds 100 and is clamped below.
            int percentage = ((int)elapsedTime.TotalMilliseconds * 100) / ComputationTimeOutInMSec;

            if (percentage > 100)
            {
                percentage = 100;
            }
            if (percentage < 0)
            {
                percentage = 0;
            }
            ctlProgressBar.Value = percentage;            
        }

        /// <summary>
        /// Runs when the computation ends, without inspecting the completion arguments, so the
        /// results are only checked when the summary page reads them. It stops the timer,
        /// unsubscribes, drops the computation object so cancel and close are allowed again, and
        /// shows the finished label.
        /// </summary>
        private void ComputePoseCompleted(object sender, ComputeCameraPose.ComputePoseCompletedEventArgs arg )
        {                        
            m_ctlComputePoseTimer.Enabled = false;

            m_hComputeCameraPose.ComputePoseCompleted -= new ComputeCameraPose.ComputePoseCompletedEventHandler(this.ComputePoseCompleted);
            m_hComputeCameraPose.PoseProgressChange -= new ComputeCameraPose.ComputePoseProgressChangeEventHandler(this.UpdateComputePoseProgressChange);
            m_hComputeCameraPose = null;

            m_hComputeCameraPose = null;
            lblPoseCalcFinished.Visible = true;
            wizard1.NextEnabled = true;
            wizard1.BackEnabled = true;
        }

        /// <summary>
        /// Appends each message and moves the caret to the end so the newest line scrolls into
        /// view.
        /// </summary>
        private void UpdateComputePoseProgressChange(ComputeCameraPose.ComputePoseProgressChangeEventArgs arg)
        {
            ctlProgressMsgRichTextBox.AppendText(arg.ProgressMessage + Environment.NewLine);
            ctlProgressMsgRichTextBox.Select(ctlProgressMsgRichTextBox.Text.Length, 0);
            ctlProgressMsgRichTextBox.ScrollToCaret();
        }

        /// <summary>
        /// Called by the cancel handler on the compute pose page, which has already refused the
        /// cancel request; this returns 0.
        /// </summary>
        public int CancelComputeCameraPoseOperation()
        {
            int status = 0;
            return status;
        }

        /// <summary>
        /// Reads the results file and, on success, fills the status, score and tachometer labels
        /// and one list row per camera. Each camera's global pose is adjusted in place inside the
        /// results object: yaw snapped to 180 or 0, pitch sign set from the camera's viewing side,
        /// and X rescaled by the tachometer ratio. Differences from the configured device pose
        /// beyond tolerance go to the main form as warnings. Next is enabled only if the read
        /// succeeded and every tunnel camera had a result.
        /// </summary>
        private void AutoCalibUserSummaryWizPg_ShowFromNext(object sender, EventArgs e)
        {
            string errorMessage = string.Empty;
            int nStatus = ReadAutoCalibResultsFile();
            if (nStatus == 0)
            {
                // A calibration status of 0 shows FAIL and any other value PASS; the score is the
                // error measure to one decimal.
                lblPassStatus.Text = (m_AutoCalibrationResults.m_nCalibStatus == 0) ? "Status: FAIL" : "Status: PASS";
                lblAutoCalScore.Text = "Score: " + m_AutoCalibrationResults.m_dErrorMeasure.ToString("0.0");
                lblTachResolution.Text = "Tachometer Resolution: " + m_AutoCalibrationResults.m_dTachResolutionInInches.ToString("0.00") + " counts per inch.";

                userSummaryListView.Items.Clear();
                foreach (string strCameraId in m_hTunnel.TunnelComponentCollection.Keys)
                {
                    TunnelComponent aTC = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strCameraId];
                    if (aTC.ComponentType == TunnelComponentType.Camera)
                    {
                        Camera aCamera = (Camera)aTC;
                        string strLookupName = aCamera.ComponentName;
                        if (m_AutoCalibrationResults.m_CameraResultsCollection.ContainsKey(strLookupName))
                        {
                            AutoCalibrationCameraSpecificResults acsr = (AutoCalibrationCameraSpecificResults)m_AutoCalibrationResults.m_CameraResultsCollection[strLookupName];
                            //---correct camera pose for alignment with Pitch of camera relative to yaw
                            if (Math.Abs(Math.Abs(acsr.m_GlobalPose.m_dYaw) - 180.0) < 15.0)
                            {
                                // Yaw within 15 degrees of plus or minus 180 becomes 180, anything
                                // else 0: -172 gives |172 - 180| = 8, so 180, while 20 gives 160,
                                // so 0.
                                acsr.m_GlobalPose.m_dYaw = 180.0;
                            }
                            else
                            {
                                acsr.m_GlobalPose.m_dYaw = 0.0;
                            }

                            //---Apply Sign corrections to Pitch
                            acsr.m_GlobalPose.m_dPitch = Math.Abs(acsr.m_GlobalPose.m_dPitch);
                            // Pitch was made positive above and is negated for cameras that view
                            // the package front side, so 12 or -12 from the file becomes -12 for
                            // such a camera and 12 otherwise.
                            if (aCamera.CanViewPackageFrontSide() == true)
                            {
                                acsr.m_GlobalPose.m_dPitch *= -1.0;
                            }

                            // change conveyor tachometer scale factor to represent user tachometer name plate resolution (based on experiences in tunnel as we move towards X = 0)
                            acsr.m_GlobalPose.m_dX *= (m_AutoCalibrationResults.m_dTachResolutionInInches / getConveyor.TachometerNamePlateResolutionInCountsPerInch);

                            //---transform camera pose to device pose for updating device information
                            TunnelDevicePose acsrDevicePose = new TunnelDevicePose(acsr.m_GlobalPose);      // copy constructor
                            // X was scaled above by measured over nameplate counts per inch; with
                            // 21 and 20 the factor is 1.05, so an X of 40 becomes 42. The camera
                            // conversion then receives a copy of the adjusted global pose and the
                            // global pose itself, and the row below shows the global pose
                            // afterwards.
                            aCamera.ConvertSensorPoseToDevicePose(acsrDevicePose, acsr.m_GlobalPose);

                            string[] arrSubItems = new string[4];
                            arrSubItems[0] = aCamera.ComponentName;
                            arrSubItems[1] = acsr.m_GlobalPose.m_dX.ToString("0.00");
                            arrSubItems[2] = acsr.m_GlobalPose.m_dZ.ToString("0.00");
                            arrSubItems[3] = acsr.m_GlobalPose.m_dPitch.ToString("0.00");            // ready user pitch angle returned from AutoCalibUtility

                            userSummaryListView.Items.Add(new ListViewItem(arrSubItems));

                            // verify and warn if calibration solution computed differs from installation config parameters
                            double dXTolerance = Tunnel.ConvertInchToUserUnits(0.5);
                            double dZTolerance = Tunnel.ConvertInchToUserUnits(0.75);
                            double dThetaToleranceInDegrees = 1.0;
                            double dDiffX = acsr.m_GlobalPose.m_dX - aCamera.getDevicePose().m_dX; 
                            double dDiffZ = acsr.m_GlobalPose.m_dZ - aCamera.getDevicePose().m_dZ;
                            double dDiffTheta = acsr.m_GlobalPose.m_dPitch - aCamera.getDevicePose().m_dPitch;
                            if ((Math.Abs(dDiffX) > dXTolerance) || (Math.Abs(dDiffZ) > dZTolerance) || (Math.Abs(dDiffTheta) > dThetaToleranceInDegrees))
                            {
                                string strWarnMsg = string.Format("{0} camera calibration difference exceed tolerance. dX={1}, dZ={2} {3}, dT={4} degrees.",
                                    aCamera.ComponentName, dDiffX.ToString("0.00"), dDiffZ.ToString("0.00"), Tunnel.GetUserUnitsString(), dDiffTheta.ToString("0.00"));
                                MainForm.addWarningMessage(strWarnMsg);
                            }
                                                                                    
                        }  // end if camera auto cal results are known in utility file
                        else
                        {
                            // A tunnel camera missing from the results reports an error and sets a
                            // non-zero status, which keeps Next disabled and makes the page's
                            // CloseFromNext hold the wizard here.
                            errorMessage = string.Format("{0} camera results are not present in auto-calibration utility data.", aCamera.ComponentName);
                            AV6010Install.AV6010_ErrorMessageBox(errorMessage);
                            MainForm.addErrorMessage(errorMessage);
                            nStatus = -25;
                        }
                    }
                }
            }

            m_bAutoCalUtilityDataValid = (nStatus == 0) ? true : false;
            wizard1.NextEnabled = m_bAutoCalUtilityDataValid;
        }

        /// <summary>
        /// Back re-enables Next, which the summary page may have disabled on bad results.
        /// </summary>
        private void AutoCalibUserSummaryWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            wizard1.NextEnabled = true;
        }

        /// <summary>
        /// Keeps the wizard on the summary page when its results did not validate.
        /// </summary>
        private void AutoCalibUserSummaryWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            if (m_bAutoCalUtilityDataValid == false)
            {
                e.Page = AutoCalibUserSummaryWizPg;     // don't allow moving forward without valid results from AutoCalUtility
            }
        }

        /// <summary>
        /// Applies the results. Each camera's device pose is updated from its adjusted global pose,
        /// with warnings for an X pose below the minimum offset and for a scan distance beyond the
        /// far working distance. An info message then lists the new pose. A camera with no result
        /// keeps the wizard on this page. The conveyor scale factor is then set, and the tunnel XML
        /// is saved only if every camera was found and the summary data was valid.
        /// </summary>
        private void AutoCalibFinishWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            int nStatus = 0;
            string strMessage = string.Empty;
            foreach (string strKey in m_hTunnel.TunnelComponentCollection.Keys)
            {
                TunnelComponent aTunnelComponent = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strKey];
                if (aTunnelComponent.ComponentType == TunnelComponentType.Camera)
                {
                    Camera aCamera = (Camera)aTunnelComponent;
                    if (m_AutoCalibrationResults.m_CameraResultsCollection.ContainsKey(aCamera.ComponentName))
                    {
                        AutoCalibrationCameraSpecificResults acsr = (AutoCalibrationCameraSpecificResults)m_AutoCalibrationResults.m_CameraResultsCollection[aCamera.ComponentName];
                        // update appropriate camera components using the device pose derived from the global camera pose
                        aCamera.updateDevicePose(acsr.m_GlobalPose);
                        // The pose read back is the camera's stored device pose after the update,
                        // so the checks and the message reflect what the camera now holds.
                        TunnelDevicePose currentDP = aCamera.getDevicePose();

                        // An X below the camera's minimum scan offset from the ranger, in user
                        // units, only adds a warning; the pose stays applied.
                        if (currentDP.m_dX < Tunnel.ConvertInchToUserUnits(Camera.MinimumCameraXScanOffsetFromRangerInInches))
                        {
                            MainForm.addWarningMessage(aCamera.ComponentName + " camera has an X pose that is less than minimum of " + Tunnel.ConvertInchToUserUnits(Camera.MinimumCameraXScanOffsetFromRangerInInches) + " " + Tunnel.GetUserUnitsString());
                        }

                        // Distance to the scan point is Z over the cosine of pitch, converted to
                        // inches: a Z of 40 inches at a pitch of 60 degrees gives 40 / 0.5 = 80
                        // inches.
                        double maxDistDownHallToScanPointInInches = Tunnel.ConvertUserUnitsToInches(currentDP.m_dZ / Math.Cos(currentDP.m_dPitch * Math.PI / 180.0));   // global coordinates
                        if (maxDistDownHallToScanPointInInches > aCamera.farWorkingDistanceInInches)
                        {
                            MainForm.addWarningMessage(aCamera.ComponentName + " camera exceeds its maximum far working distance " + Tunnel.ConvertInchToUserUnits(aCamera.farWorkingDistanceInInches) + " " + Tunnel.GetUserUnitsString());
                        }
                        strMessage = string.Format("{0} camera pose updated. X={1}, Y={2}, Z={3}{4}, Roll={5}, Pitch={6}, Yaw={7} degrees", 
                            aCamera.ComponentName, currentDP.m_dX.ToString("0.000"), currentDP.m_dY.ToString("0.000"), 
                            currentDP.m_dZ.ToString("0.000"),  Tunnel.GetUserUnitsString(), currentDP.m_dRoll.ToString("0.00"), currentDP.m_dPitch.ToString("0.00"), 
                            currentDP.m_dYaw.ToString("0.00"));
                        MainForm.addInfoMessage(strMessage);
                    }
                    else
                    {
                        strMessage = string.Format("{0} camera results are not present in auto-calibration utility data.", aCamera.ComponentName);
                        AV6010Install.AV6010_ErrorMessageBox(strMessage);
                        MainForm.addErrorMessage(strMessage);
                        e.Page = AutoCalibFinishWizPg;
                        nStatus = -1;
                    }
                }

            }
            // Assigned before the status check below, so the scale factor changes even when a
            // camera was missing. The value is measured over nameplate counts per inch; 21 over 20
            // gives 1.05.
            m_hTunnel.getConveyor.TachometerScaleFactor = m_AutoCalibrationResults.m_dTachResolutionInInches / m_hTunnel.getConveyor.TachometerNamePlateResolutionInCountsPerInch;
            //save all parameters computed with an update to the XML parameter file.
            if ((nStatus == 0) && (m_bAutoCalUtilityDataValid == true))
            {
                // Saves the updated parameters through the tunnel's save command, built from the
                // ranger's tunnel.
                Tunnel.SaveXMLParameterToTunnelCommand aSaveXMLCommand = new Tunnel.SaveXMLParameterToTunnelCommand(m_hRanger.Tunnel);
                aSaveXMLCommand.Execute();
            }
        }

    }
}
