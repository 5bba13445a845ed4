/*
 * Guides an operator through checking calibration by capturing a test package and cycling through
 * its images. Page events drive the flow: leaving the start page readies every camera, showing the
 * capture page starts an asynchronous tunnel capture, and its completion callback moves the wizard
 * forward on success or back on cancel or error. Leaving the capture page by either direction
 * unhooks the capture callbacks and hands the captured file names to the display page, where a
 * timer shows one image every 2000 ms. While a capture object exists and the capture page is
 * showing, both Cancel and form closing are refused so the capture can finish or cancel first.
 */
using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.IO;
using AlreRen;
using ZALDETIA.AV6010.TunnelDataCapture;
using ZALDETIA.AV6010.InstallApp;

namespace ZALDETIA.AV6010.VerifyTunnelCalibrationWizard
{
    /// <summary>
    /// This class implements the wizard form which guides the calibration verification process.
    /// </summary>
    public partial class VerifyCalibrationWizard : System.Windows.Forms.Form
    {
        #region Member Variables (Private)

        private AV6010Install m_hMainForm;
        private Tunnel m_hTunnel;
        /// <summary>
        /// Taken from the tunnel once at construction and passed on through getRanger to every
        /// capture started here.
        /// </summary>
        private Ranger m_hRanger;
        /// <summary>
        /// Always ends in a backslash, so file names from the collection can be appended directly
        /// to build a full path.
        /// </summary>
        private string m_strImageSaveDirPath = string.Empty;
        /// <summary>
        /// Set by Finish and cleared by an allowed Cancel; reported to WizardClosed listeners when
        /// the form closes.
        /// </summary>
        private bool m_bWizardClosedFromFinished;
        /// <summary>
        /// Bare file names, without directory; replaced wholesale by the capture object's
        /// collection after a real capture.
        /// </summary>
        private StringCollection m_FileNamesOfTestBoxImages = new StringCollection();
        /// <summary>
        /// Non-null only from the start of a capture until the capture page is left, which is what
        /// the Cancel and closing guards test.
        /// </summary>
        private TunnelDataCaptureEx m_tunnelDataCapture;
        /// <summary>
        /// A fresh Guid per capture, so CancelAsync names the operation that is actually running.
        /// </summary>
        private Guid asyncOperationTaskID;
        /// <summary>
        /// Position of the next image to show; wraps to 0 after the last file.
        /// </summary>
        private int m_nImageFilenameIndex;
        /// <summary>
        /// False while paused; the timer keeps ticking but shows no new image.
        /// </summary>
        private bool m_bBoxImageDisplayPlayEnabled = true;

        #endregion

        #region Member Variables (Public)

        public delegate void WizardClosedEventHandler(object sender, WizardFormClosedEventArgs e);

        #endregion

        #region Constructor and Destructor

        /// <summary>
        /// Constructor used by the application.
        /// </summary>
        public VerifyCalibrationWizard(AV6010Install hMainForm, Tunnel hTunnel)
        {
            m_hMainForm = hMainForm;
            m_hTunnel = hTunnel;
            m_hRanger = m_hTunnel.getRanger;

            InitializeComponent();
 
            // Built from the main form's tunnel rather than hTunnel.
            m_strImageSaveDirPath = m_hMainForm.Tunnel.LocalDataFileDirectoryPath + "\\";
            m_FileNamesOfTestBoxImages.Clear();
            // Attached here, not in the designer, and detached in Dispose.
            wizard1.CloseFromCancel += new System.ComponentModel.CancelEventHandler(this.wizard1_CloseFromCancel);
            wizard1.CloseFromFinished += new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);

            // Update user message 
            lblTestPkgInstruction.Text =
                "1) Turn the conveyor system on." + Environment.NewLine +
                "2) When the test package is ready to be placed onto the conveyor, select 'Next' and then place the box on the conveyor.";
        }

        /// <summary>
        /// Clean up the designer generated controls and any others that might have been created.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Standard designer cleanup of the timer and error provider, followed by removing the
            // two handlers added in the constructor.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Remove these local functions from the event handler. 
            this.wizard1.CloseFromCancel -= new System.ComponentModel.CancelEventHandler(this.wizard1_CloseFromCancel);
            this.wizard1.CloseFromFinished -= new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);
            
            base.Dispose(disposing);
        }

        #endregion

        #region Event Handlers

        private void wizard1_Load(object sender, EventArgs e)
        {
            this.CenterToScreen();
        }

        private void wizard1_CloseFromFinished(object sender, EventArgs e)
        {
            m_bWizardClosedFromFinished = true;
        }

        private void wizard1_CloseFromCancel(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Gui.Wizard.Wizard wizard = sender as Gui.Wizard.Wizard;

            // During a running capture Cancel does not close the wizard; it requests cancellation,
            // and the completion callback later reports Cancelled and steps back.
            if ((wizard != null) && (m_tunnelDataCapture != null) && (wizard.Page == CaptureImagesWizPg))
            {
                e.Cancel = true;
                m_tunnelDataCapture.CancelAsync(asyncOperationTaskID);
            }
            else
            {
                // Any other Cancel closes the wizard as unfinished.
                m_bWizardClosedFromFinished = false;
            }
        }

        private void VerifyCalibrationWizard_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Same guard as Cancel: the window cannot be closed while a capture is outstanding on
            // the capture page.
            if ((wizard1 != null) && (m_tunnelDataCapture != null) && (wizard1.Page == CaptureImagesWizPg))
            {
                // Ignore request to close the wizard form.
                e.Cancel = true;
            }
            else
            {
                // Stopping the timer first keeps a tick from loading an image into the display
                // after it releases its current one.
                m_ctlImageDisplayTimer.Stop();
                ctlImageDisplay.ReleaseImage();
            }
        }

        private void VerifyCalibrationWizard_FormClosed(object sender, FormClosedEventArgs e)
        {
            // The event is raised only when someone has subscribed.
            if (WizardClosed != null)
            {
                WizardFormClosedEventArgs eventArgs = new WizardFormClosedEventArgs();
                eventArgs.m_bWizardFinished = m_bWizardClosedFromFinished;
                WizardClosed(this, eventArgs);
            }
        }

        private void TunnelDataCaptureCompleted(object sender, TunnelDataCaptureEx.TunnelDataCaptureCompleteEventArgs arg)
        {
            // A cancelled or nonzero-status capture returns to the trigger page; a clean one
            // advances to the display page, and both moves fire the capture page's close handler.
            if (arg.Cancelled || (arg.Status != 0))
            {
                if (m_tunnelDataCapture.TunnelDataCaptureSuccess == false)
                {
                    // Error Message to user
                    string strMsg = "Error.  Unable to capture images and data for test package." + Environment.NewLine + Environment.NewLine;
                    string strErrorMsgs = string.Empty;
                    // Collects error text through GetErrorStatus for as long as the capture object
                    // reports failure, appending each message on its own line.
                    while (m_tunnelDataCapture.TunnelDataCaptureSuccess == false)
                    {
                        m_tunnelDataCapture.GetErrorStatus(out strErrorMsgs);
                        strMsg += strErrorMsgs;
                        strMsg += Environment.NewLine;
                    }
                    AV6010Install.AV6010_ErrorMessageBox(strMsg);
                }
                else
                {
                    // Capture reported success but ended with a nonzero status, so the completion
                    // message is shown instead.
                    if (arg.Status != 0)
                    {
                        // Error Message to the user with the completion message of the capture.
                        AV6010Install.AV6010_ErrorMessageBox("Unable to capture and save image data from camera(s)." + Environment.NewLine + arg.CompletionMessage);
                    }
                }
                wizard1.Back();
            }
            else
            {
                // No errors, goto next page.
                wizard1.Next();
            }
        }

        private void TunnelProgressChange(TunnelDataCaptureEx.TunnelDataProgressEventArgs arg)
        {
            // Progress is ignored once the wizard has left the capture page.
            if (wizard1.Page == CaptureImagesWizPg)
            {
                lblCaptureImageStatus.Text = arg.ProgressMessage;
                int nProgressValue = arg.ProgressPercentage;
                // Clamps to the bar's range, 0 to 100 unless changed: 120 shows as 100 and -5 as
                // 0, since assigning an out-of-range Value throws.
                if (nProgressValue > captureProgressBar.Maximum)
                {
                    nProgressValue = captureProgressBar.Maximum;
                }
                if (nProgressValue < captureProgressBar.Minimum)
                {
                    nProgressValue = captureProgressBar.Minimum;
                }
                captureProgressBar.Value = nProgressValue;
            }
        }

        private int StartBoxCaptureStatusWizPg()
        {
            // Simulation skips capture and moves straight on, so the capture object stays null and
            // the close handler reads images from disk instead.
            if (AV6010Install.IsDesktopSimulationMode())
            {
                wizard1.Next();
            }
            else
            {
                // Navigation stays locked until the capture page is left, which restores both
                // buttons.
                wizard1.NextEnabled = false;
                wizard1.BackEnabled = false;
                lblCaptureImageStatus.Text = "Waiting for devices to begin sending data.";
                captureProgressBar.Value = 0;

                // Setup the data capture input parameters
                TunnelDataCaptureEx.TunnelDataCaptureInputParams tunnelDataCaptureInputParams = new TunnelDataCaptureEx.TunnelDataCaptureInputParams();
                tunnelDataCaptureInputParams.m_hTunnel = m_hTunnel;
                tunnelDataCaptureInputParams.m_hRanger = this.getRanger;
                tunnelDataCaptureInputParams.m_strImageDirectoryPath = this.ImageDirectoryPathName;

                // Initialize the data capture object and setup the event handlers required.
                m_tunnelDataCapture = new TunnelDataCaptureEx(tunnelDataCaptureInputParams);
                m_tunnelDataCapture.TunnelDataCaptureCompleted += new TunnelDataCaptureEx.TunnelDataCaputeCompletedEventHandler(TunnelDataCaptureCompleted);
                m_tunnelDataCapture.TunnelDataCaptureProgressChange += new TunnelDataCaptureEx.TunnelDataCaptureProgressChangeEventHandler(TunnelProgressChange);

                // Kick off the data capture.
                asyncOperationTaskID = Guid.NewGuid();
                // Returns immediately; results arrive through the two handlers attached above.
                m_tunnelDataCapture.CaptureTunnelDataAsync(m_hMainForm.Tunnel.NbrOfCamerasInTunnel, TunnelDataCaptureEx.eBoxType.VerifyCalibrationBox, asyncOperationTaskID);
            }

            return 0;
        }

        private void FinishedWithBoxCaptureStatusWizPg()
        {
            if (AV6010Install.IsDesktopSimulationMode())
            {
                // Simulation shows every matching bitmap already in the tunnel's data directory.
                string strSearch = "*TestBox.bmp";
                m_FileNamesOfTestBoxImages.Clear();
                try
                {
                    DirectoryInfo dirInfo = new DirectoryInfo(m_hTunnel.LocalDataFileDirectoryPath);
                    FileInfo[] fileInfoObjs = dirInfo.GetFiles(strSearch);
                    if (fileInfoObjs.Length > 0)
                    {

                        foreach (FileInfo fileObj in fileInfoObjs)
                        {
                            m_FileNamesOfTestBoxImages.Add(Path.GetFileName(fileObj.FullName));
                        }
                        // The display page starts the timer anyway; a count of zero only means
                        // nothing is shown.
                        m_ctlImageDisplayTimer.Enabled = true;
                    }
                    else
                    {
                        m_ctlImageDisplayTimer.Enabled = false;
                        AV6010Install.AV6010_ErrorMessageBox(string.Concat("No files exist matching the name '", strSearch, "' in data directory '", m_hTunnel.LocalDataFileDirectoryPath, "'."));
                    }

                }
                catch
                {
                    // Any error listing the directory empties the list, so the display page shows
                    // nothing.
                    m_FileNamesOfTestBoxImages.Clear();
                    m_nImageFilenameIndex = 0;
                    m_ctlImageDisplayTimer.Enabled = false;
                    AV6010Install.AV6010_ErrorMessageBox(string.Concat("No files exist matching the name '", strSearch, "' in data directory '", m_hTunnel.LocalDataFileDirectoryPath, "'."));
                }
            }
            else
            {
                // Removed so a later capture does not call into this wizard twice.
                m_tunnelDataCapture.TunnelDataCaptureCompleted -= new TunnelDataCaptureEx.TunnelDataCaputeCompletedEventHandler(TunnelDataCaptureCompleted);
                m_tunnelDataCapture.TunnelDataCaptureProgressChange -= new TunnelDataCaptureEx.TunnelDataCaptureProgressChangeEventHandler(TunnelProgressChange);
                m_nImageFilenameIndex = 0;
                // Takes over the capture's file name list; the index is reset first so cycling
                // starts at its first image.
                m_FileNamesOfTestBoxImages = m_tunnelDataCapture.FirstBoxImageFileNameCollection;
                m_ctlImageDisplayTimer.Enabled = true;
                // Clearing this lets Cancel and form closing work normally again.
                m_tunnelDataCapture = null;
                wizard1.NextEnabled = true;
                wizard1.BackEnabled = true;
            }
        }

        private void m_ctlImageDisplayTimer_Tick(object sender, EventArgs e)
        {
            int nTotalImageFileCount = 0;

            // Stopped for the duration of the tick so a modal error box or a slow load cannot
            // trigger overlapping ticks; the interval also returns to 2000 after any 10 ms start.
            m_ctlImageDisplayTimer.Stop();
            m_ctlImageDisplayTimer.Interval = 2000;
            // Off the display page the timer is left stopped, which ends the cycle.
            if (wizard1.Page == DisplayImagesWizPg)
            {
                nTotalImageFileCount = m_FileNamesOfTestBoxImages.Count;
                if ((nTotalImageFileCount > 0) && m_bBoxImageDisplayPlayEnabled)
                {
                    string strErrorMsg = String.Empty;
                    string strImageFile = m_FileNamesOfTestBoxImages[m_nImageFilenameIndex];
                    m_nImageFilenameIndex++;
                    // Wrap example with 3 files: indexes go 0, 1, 2, then back to 0.
                    if (m_nImageFilenameIndex >= nTotalImageFileCount)
                    {
                        m_nImageFilenameIndex = 0;
                    }

                    // A failed file is reported and skipped; the timer still restarts, so the next
                    // file is tried after 2000 ms.
                    try
                    {
                        ctlImageDisplay.SetImage(ImageDirectoryPathName + strImageFile);
                        SetImagePlayMode(true);
                    }
                    catch (FileNotFoundException)
                    {
                        strErrorMsg = String.Format("Error: Could not find or open the file '{0}'.  Check that file exists.", strImageFile);
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMsg);
                    }
                    catch (OutOfMemoryException)
                    {
                        // The message treats an out-of-memory failure as an unreadable or
                        // unsupported image.
                        strErrorMsg = String.Format("Error: Invalid or unsupported image data format detected in file '{0}'.", strImageFile);
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMsg);
                    }
                    catch (Exception ex)
                    {
                        strErrorMsg = String.Format("Error: Unable to open image file '{0}'.{1}Exception caught: '{2}'.", strImageFile, Environment.NewLine, ex.ToString());
                        AV6010Install.AV6010_ErrorMessageBox(strErrorMsg);
                    }
                }
                // Restarted even while paused, so Resume can take effect on the next tick.
                m_ctlImageDisplayTimer.Start();
            }
        }

        private void btnPause_Click(object sender, EventArgs e)
        {
            SetImagePlayMode(false);
        }

        private void btnResume_Click(object sender, EventArgs e)
        {
            SetImagePlayMode(true);
            // Shortens the wait so the next tick, which restores the 2000 ms interval, comes soon.
            m_ctlImageDisplayTimer.Interval = 10;
        }

        #endregion
 
        #region Public Methods
        public Ranger getRanger
        {
            get { return this.m_hRanger; }
        }

        public string ImageDirectoryPathName
        {
            get { return m_strImageSaveDirPath; }
        }

        private AV6010Install MainForm
        {
            get { return m_hMainForm; }
        }

        public event WizardClosedEventHandler WizardClosed;
        #endregion 

        #region Private Methods

        private bool SetImagePlayMode(bool bEnableImageDisplayPlayMode)
        {
            // Returns the previous mode; callers here ignore it.
            bool bOldPlayMode = m_bBoxImageDisplayPlayEnabled;
            m_bBoxImageDisplayPlayEnabled  = bEnableImageDisplayPlayMode;
            // While playing, the image control takes no user input and only Pause is available.
            if (m_bBoxImageDisplayPlayEnabled)
            {
                ctlImageDisplay.EnableUserInterAction(false);
                btnResume.Enabled = false;
                btnPause.Enabled = true;
            }
            else
            {
                // Pausing fits the current image to the control and lets the user interact with
                // it.
                ctlImageDisplay.FitImageToScreen();
                ctlImageDisplay.EnableUserInterAction(true);
                btnResume.Enabled = true;
                btnPause.Enabled = false;
            }
            return bOldPlayMode;
        }
        #endregion

        #region Private Event Handlers

        private void StartWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            // Every component of camera type is set back to its system configuration with
            // illumination mode off before the trigger page.
            foreach (string strID in m_hTunnel.TunnelComponentCollection.Keys)
            {
                TunnelComponent comp = (TunnelComponent)m_hTunnel.TunnelComponentCollection[strID];
                if (comp.ComponentType == TunnelComponentType.Camera)
                {
                    Camera cam = (Camera)comp;

                    // Restore Cameras to Ready State
                    cam.RestoreCameraToSystemConfiguration();
                    cam.SetCameraIlluminationMode(false);
                }
            }
        }

        private void CaptureImagesWizPg_ShowFromNext(object sender, EventArgs e)
        {
            StartBoxCaptureStatusWizPg();
        }

        private void CaptureImagesWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            FinishedWithBoxCaptureStatusWizPg();
        }

        private void CaptureImagesWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            FinishedWithBoxCaptureStatusWizPg();
        }

        private void DisplayImagesWizPg_ShowFromNext(object sender, EventArgs e)
        {
            // The first image appears after 10 ms instead of a full 2000 ms period.
            m_ctlImageDisplayTimer.Interval = 10;
            m_ctlImageDisplayTimer.Start();
            SetImagePlayMode(true);
        }

        private void DisplayImagesWizPg_CloseFromBack(object sender, Gui.Wizard.PageEventArgs e)
        {
            m_ctlImageDisplayTimer.Stop();
            ctlImageDisplay.ReleaseImage();
            // Back from the display page skips the capture page and lands on the trigger page, so
            // a new capture starts only when Next is chosen again.
            e.Page = TriggerWizPg;
        }

        private void DisplayImagesWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            m_ctlImageDisplayTimer.Stop();
            ctlImageDisplay.ReleaseImage();
        }

        private void DisplayImagesWizPg_ShowFromBack(object sender, EventArgs e)
        {
            m_ctlImageDisplayTimer.Interval = 10;
            m_ctlImageDisplayTimer.Start();
            SetImagePlayMode(true);
        }
        #endregion
    }
}
