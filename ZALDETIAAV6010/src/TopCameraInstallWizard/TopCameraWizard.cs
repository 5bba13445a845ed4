/*
 * Guides an installer through locating a top-mounted camera over the conveyor, then saves the
 * resulting pose (X offset, Z height, pitch) to the camera and the tunnel. The constructor reads
 * the camera pose twice, fills the inch-valued fields from it and starts the live image stream.
 * Page handlers check typed values and store them in those fields. Leaving each box page runs a
 * modal async focus measurement, and the summary page solves Z and pitch from the two boxes into
 * m_UpdatedDevicePose. Every conversion between angle and pose goes through
 * SetSignOfTopCameraPitchAngle, so the radio buttons and the camera's mount type set the pitch
 * sign throughout. The Finish page writes the working pose to the camera before saving tunnel
 * parameters.
 */
namespace ZALDETIA.AV6010.TopCameraInstallWizard
{
    using System;
    using ZALDETIA.AV6010.InstallApp;
    using Gui.Wizard;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using ZALDETIA.AV6010.CameraImageDataDisplay;
    /// <summary>
    /// Hosts one Gui.Wizard control that fills the form; the behaviour comes from that control's
    /// page events and the form's own FormClosed event.
    /// </summary>
    public class TopCameraWizard : Form
    {
        /// <summary>
        /// Listeners get this form as sender and an args object whose m_bWizardFinished separates a
        /// Finish close from any other close.
        /// </summary>
        public delegate void WizardClosedEventHandler(object sender, WizardFormClosedEventArgs e);

        /// <summary>
        /// Main application form, used here only through MainForm to post info, warning and error
        /// messages.
        /// </summary>
        private AV6010Install m_hMainForm;
        /// <summary>
        /// Camera being located; it supplies the starting pose, paints every preview picture, moves
        /// its focus, runs the measurements and receives the final pose.
        /// </summary>
        private Camera m_hCamera;
        /// <summary>
        /// Raised from TopCameraWizard_FormClosed, once per close, only when a listener is
        /// attached.
        /// </summary>
        public event WizardClosedEventHandler WizardClosed;
        /// <summary>
        /// Defaults to false, so a close that raises neither wizard event reports not finished.
        /// </summary>
        private bool m_bWizardClosedFromFinished;

        /// <summary>
        /// Reference pose read once in the constructor and not written again in this form; its Z
        /// limits the box heights, and its Z and pitch give the focus preview distance for each
        /// box.
        /// </summary>
        private TunnelDevicePose m_DevicePose = new TunnelDevicePose();
        /// <summary>
        /// Working pose; the summary and read-angle pages fill its Z, pitch and X, and the Finish
        /// page hands it to the camera. Z and X are held in user units, pitch in signed degrees.
        /// </summary>
        private TunnelDevicePose m_UpdatedDevicePose = new TunnelDevicePose();

        /// <summary>
        /// Starts at 0, so the first box page shows zero until a height is typed; the text handler
        /// keeps it between 0 and 32 in and below the reference Z.
        /// </summary>
        private double m_dFirstBoxHeightInInches;
        /// <summary>
        /// Default second box height of 12 in, shown in user units when the form is built.
        /// </summary>
        private double m_dSecondBoxHeightInInches = 12.0;
        /// <summary>
        /// Focus distances from the async measurements, in inches; each page handler resets its
        /// value to 0 before the run and sets it only when the run reports Status 0.
        /// </summary>
        private double m_dMeasuredFocusDistanceToFirstBoxInInches;
        private double m_dMeasuredFocusDistanceToSecondBoxInInches;
        /// <summary>
        /// X offset in inches, written in turn from the pose, the X offset page and the summary
        /// page; the latest writer wins.
        /// </summary>
        private double m_dCameraXScanOffsetInInches;
        /// <summary>
        /// Slanted distance from camera to conveyor, Z / cos(pitch), in inches; the summary page
        /// shows it as the far focus distance.
        /// </summary>
        private double m_dCameraFocusDistanceAtConveyorInInches;
        /// <summary>
        /// Read angle in degrees, stored with the sign that SetSignOfTopCameraPitchAngle gives for
        /// the current orientation.
        /// </summary>
        private double m_dCameraReadAngleInDegrees;
        /// <summary>
        /// When true, Z comes from a known read angle and the read-angle page is shown; when false,
        /// Z and pitch are both solved from the two boxes and that page is skipped in both
        /// directions.
        /// </summary>
        private bool m_bUserSuppliedReadAngle = true;

        /// <summary>
        /// Separate live-image window; null whenever it is closed, which the show and close helpers
        /// use as their guard.
        /// </summary>
        private CameraImageDisplayForm frmCameraImageDisplay;

        /// <summary>
        /// Modal progress dialog for the run in flight; created just before each run, then closed
        /// and cleared by the completion handler.
        /// </summary>
        private FocusDistanceProgressForm formFocusProgress;
        /// <summary>
        /// Result of the last run; the completion handler sets it, the caller reads it after
        /// ShowDialog returns and then sets it to null.
        /// </summary>
        private CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs m_FocusDistanceMeasurementData;
        /// <summary>
        /// New Guid for each run; the cancel callback passes it so that only the current run is
        /// cancelled.
        /// </summary>
        private Guid asyncFocusMeasurementOperationTaskID;
        /// <summary>
        /// Non-null only while a run is being set up, shown or read back; each caller creates it
        /// and sets it to null at the end.
        /// </summary>
        private CameraFocusDistanceMeasurement m_CameraFocusDistanceMeasurement;

        /// <summary>
        /// Designer container that owns the error provider and both timers; Dispose releases it.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// Next and Back follow the Pages list set in InitializeComponent: start, orientation, box
        /// 1, box 2, read angle, X offset, summary, finish. Page handlers change that order by
        /// setting e.Page.
        /// </summary>
        private Gui.Wizard.Wizard wizard1;
        private WizardPage CameraStartWizPg;
        private WizardPage FirstBoxZHtWizPg;
        private WizardPage SecondBoxZHtWizPg;
        private WizardPage CameraXOffsetWizPg;
        private WizardPage CameraSummaryWizPg;
        private WizardPage CameraFinishedWizPg;
        private Label lblBox2Units;
        private TextBox txtSecondBoxHeightInUserUnits;
        private Label label3;
        private Label lblInstructionsPg3;
        private PictureBox box2HeightPictBox;
        private Label lblBox1Units;
        private TextBox txtFirstBoxHeightInUserUnits;
        private Label label1;
        private Label lblInstructionsPg2;
        private PictureBox box1HeightPictBox;
        private Label lblXScanUnits;
        private TextBox txtCameraXScanOffsetInUserUnits;
        private Label label2;
        private Label lblInstructionsPg4;
        private PictureBox cameraXScanOffsetPictBox;
        private Label lblXScanOffsetUnits;
        private TextBox txtSummaryXScanOffset;
        private Label label5;
        private TextBox txtCameraReadAngle;
        private Label lblFarFocusDistUnits;
        private TextBox txtFarFocusDist;
        private Label label4;
        private Label label6;
        private Label label7;
        private PictureBox topCameraSummaryPictBox;
        /// <summary>
        /// Shared by every check in the form; each sets a message on the field or unit label it
        /// checks and clears it by passing null.
        /// </summary>
        private ErrorProvider errorProviderTopCamWiz;
        /// <summary>
        /// InitializeComponent creates this button hidden and disabled, and btnTestEnvironment the
        /// same way.
        /// </summary>
        private Button btnMeasureBoxHt;
        private WizardPage CameraOrientationWizPg;
        private PictureBox topFrontOrientationPictBox;
        private PictureBox topBackOrientationPictBox;
        private RadioButton topBackRadioBtn;
        private RadioButton topFrontRadioBtn;
        private Button btnTestEnvironment;
        private Header hdrOrientationPg;
        private Header header4;
        private Header header3;
        private Header header2;
        private Header header1;
        private WizardPage CameraReadAngleWizPg;
        private Label label8;
        private TextBox txtBoxCameraReadAngleInDeg;
        private Label lblCameraReadAngle;
        private Header hdrTopCameraReadAngle;
        private Label label9;
        private PictureBox readAnglePictBox;
        private InfoPage infoPage1;
        private InfoContainer infoContainer1;
        private PictureBox box1ImagePictBox;
        private PictureBox box2ImagePictBox;
        private PictureBox XScanOffsetPictBox;
        /// <summary>
        /// Enabled at creation with the default Windows Forms timer interval of 100 ms, so the live
        /// image boxes repaint about ten times a second.
        /// </summary>
        private System.Windows.Forms.Timer imageDisplayTimer;
        /// <summary>
        /// Enabled from creation, so it runs on every page, not only the measurement pages.
        /// </summary>
        private System.Windows.Forms.Timer illuminationTimer;
        private Label lblFinishPgInstructions;
        /// <summary>
        /// Read-only access to the main form for posting messages.
        /// </summary>
        private AV6010Install MainForm
        {
            get
            {
                return m_hMainForm;
            }
        }

        /// <summary>
        /// Order matters here: InitializeComponent must create the controls before any are touched,
        /// and the pose must be read before it is converted into the inch fields that the text
        /// boxes show.
        /// </summary>
        public TopCameraWizard(AV6010Install hMainForm, Camera hCamera)
        {
            m_hMainForm = hMainForm;
            m_hCamera = hCamera;

            // The designer code also subscribes wizard1_CloseFromFinished and wizard1_Load.
            this.InitializeComponent();

            // Two separate reads of the pose: m_DevicePose stays as the reference for box-height
            // limits and focus targets, while m_UpdatedDevicePose collects the new result.
            m_DevicePose = m_hCamera.getDevicePose();
            m_UpdatedDevicePose = m_hCamera.getDevicePose();
            // Seeds the user-unit fields from the stored pose, so the pages open with the current
            // installation values.
            ConvertPoseToUserMeasurements(m_DevicePose, out m_dCameraXScanOffsetInInches, out m_dCameraFocusDistanceAtConveyorInInches, out m_dCameraReadAngleInDegrees);

		    //Set up our event handlers
		    wizard1.CloseFromCancel+=new System.ComponentModel.CancelEventHandler(this.wizard1_CloseFromCancel);
		    // Dispose removes both handlers with new delegates for the same methods, which removes
		    // matching subscriptions.
		    wizard1.CloseFromFinished+=new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);

            // Replaces the designer title with one that names the camera.
            this.Text = "Install Wizard -- " + m_hCamera.ComponentName + " camera";

		    //Title the InfoPage
            infoPage1.PageTitle = "This wizard enables you to determine the location of the " + m_hCamera.ComponentName + " camera." + Environment.NewLine + Environment.NewLine;
		    // Replaces both designer texts on the start page; the title ends with two line breaks
		    // to leave a gap before the text.
		    infoPage1.PageText = "Two calibration boxes of different heights, a focus target, and tape measure are required to complete this wizard." ;

		    //Setup the Gui.Wizard version of our labels
            lblInstructionsPg2.Text = "1) Place calibration box #1 on the conveyor at the Camera.  Box should be placed in the center of the camera's ";
            lblInstructionsPg2.Text += "field of view (FOV) with the focus target visible in the image display window.  ";
            lblInstructionsPg2.Text += Environment.NewLine;
            lblInstructionsPg2.Text += "2) Enter the height of the first calibration box.";
            lblInstructionsPg2.Text += Environment.NewLine;
            lblInstructionsPg2.Text += "3) Then select 'Next'.";
            
            lblInstructionsPg3.Text = "1) Place calibration box #2 on the conveyor at the Camera.  Box should be placed in the center of the camera's ";
            lblInstructionsPg3.Text += "field of view (FOV) with the focus target visible in the image display window.  ";
            lblInstructionsPg3.Text += Environment.NewLine;
            lblInstructionsPg3.Text += "2) Enter the height of the second calibration box.";
            lblInstructionsPg3.Text += Environment.NewLine;
            lblInstructionsPg3.Text += "3) Then select 'Next'.";

            lblInstructionsPg4.Text = "1) Place calibration box on the conveyor at the Camera.  Box should be placed in the center of the camera's ";
            lblInstructionsPg4.Text += "field of view (FOV) with its leading edge just entering the camera's view.  ";
            lblInstructionsPg4.Text += "Use the image view to detect when the box is positioned with its leading edge in the camera's FOV.";
            lblInstructionsPg4.Text += Environment.NewLine;
            lblInstructionsPg4.Text += "2) Measure and enter the distance from the RangerFinder's to camera's scan line.";
            lblInstructionsPg4.Text += Environment.NewLine;
            lblInstructionsPg4.Text += "3) Then select 'Next'.";

            // The finish page text states the two outcomes: Finish saves and Cancel discards.
            lblFinishPgInstructions.Text = "'Finish' button will save calibration results in Tunnel and update camera." + Environment.NewLine + Environment.NewLine;
            lblFinishPgInstructions.Text += "'Cancel' button will discard calibration changes.";

            // The two trailing line breaks leave blank space below the instruction.
            lblCameraReadAngle.Text =  "1) Enter the camera's read angle in degrees as an unsigned value.  Then select 'Next'.";
            lblCameraReadAngle.Text += Environment.NewLine;
            lblCameraReadAngle.Text += Environment.NewLine;

            // Starts the orientation radio buttons from what the camera reports it can see.
            // SetSignOfTopCameraPitchAngle reads topFrontRadioBtn, so this sets the pitch sign
            // used by everything below.
            if (m_hCamera.CanViewPackageBackSide() == true)
            {
                topBackRadioBtn.Checked = true;
            }
            else
            {
                topFrontRadioBtn.Checked = true;
            }

            // The summary Paint handler draws the pose picture through the camera after the
            // picture box has painted this image.
            topCameraSummaryPictBox.Image = InstallApp.Properties.Resources.TopCameraManualLocate;

            // Setting Text fires txtFirstBoxHeightInUserUnits_TextChanged here, which parses the
            // value back, runs the range checks and can already move the camera focus to the
            // preview distance.
            this.txtFirstBoxHeightInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dFirstBoxHeightInInches).ToString("0.0");
            // Fires the second box handler in the same way, checking the 12 in default.
            this.txtSecondBoxHeightInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dSecondBoxHeightInInches).ToString("0.0");
            // Fires CheckIsXScanOffsetIsValid, which reads the one-decimal text back into
            // m_dCameraXScanOffsetInInches, so the stored offset is rounded to 0.1 user unit; for
            // example, 23.46 becomes 23.5.
            this.txtCameraXScanOffsetInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dCameraXScanOffsetInInches).ToString("0.0");
            // One units string labels all five measurement fields.
            string SzUserUnits = Tunnel.GetUserUnitsString();
            this.lblBox1Units.Text = SzUserUnits;
            this.lblBox2Units.Text = SzUserUnits;
            this.lblXScanUnits.Text = SzUserUnits;
            this.lblFarFocusDistUnits.Text = SzUserUnits;
            this.lblXScanOffsetUnits.Text = SzUserUnits;

            // Image multicast and the display window stay open for the whole wizard. Dispose stops
            // them again.
            StartCameraImageDataDisplay();
        }

        /// <summary>
        /// Runs on the wizard control's Load event and centres the form.
        /// </summary>
        private void wizard1_Load(object sender, EventArgs e)
        {
            this.CenterToScreen();
        }

        protected override void Dispose(bool disposing)
        {
            // components is created by InitializeComponent; disposing it also stops and releases
            // both timers.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            // Runs on every Dispose call, not only when disposing is true. This makes sure the
            // camera multicast is stopped whenever the form goes away.
            StopCameraImageDataDisplay();

		    //Remove our event handlers
		    wizard1.CloseFromCancel-= new System.ComponentModel.CancelEventHandler(this.wizard1_CloseFromCancel);
		    wizard1.CloseFromFinished-= new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);

            // Base disposal runs last, after the camera stream and the wizard handlers are
            // released.
            base.Dispose(disposing);
        }

        /// <summary>
        /// The stream starts before the window opens, so the window has data as soon as it shows.
        /// </summary>
        private void StartCameraImageDataDisplay()
        {
            m_hCamera.SetupCameraToMultiCastImageData();

            ShowCameraImageDisplayForm();
        }

        /// <summary>
        /// Reverses the start order: stop the camera stream, then close the window.
        /// </summary>
        private void StopCameraImageDataDisplay()
        {
            m_hCamera.StopCameraMultiCastOfImageData();

            CloseCameraImageDisplayForm();
        }

        private void ShowCameraImageDisplayForm()
        {
            // While the window is open this does nothing, so the measurement handlers can call it
            // unconditionally afterwards.
            if (frmCameraImageDisplay == null)
            {
                // The window gets the camera handle, so it shows that camera's image data.
                frmCameraImageDisplay = new ZALDETIA.AV6010.CameraImageDataDisplay.CameraImageDisplayForm(m_hCamera);
                this.frmCameraImageDisplay.Show();
                // The position is set after Show, near the desktop's top-left corner.
                this.frmCameraImageDisplay.SetDesktopLocation(10, 10);
            }
        }

        private void CloseCameraImageDisplayForm()
        {
            //close the Camera Image Display window
            if (frmCameraImageDisplay != null)
            {
                frmCameraImageDisplay.Close();
                // Cleared so that the next ShowCameraImageDisplayForm creates a new window.
                frmCameraImageDisplay = null;
            }
        }
        /// <summary>
        /// Records how the wizard closed, so FormClosed can tell listeners whether it was finished
        /// or cancelled.
        /// </summary>
        private void wizard1_CloseFromFinished(object sender, EventArgs e)
        {
            m_bWizardClosedFromFinished = true;
        }

        /// <summary>
        /// Clears the flag, so a cancel that follows an earlier finish event reports not finished.
        /// </summary>
        private void wizard1_CloseFromCancel(object sender, System.ComponentModel.CancelEventArgs e)
        {
            m_bWizardClosedFromFinished = false;
        }

        /// <summary>
        /// WizardClosed fires after the form is closed. The finished flag stays false unless
        /// CloseFromFinished ran before.
        /// </summary>
        private void TopCameraWizard_FormClosed(Object sender, System.Windows.Forms.FormClosedEventArgs e)
        {
            //Is the delegate pointing to anything? if so, call it!
            if (WizardClosed != null)
            {
                WizardFormClosedEventArgs args = new WizardFormClosedEventArgs();
                // Copies the flag as it stands when the form closes.
                args.m_bWizardFinished = m_bWizardClosedFromFinished;

                WizardClosed( this, args );
            }
        }

        /// <summary>
        /// Raised by the measurement object when the async run ends. Closing the progress form here
        /// lets the modal ShowDialog in the caller return. The result is stored for the caller to
        /// read after that.
        /// </summary>
        private void cameraFocusDistanceMeasurement_FocusMeasurementCompleted(object sender,
                                                                              CameraFocusDistanceMeasurement.MeasureFocusCompletedEventArgs arg)
        {
            //Turn off the progress indicator
            formFocusProgress.Close();
            // Cleared so that the next run creates its own dialog.
            formFocusProgress = null;

            m_FocusDistanceMeasurementData = arg;
            // A non-zero Status means failure. The caller checks the same field again once the
            // dialog returns.
            if (arg.Status != 0)
            {
                // This error box is shown in addition to the log line that the page handlers add.
                AV6010Install.AV6010_ErrorMessageBox("Unable to measure object's focus distance." + Environment.NewLine + arg.StatusMessage);
            }
        }

        private void cameraFocusDistanceMeasurement_FocusProgressChange(CameraFocusDistanceMeasurement.MeasureFocusProgressChangeEventArgs arg)
        {
            // Passes the percentage, status, current distance, quality score, position count and
            // image data from each report to the dialog's SetProgress.
            formFocusProgress.SetProgress(arg.ProgressPercentage,
                arg.Status,
                arg.CurrentFocusDistanceInInches,
                arg.FocusQualityScore,
                arg.FSMPositionInCounts,
                arg.m_arrImageData);
        }

        /// <summary>
        /// Passed to the progress form as its cancel callback. It cancels only the task whose ID
        /// was issued for the current run. With no measurement running it does nothing. Always
        /// returns 0.
        /// </summary>
        public int CancelFocusMeasurementOperation()
        {
            int iRet = 0;

            if (m_CameraFocusDistanceMeasurement != null)
            {
                // CancelAsync gets the same Guid that was passed to
                // MeasureObjectFocalDistanceAsync.
                m_CameraFocusDistanceMeasurement.CancelAsync(asyncFocusMeasurementOperationTaskID);
            }

            return iRet;
        }

        /// <summary>
        /// Returns the size of pitchAngle with a sign given by mounting: positive for a top-back
        /// camera and negative for a top-front one. For a top camera that can view only one package
        /// side, the user's radio choice decides the sign. The input sign is always thrown away, so
        /// calling this twice gives the same result.
        /// </summary>
        private double SetSignOfTopCameraPitchAngle(double pitchAngle)
        {
            // Stays positive unless the front-mount test below flips it.
            double dRetPitchAngle = Math.Abs(pitchAngle);                   //assume its a negative top back camera

            // Example: a pitch of 30 on a top-front-mounted camera gives -30. On a top camera that
            // sees only one side with Top-Back checked, it stays 30. On a top camera that can view
            // two sides the radio is ignored, so the result is 30 unless IsTopFrontMountedCamera
            // is true.
            if (m_hCamera.IsTopFrontMountedCamera() ||
                (m_hCamera.IsTopMountedCamera() && (m_hCamera.CanViewTwoPackageSides() == false) && topFrontRadioBtn.Checked))
            {
                dRetPitchAngle = -1.0 * dRetPitchAngle;
            }
            return dRetPitchAngle;
        }

        /// <summary>
        /// Builds a pose from user values. Z is the vertical height, far distance * cos(pitch). X
        /// is the offset magnitude. Both are stored in user units. Example: 60 in at -20 degrees
        /// gives Z = 56.4 in. Always returns 0.
        /// </summary>
        private int ConvertUserMeasurementsToPose(double dXScanOffsetInInchesAtConveyor,
                                                  double dCameraFarWorkingDistanceInInches,
                                                  double dCameraReadAngleInDegrees,
                                                  ref TunnelDevicePose cameraPose)
        {
            int iRet = 0;

            // The sign is applied before the cosine, but cos is even, so Z does not depend on it.
            cameraPose.m_dPitch = SetSignOfTopCameraPitchAngle(dCameraReadAngleInDegrees);
            cameraPose.m_dZ = Tunnel.ConvertInchToUserUnits(dCameraFarWorkingDistanceInInches * Math.Cos(cameraPose.m_dPitch * Math.PI / 180.0));
            // X is stored as a magnitude, so the side of the offset is not kept in the pose.
            cameraPose.m_dX = Tunnel.ConvertInchToUserUnits(Math.Abs(dXScanOffsetInInchesAtConveyor));

            return iRet;
        }

        /// <summary>
        /// The inverse of ConvertUserMeasurementsToPose. The far distance is Z / cos(pitch), so
        /// 56.4 in at 20 degrees gives back 60 in. The returned angle is re-signed from the current
        /// orientation, not taken from the pose sign. Always returns 0.
        /// </summary>
        private int ConvertPoseToUserMeasurements (TunnelDevicePose cameraPose,
                                                   out double dXScanOffsetInInchesAtConveyor,
                                                   out double dCameraFarWorkingDistanceInInches,
                                                   out double dCameraReadAngleInDegrees)
        {
            int iRet = 0;

            // Example: a stored pitch of -25 read while Top-Back applies gives 25, for a camera
            // not mounted top-front.
            dCameraReadAngleInDegrees = SetSignOfTopCameraPitchAngle(cameraPose.m_dPitch);
            // Cos is even, so the pitch sign does not change this distance. A pitch of 90 degrees
            // would make the distance blow up.
            dCameraFarWorkingDistanceInInches = Tunnel.ConvertUserUnitsToInches(cameraPose.m_dZ) / Math.Cos(dCameraReadAngleInDegrees * Math.PI / 180.0);
            // X is converted as stored, without taking its magnitude as the forward conversion
            // does.
            dXScanOffsetInInchesAtConveyor = Tunnel.ConvertUserUnitsToInches(cameraPose.m_dX);

            return iRet;
        }

        /// <summary>
        /// Recomputes the working pose from the box data each time the summary page appears, from
        /// either direction, so values typed on the summary earlier are replaced on return. It then
        /// converts the pose back into the inch fields and fills the three summary boxes from them.
        /// </summary>
        private int PrepareSummaryPageContents()
        {
            int iRet = 0;

            // Determine the X (along conveyor direction) scan offset of the camera from the Ranger's scan line.

            // Determine camera's Z mount position (Z) and its camera read angle (T) based upon data entered by the wizard's user.
            if (m_bUserSuppliedReadAngle == true)
            {
                // Pitch is set first because both box height estimates below use its cosine.
                m_UpdatedDevicePose.m_dPitch = SetSignOfTopCameraPitchAngle(m_dCameraReadAngleInDegrees);

                // With a known read angle, each box gives its own camera height: the slanted focus
                // distance times cos(pitch) is the vertical drop to the box top, plus the box
                // height. Example: 50 in at 30 degrees, with a 4 in box, gives 50*0.866 + 4 = 47.3
                // in.
                double dHeight1FromFocus1 = m_dMeasuredFocusDistanceToFirstBoxInInches * Math.Cos(m_UpdatedDevicePose.m_dPitch * Math.PI / 180.0) + m_dFirstBoxHeightInInches;
                double dHeight2FromFocus2 = m_dMeasuredFocusDistanceToSecondBoxInInches * Math.Cos(m_UpdatedDevicePose.m_dPitch * Math.PI / 180.0) + m_dSecondBoxHeightInInches;
                // The two box estimates are averaged so that one noisy measurement pulls Z by only
                // half its error.
                m_UpdatedDevicePose.m_dZ = Tunnel.ConvertInchToUserUnits((dHeight1FromFocus1 + dHeight2FromFocus2) / 2.0);      // m_UpdatedDevicePose.m_dZ in user units
            }
            else
            {
                // Solves the height from two boxes without a read angle. The rise over the
                // focus-distance difference is the tilt cosine c = |dh/df|, and Z = 0.5*(h1 + h2 +
                // c*(f1 + f2)). Example: boxes of 4 and 12 in, focus 60 and 52 in, give c = 1 and
                // Z = 0.5*(16 + 112) = 64 in. Equal focus distances divide by zero here.
                double dZLocationInInches = 0.5 * (m_dSecondBoxHeightInInches + m_dFirstBoxHeightInInches + (Math.Abs((m_dSecondBoxHeightInInches - m_dFirstBoxHeightInInches) / Math.Abs(m_dMeasuredFocusDistanceToSecondBoxInInches - m_dMeasuredFocusDistanceToFirstBoxInInches))) * (m_dMeasuredFocusDistanceToSecondBoxInInches + m_dMeasuredFocusDistanceToFirstBoxInInches)); // dZLocationInInches in inches
                // This holds the cosine, not degrees, until the branch below turns it into an
                // angle. A ratio of 1 or more would be out of range for Acos, so it is taken as a
                // straight-down camera at 0 degrees. Example: c = 0.5 gives Acos(0.5) = 60
                // degrees.
                double dCameraTiltInDegrees = Math.Abs((m_dSecondBoxHeightInInches - m_dFirstBoxHeightInInches) / (m_dMeasuredFocusDistanceToSecondBoxInInches - m_dMeasuredFocusDistanceToFirstBoxInInches));
                // Only a ratio below 1 goes to Acos; 1 or more takes the else branch.
                if (dCameraTiltInDegrees < 1.0)
                {
                    dCameraTiltInDegrees = Math.Acos(dCameraTiltInDegrees) * (180.0 / Math.PI);
                }
                else
                {
                    dCameraTiltInDegrees = 0;
                }

                // Z is stored in user units, like the other pose fields.
                m_UpdatedDevicePose.m_dZ = Tunnel.ConvertInchToUserUnits(dZLocationInInches);                              // m_UpdatedDevicePose.m_dZ in user units
                // The solved tilt is signed the same way as every other pitch.
                m_UpdatedDevicePose.m_dPitch = SetSignOfTopCameraPitchAngle(dCameraTiltInDegrees);
            }

            // Update the camera's X measurement.
            m_UpdatedDevicePose.m_dX = Tunnel.ConvertInchToUserUnits(Math.Abs(m_dCameraXScanOffsetInInches));   // m_UpdatedDevicePose.m_dX in user units

            // Convert the pose data to the user's unit data for immediate and then update the wizard's summary page contents.
            ConvertPoseToUserMeasurements(m_UpdatedDevicePose, out m_dCameraXScanOffsetInInches, out m_dCameraFocusDistanceAtConveyorInInches, out m_dCameraReadAngleInDegrees);
            // The far distance is shown with two decimals, and the X offset below with three.
            txtFarFocusDist.Text = Tunnel.ConvertInchToUserUnits(m_dCameraFocusDistanceAtConveyorInInches).ToString("0.00");
            // Only the magnitude is shown; CheckUserEnteredReadAngleDataIsValid applies the sign
            // again when the text is read. Setting this text fires txtCameraReadAngle_TextChanged,
            // which checks the angle and rebuilds m_UpdatedDevicePose from the inch fields just
            // written.
            txtCameraReadAngle.Text = Math.Abs(m_dCameraReadAngleInDegrees).ToString("0.00");
            txtSummaryXScanOffset.Text = Tunnel.ConvertInchToUserUnits(m_dCameraXScanOffsetInInches).ToString("0.000");
            // Puts the cursor in the far focus box, which has tab index 0 on the page.
            txtFarFocusDist.Focus();
            return iRet;
        }

        /// <summary>
        /// Measures focus distance to the first box from a button. The steps follow
        /// FirstBoxZHtWizPg_CloseFromNext but report the result through message boxes.
        /// </summary>
        private void btnMeasureBoxHt_Click(object sender, EventArgs e)
        {
	        // A new measurement object for each click, with both handlers attached before the run
	        // starts.
	        m_CameraFocusDistanceMeasurement = new CameraFocusDistanceMeasurement(m_hCamera);
            m_CameraFocusDistanceMeasurement.FocusMeasurementCompleted += new CameraFocusDistanceMeasurement.MeasureFocusCompletedEventHandler(cameraFocusDistanceMeasurement_FocusMeasurementCompleted);
            m_CameraFocusDistanceMeasurement.FocusProgressChange += new CameraFocusDistanceMeasurement.MeasureFocusProgressChangeEventHandler(cameraFocusDistanceMeasurement_FocusProgressChange);

            //Start the async operation and open a progress window
            formFocusProgress = new FocusDistanceProgressForm(new FocusDistanceProgressForm.CancelFocusOperation(CancelFocusMeasurementOperation),m_hCamera.ComponentName);

            //Start the async operation
            asyncFocusMeasurementOperationTaskID = Guid.NewGuid();
            // The first box height goes with the request; the result is read once the dialog
            // closes.
            m_CameraFocusDistanceMeasurement.MeasureObjectFocalDistanceAsync(m_dFirstBoxHeightInInches,
                                                                      asyncFocusMeasurementOperationTaskID);

            // Handle the Cancel button
            formFocusProgress.ShowDialog();

            // On failure, m_dMeasuredFocusDistanceToFirstBoxInInches keeps whatever value it had
            // before the click.
            if (m_FocusDistanceMeasurementData.Status == 0)
            {
                m_dMeasuredFocusDistanceToFirstBoxInInches = m_FocusDistanceMeasurementData.ObjectDistanceInInches;
                // On success the measurement's own status text is shown.
                AV6010Install.AV6010_MessageBox( m_FocusDistanceMeasurementData.StatusMessage );
            }
            else
            {
                AV6010Install.AV6010_ErrorMessageBox( m_FocusDistanceMeasurementData.StatusMessage );
            }

            // Remove our event handler.
            m_CameraFocusDistanceMeasurement.FocusMeasurementCompleted -= new CameraFocusDistanceMeasurement.MeasureFocusCompletedEventHandler(cameraFocusDistanceMeasurement_FocusMeasurementCompleted);
            m_CameraFocusDistanceMeasurement.FocusProgressChange -= new CameraFocusDistanceMeasurement.MeasureFocusProgressChangeEventHandler(cameraFocusDistanceMeasurement_FocusProgressChange);
            // Handlers are detached and the objects dropped, so a later run cannot feed a stale
            // result or progress to a closed form.
            m_CameraFocusDistanceMeasurement = null;
            m_FocusDistanceMeasurementData = null;
        }

        private void btnTestEnvironment_Click(object sender, EventArgs e)
        {
            // Passes the last measured first-box distance, which stays 0 until a measurement
            // succeeds.
            m_hCamera.DoEnviromentalCompensation(m_dMeasuredFocusDistanceToFirstBoxInInches);
        }

        /// <summary>
        /// Repaints only the live-image box on the page now shown, so hidden pages cost no paint
        /// work.
        /// </summary>
        private void imageDisplayTimer_Tick(object sender, EventArgs e)
        {
            // Compares the current page by reference; on any other page the three boxes are left
            // alone.
            if (wizard1.Page == FirstBoxZHtWizPg)
            {
                box1ImagePictBox.Invalidate();          //so that it updates with display data as our scanner moves through its scans
            }
            else if (wizard1.Page == SecondBoxZHtWizPg)
            {
                box2ImagePictBox.Invalidate();          //so that it updates with display data as our scanner moves through its scans
            }
            else if (wizard1.Page == CameraXOffsetWizPg)
            {
                XScanOffsetPictBox.Invalidate();        //so that it updates with display data as our scanner moves through its scans
            }
        }

        private void box1ImagePictBox_Paint(object sender, PaintEventArgs e)
        {
            // All three live-image boxes draw through the same camera call, each passing itself as
            // the target.
            m_hCamera.PaintImageDataPicture(box1ImagePictBox, e);
        }

        private void box2ImagePictBox_Paint(object sender, PaintEventArgs e)
        {
            m_hCamera.PaintImageDataPicture(box2ImagePictBox, e);
        }

        private void XScanOffsetPictBox_Paint(object sender, PaintEventArgs e)
        {
            m_hCamera.PaintImageDataPicture(XScanOffsetPictBox, e);
        }

        /// <summary>
        /// Fires every 7 seconds and keeps turning camera illumination back on for as long as the
        /// wizard is open.
        /// </summary>
        private void illuminationTimer_Tick(object sender, EventArgs e)
        {
            if (m_hCamera != null)
            {
                m_hCamera.SetCameraIlluminationMode(true);
            }
        }

//########################## START of Page Event Handlers ##########################

        private void CameraStartWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            // If we don't need the orientation page, Change the next page to the first box page
            if (m_hCamera.CameraReadOrientationNeedsToBeVerified() == false)
            {
                // Skips the orientation page; FirstBoxZHtWizPg_CloseFromBack applies the matching
                // rule for Back.
                e.Page = FirstBoxZHtWizPg;
            }
        }

        private void topFrontOrientationPictBox_Paint(object sender, PaintEventArgs e)
        {
            // The orientation pictures pass only a picture type and no pose.
            m_hCamera.PaintTopCameraPicture(topFrontOrientationPictBox, e, Camera.eTopViewPictureType.FrontReadCamera, null);
        }

        private void topFrontOrientationPictBox_Click(object sender, EventArgs e)
        {
            // Clicking either picture selects its radio button, just as clicking the button would.
            topFrontRadioBtn.Checked = true;
        }

        private void topBackOrientationPictBox_Paint(object sender, PaintEventArgs e)
        {
            m_hCamera.PaintTopCameraPicture(topBackOrientationPictBox, e, Camera.eTopViewPictureType.BackReadCamera, null);
        }

        private void topBackOrientationPictBox_Click(object sender, EventArgs e)
        {
            topBackRadioBtn.Checked = true;
        }

        /// <summary>
        /// Applies the chosen side to the camera at once, before the measurement pages, rather than
        /// at Finish.
        /// </summary>
        private void CameraOrientationWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            if (topFrontRadioBtn.Checked == true)
            {
                // The camera call is made on every Next, even when the choice did not change.
                m_hCamera.SetFrontPackageSideReadEnable();
            }
            else //Back side is checked
            {
                m_hCamera.SetBackPackageSideReadEnable();
            }
        }

        /// <summary>
        /// Resets the choice from the camera's report each time the page is entered forwards;
        /// entering from Back has no handler, so the last choice stays.
        /// </summary>
        private void CameraOrientationWizPg_ShowFromNext(object sender, EventArgs e)
        {
            if (m_hCamera.CanViewPackageBackSide() == true)
            {
                topBackRadioBtn.Checked = true;
            }
            else
            {
                topFrontRadioBtn.Checked = true;
            }
        }

        private void box1HeightPictBox_Paint(object sender, PaintEventArgs e)
        {
            m_hCamera.PaintTopCameraPicture(box1HeightPictBox, e, Camera.eTopViewPictureType.BoxNbr1AtCamera, null);
        }

        /// <summary>
        /// Checks run in a fixed order: below 0 is clamped to 0, above 32 in is clamped to 32, and
        /// anything at or above the stored camera Z is reset to 0. Only a value that passes all
        /// three moves the camera focus.
        /// </summary>
        private void txtFirstBoxHeightInUserUnits_TextChanged(object sender, EventArgs e)
        {
            // Cleared first so that a value that is now valid shows no old error.
            errorProviderTopCamWiz.SetError(lblBox1Units, null);

            try
            {
                double dTemp=0.0;
                // When parsing fails, the stored height stays as it was and only the error is
                // shown.
                if (AV6010Install.parseFractionalData(txtFirstBoxHeightInUserUnits.Text, ref dTemp))
                {
                    m_dFirstBoxHeightInInches = Tunnel.ConvertUserUnitsToInches(dTemp);
                    if (m_dFirstBoxHeightInInches < 0.0)
                    {
                        m_dFirstBoxHeightInInches = 0.0;
                        errorProviderTopCamWiz.SetError(lblBox1Units, "Box height cannot be negative.");
                    }
                    else if (m_dFirstBoxHeightInInches > 32.0)
                    {
                        m_dFirstBoxHeightInInches = 32.0;
                        errorProviderTopCamWiz.SetError(lblBox1Units, "Box height cannot be greater than 32 inches.");
                    }
                    else if (m_dFirstBoxHeightInInches >= Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ))
                    {
                        // A height at or above the reference Z is reset to 0 rather than clamped;
                        // for example, with a reference Z of 30 in, a typed 30 in becomes 0.
                        m_dFirstBoxHeightInInches = 0.0;
                        errorProviderTopCamWiz.SetError(lblBox1Units, "Box height cannot be greater than camera's Z mount position.");
                    }
                    else
                    {
                        // Example of the preview target: reference Z of 60 in, a 12 in box and a
                        // pitch of 20 degrees give (60 - 12) / 0.940 = 51.1 in.
                        errorProviderTopCamWiz.SetError(lblBox1Units, null);

                        // Provide feedback to the user to help position the focus target in the image display window.
                        double dTargetDistanceInInches = (Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ) - m_dFirstBoxHeightInInches) / Math.Cos(m_DevicePose.m_dPitch * Math.PI / 180.0);
                        m_hCamera.SetCameraFocusDistance(dTargetDistanceInInches, true);
                    }
                }
                else
                {
                    errorProviderTopCamWiz.SetError(lblBox1Units, "Invalid numerical format.");
                }
            }
            catch
            {
                // An exception from parsing or from the camera call lands here and zeroes the
                // height.
                m_dFirstBoxHeightInInches = 0.0;
                errorProviderTopCamWiz.SetError(lblBox1Units, "Invalid numerical format.");
            }
        }

        /// <summary>
        /// Each time the page is shown, the stored height is written back to the text box, and the
        /// focus preview is set again for that height.
        /// </summary>
        private void FirstBoxZHtWizPg_ShowFromBack(object sender, EventArgs e)
        {
            // Writing the text also fires the TextChanged handler when the text differs, which
            // repeats the checks and the focus move.
            txtFirstBoxHeightInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dFirstBoxHeightInInches).ToString("0.0");
            txtFirstBoxHeightInUserUnits.Focus();

            // Provide feedback to the user to help position the focus target in the image display window.
            double dTargetDistanceInInches = (Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ) - m_dFirstBoxHeightInInches) / Math.Cos(m_DevicePose.m_dPitch * Math.PI / 180.0);
            m_hCamera.SetCameraFocusDistance(dTargetDistanceInInches, true);
        }

        /// <summary>
        /// Matches ShowFromBack, so entering from either direction refreshes the text and the
        /// preview.
        /// </summary>
        private void FirstBoxZHtWizPg_ShowFromNext(object sender, EventArgs e)
        {
            txtFirstBoxHeightInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dFirstBoxHeightInInches).ToString("0.0");
            txtFirstBoxHeightInUserUnits.Focus();

            // Provide feedback to the user to help position the focus target in the image display window.
            double dTargetDistanceInInches = (Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ) - m_dFirstBoxHeightInInches) / Math.Cos(m_DevicePose.m_dPitch * Math.PI / 180.0);
            m_hCamera.SetCameraFocusDistance(dTargetDistanceInInches, true);
        }

        /// <summary>
        /// Measuring is part of leaving the page. On failure e.Page is set back to the current
        /// page, so the user stays on this page.
        /// </summary>
        private void FirstBoxZHtWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            // The measurement uses the camera's image data, so the display window is closed first
            // and opened again at the end.
            CloseCameraImageDisplayForm();              //Measurement process takes possession of the image/device data, have to close our display

            // Cleared first, so a failed run does not leave an older reading in place.
            m_dMeasuredFocusDistanceToFirstBoxInInches = 0.0;

	        m_CameraFocusDistanceMeasurement = new CameraFocusDistanceMeasurement(m_hCamera);
            m_CameraFocusDistanceMeasurement.FocusMeasurementCompleted += new CameraFocusDistanceMeasurement.MeasureFocusCompletedEventHandler(cameraFocusDistanceMeasurement_FocusMeasurementCompleted);
            m_CameraFocusDistanceMeasurement.FocusProgressChange += new CameraFocusDistanceMeasurement.MeasureFocusProgressChangeEventHandler(cameraFocusDistanceMeasurement_FocusProgressChange);

            //Start the async operation and open a progress window
            formFocusProgress = new FocusDistanceProgressForm(new FocusDistanceProgressForm.CancelFocusOperation(CancelFocusMeasurementOperation),m_hCamera.ComponentName);

            //Start the async operation
            asyncFocusMeasurementOperationTaskID = Guid.NewGuid();
            // The entered box height goes with the request. Each run gets a new task ID, which
            // CancelFocusMeasurementOperation uses.
            m_CameraFocusDistanceMeasurement.MeasureObjectFocalDistanceAsync(m_dFirstBoxHeightInInches,
                                                                      asyncFocusMeasurementOperationTaskID);

            // Handle the Cancel button
            formFocusProgress.ShowDialog();

            // Read after ShowDialog returns, when the completion handler has already stored the
            // result.
            if (m_FocusDistanceMeasurementData.Status == 0)
            {
                m_dMeasuredFocusDistanceToFirstBoxInInches = m_FocusDistanceMeasurementData.ObjectDistanceInInches;
                // Placeholder {1} is used twice, for the units after the height and after the
                // distance.
                string s = String.Format("{0:F1} {1} first box focus distance is: {2:F2} {1}",
                    Tunnel.ConvertInchToUserUnits(m_dFirstBoxHeightInInches),
                    Tunnel.GetUserUnitsString(),
                    Tunnel.ConvertInchToUserUnits(m_dMeasuredFocusDistanceToFirstBoxInInches));

                // Logged on the main form rather than shown in a message box.
                MainForm.addInfoMessage(s);
            }
            else
            {
                MainForm.addErrorMessage( "Failed to measure object focus distance.");
                // Setting the target to the current page keeps the wizard on this page.
                e.Page = wizard1.Page;
            }

            // Remove our event handler.
            m_CameraFocusDistanceMeasurement.FocusMeasurementCompleted -= new CameraFocusDistanceMeasurement.MeasureFocusCompletedEventHandler(cameraFocusDistanceMeasurement_FocusMeasurementCompleted);
            m_CameraFocusDistanceMeasurement.FocusProgressChange -= new CameraFocusDistanceMeasurement.MeasureFocusProgressChangeEventHandler(cameraFocusDistanceMeasurement_FocusProgressChange);
            m_CameraFocusDistanceMeasurement = null;
            m_FocusDistanceMeasurementData = null;

            // Opened again whether or not the run succeeded.
            ShowCameraImageDisplayForm();
        }

        private void FirstBoxZHtWizPg_CloseFromBack(object sender, PageEventArgs e)
        {
            // If we don't need the orientation page, Change the previous page to the start page
            if (m_hCamera.CameraReadOrientationNeedsToBeVerified() == false)
            {
                // Mirrors CameraStartWizPg_CloseFromNext for the Back direction.
                e.Page = CameraStartWizPg;
            }
        }

        private void box2HeightPictBox_Paint(object sender, PaintEventArgs e)
        {
            m_hCamera.PaintTopCameraPicture(box2HeightPictBox, e, Camera.eTopViewPictureType.BoxNbr2AtCamera, null);
        }

        /// <summary>
        /// Follows the same rules as the first box handler; only the message in the catch differs.
        /// </summary>
        private void txtSecondBoxHeightInUserUnits_TextChanged(object sender, EventArgs e)
        {
            errorProviderTopCamWiz.SetError(lblBox2Units, null);

		    try
		    {
                double dTemp=0.0;
                if (AV6010Install.parseFractionalData(txtSecondBoxHeightInUserUnits.Text, ref dTemp))
                {
                    m_dSecondBoxHeightInInches = Tunnel.ConvertUserUnitsToInches(dTemp);
                    if (m_dSecondBoxHeightInInches < 0.0)
                    {
                        m_dSecondBoxHeightInInches = 0.0;
                        errorProviderTopCamWiz.SetError(lblBox2Units, "Box height cannot be negative.");
                    }
                    else if (m_dSecondBoxHeightInInches > 32.0)
                    {
                        m_dSecondBoxHeightInInches = 32.0;
                        errorProviderTopCamWiz.SetError(lblBox2Units, "Box height cannot be greater than 32 inches.");
                    }
                    else if (m_dSecondBoxHeightInInches >= Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ))
                    {
                        // As for the first box, a height at or above the reference Z becomes 0.
                        m_dSecondBoxHeightInInches = 0.0;
                        errorProviderTopCamWiz.SetError(lblBox2Units, "Box height cannot be greater than camera's Z mount position.");
                    }
                    else
                    {
                        // Preview example: reference Z of 60 in, a 12 in box and a pitch of 0 give
                        // 48 in straight down.
                        errorProviderTopCamWiz.SetError(lblBox2Units, null);

                        // Provide feedback to the user to help position the focus target in the image display window.
                        double dTargetDistanceInInches = (Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ) - m_dSecondBoxHeightInInches) / Math.Cos(m_DevicePose.m_dPitch * Math.PI / 180.0);
                        m_hCamera.SetCameraFocusDistance(dTargetDistanceInInches, true);
                    }
                }
                else
                {
                    errorProviderTopCamWiz.SetError(lblBox2Units, "Invalid numerical format.");
                }
            }
		    catch 
		    {
			    m_dSecondBoxHeightInInches = 0.0;
		        // This message asks for a height, where the first box handler reports a format
		        // error.
		        errorProviderTopCamWiz.SetError(lblBox2Units, "Enter a box height.");
		    }
        }

        /// <summary>
        /// Both Show handlers refresh the text and the focus preview in the same way.
        /// </summary>
        private void SecondBoxZHtWizPg_ShowFromBack(object sender, EventArgs e)
        {
            this.txtSecondBoxHeightInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dSecondBoxHeightInInches).ToString("0.0");
            this.txtSecondBoxHeightInUserUnits.Focus();

            // Provide feedback to the user to help position the focus target in the image display window.
            double dTargetDistanceInInches = (Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ) - m_dSecondBoxHeightInInches) / Math.Cos(m_DevicePose.m_dPitch * Math.PI / 180.0);
            m_hCamera.SetCameraFocusDistance(dTargetDistanceInInches, true);
        }

        private void SecondBoxZHtWizPg_ShowFromNext(object sender, EventArgs e)
        {
            this.txtSecondBoxHeightInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dSecondBoxHeightInInches).ToString("0.0");
            this.txtSecondBoxHeightInUserUnits.Focus();

            // Provide feedback to the user to help position the focus target in the image display window.
            double dTargetDistanceInInches = (Tunnel.ConvertUserUnitsToInches(m_DevicePose.m_dZ) - m_dSecondBoxHeightInInches) / Math.Cos(m_DevicePose.m_dPitch * Math.PI / 180.0);
            m_hCamera.SetCameraFocusDistance(dTargetDistanceInInches, true);
        }

        /// <summary>
        /// The same measure-on-Next flow as the first box. In addition, it jumps straight to the X
        /// offset page when no read angle is supplied.
        /// </summary>
        private void SecondBoxZHtWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            CloseCameraImageDisplayForm();              //Measurement process takes possession of the image/device data, have to close our display

            // Cleared before the run, so a failure leaves 0.
            m_dMeasuredFocusDistanceToSecondBoxInInches = 0.0;
	        m_CameraFocusDistanceMeasurement = new CameraFocusDistanceMeasurement(m_hCamera);
            m_CameraFocusDistanceMeasurement.FocusMeasurementCompleted += new CameraFocusDistanceMeasurement.MeasureFocusCompletedEventHandler(cameraFocusDistanceMeasurement_FocusMeasurementCompleted);
            m_CameraFocusDistanceMeasurement.FocusProgressChange += new CameraFocusDistanceMeasurement.MeasureFocusProgressChangeEventHandler(cameraFocusDistanceMeasurement_FocusProgressChange);

            //Start the async operation and open a progress window
            formFocusProgress = new FocusDistanceProgressForm(new FocusDistanceProgressForm.CancelFocusOperation(CancelFocusMeasurementOperation),m_hCamera.ComponentName);

            //Start the async operation
            asyncFocusMeasurementOperationTaskID = Guid.NewGuid();
            // The second box height goes with this request.
            m_CameraFocusDistanceMeasurement.MeasureObjectFocalDistanceAsync(m_dSecondBoxHeightInInches,
                                                                      asyncFocusMeasurementOperationTaskID);

            // Handle the Cancel button
            formFocusProgress.ShowDialog();

            if (m_FocusDistanceMeasurementData.Status == 0)
            {
                m_dMeasuredFocusDistanceToSecondBoxInInches = m_FocusDistanceMeasurementData.ObjectDistanceInInches;
                // Same message format as for the first box.
                string s = String.Format("{0:F1} {1} second box focus distance is: {2:F2} {1}",
                    Tunnel.ConvertInchToUserUnits(m_dSecondBoxHeightInInches),
                    Tunnel.GetUserUnitsString(),
                    Tunnel.ConvertInchToUserUnits(m_dMeasuredFocusDistanceToSecondBoxInInches));

                MainForm.addInfoMessage(s);

                // When the read angle is not supplied, the read-angle page is skipped because the
                // angle is solved from the two boxes instead.
                if (m_bUserSuppliedReadAngle == false)
                {
                    e.Page = CameraXOffsetWizPg;
                }
            }
            else
            {
                MainForm.addErrorMessage( "Failed to measure object focus distance.");
                // Stays on the page; the read-angle skip applies only after a successful run.
                e.Page = wizard1.Page;
            }

            // Remove our event handler.
            m_CameraFocusDistanceMeasurement.FocusMeasurementCompleted -= new CameraFocusDistanceMeasurement.MeasureFocusCompletedEventHandler(cameraFocusDistanceMeasurement_FocusMeasurementCompleted);
            m_CameraFocusDistanceMeasurement.FocusProgressChange -= new CameraFocusDistanceMeasurement.MeasureFocusProgressChangeEventHandler(cameraFocusDistanceMeasurement_FocusProgressChange);
            m_CameraFocusDistanceMeasurement = null;
            m_FocusDistanceMeasurementData = null;

            // Opened again in both outcomes.
            ShowCameraImageDisplayForm();
        }

        /// <summary>
        /// A value above 65 is flagged but not stored, so m_dCameraReadAngleInDegrees keeps its
        /// last valid value. The input sign is ignored, and the stored sign comes from the
        /// orientation.
        /// </summary>
        private void txtBoxCameraReadAngleInDeg_TextChanged(object sender, EventArgs e)
        {
            errorProviderTopCamWiz.SetError(txtBoxCameraReadAngleInDeg, null);

            double dTempCamReadAngleInDeg = 0.0;
            try
            {
                // The typed sign is dropped, so "-30" and "30" both give 30.
                dTempCamReadAngleInDeg = Math.Abs(Convert.ToDouble(this.txtBoxCameraReadAngleInDeg.Text));

                // The test is strictly greater than, so exactly 65 is accepted.
                if (dTempCamReadAngleInDeg > 65.0)
                {
                    this.txtBoxCameraReadAngleInDeg.Focus();
                    errorProviderTopCamWiz.SetError(txtBoxCameraReadAngleInDeg, "Read angle exceeds maximum.");
                }
                else
                {
                    m_dCameraReadAngleInDegrees = SetSignOfTopCameraPitchAngle(dTempCamReadAngleInDeg);
                    // Repaints the preview from the new angle.
                    readAnglePictBox.Invalidate();
                }
            }
            catch 
            {
		        // Empty or non-numeric text lands here, and the stored angle stays unchanged.
		        errorProviderTopCamWiz.SetError(txtBoxCameraReadAngleInDeg, "Enter a read angle.");
                this.txtBoxCameraReadAngleInDeg.Focus();
            }
        }

        /// <summary>
        /// Draws from the current user values through a temporary pose, so typing an angle never
        /// changes m_UpdatedDevicePose.
        /// </summary>
        private void readAnglePictBox_Paint(object sender, PaintEventArgs e)
        {
            // A new temporary pose is built on each paint.
            TunnelDevicePose dummyPose = new TunnelDevicePose();
            ConvertUserMeasurementsToPose(m_dCameraXScanOffsetInInches, m_dCameraFocusDistanceAtConveyorInInches, m_dCameraReadAngleInDegrees, ref dummyPose);

            m_hCamera.PaintTopCameraPicture(readAnglePictBox, e, Camera.eTopViewPictureType.MeasureReadAngle, dummyPose);
        }

        /// <summary>
        /// Runs only on forward entry; returning from the X offset page uses ShowFromBack, which
        /// shows the stored angle instead.
        /// </summary>
        private void CameraReadAngleWizPg_ShowFromNext(object sender, EventArgs e)
        {
            // Example guess: heights of 4 and 12 in with focus distances of 60 and 44 in give (12
            // - 4) / (60 - 44) = 0.5, and Acos 0.5 is 60 degrees. Swapping the distances gives
            // -0.5 and 120 degrees.
            double camReadAngleInDegrees = 0.0;

            // Calculate an initial guess for the camera's read angle based upon data measurements.
            try
            {
                // This guess uses Acos of the height difference over the focus difference. Here
                // the difference is box 1 minus box 2, the opposite order to the one used for the
                // heights. When the ratio falls outside [-1, 1], Acos returns NaN rather than
                // throwing, and the check below catches that.
                camReadAngleInDegrees = Math.Acos((m_dSecondBoxHeightInInches - m_dFirstBoxHeightInInches) / (m_dMeasuredFocusDistanceToFirstBoxInInches - m_dMeasuredFocusDistanceToSecondBoxInInches)) * (180.0 / Math.PI);

                // Falls back to the pitch already held in the updated pose when the box data
                // cannot give an angle. Equal focus distances with unequal heights give an
                // infinite ratio, and Acos turns that into NaN as well.
                if (double.IsNaN(camReadAngleInDegrees) == true)
                {
                    // On first entry this is the pitch read from the camera in the constructor,
                    // unless the summary page has changed it since.
                    camReadAngleInDegrees = m_UpdatedDevicePose.m_dPitch;
                }
                camReadAngleInDegrees = SetSignOfTopCameraPitchAngle(camReadAngleInDegrees);
            }
            catch
            {
                camReadAngleInDegrees = SetSignOfTopCameraPitchAngle(m_UpdatedDevicePose.m_dPitch);
            }
            // The angle goes into the working pose here. m_dCameraReadAngleInDegrees is set by the
            // TextChanged handler that the text write below fires, and only when the value shown
            // is 65 or less.
            m_UpdatedDevicePose.m_dPitch = camReadAngleInDegrees;

            // Provide the feedback to the user and to help position the second focus target in the image display window.
            txtBoxCameraReadAngleInDeg.Text = Math.Abs(m_UpdatedDevicePose.m_dPitch).ToString("0.00");
            txtBoxCameraReadAngleInDeg.Focus();
        }

        private void CameraReadAngleWizPg_ShowFromBack(object sender, EventArgs e)
        {
            // Shows the value held in the field, not the working pose pitch.
            txtBoxCameraReadAngleInDeg.Text = Math.Abs(m_dCameraReadAngleInDegrees).ToString("0.00");
            txtBoxCameraReadAngleInDeg.Focus();
        }

        /// <summary>
        /// This repeats the 65 degree limit and blocks Next when the angle is out of range or
        /// cannot be parsed.
        /// </summary>
        private void CameraReadAngleWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            errorProviderTopCamWiz.SetError(txtBoxCameraReadAngleInDeg, null);

            // The check runs only when the sender is the wizard; with any other sender the page
            // changes unchecked.
            Gui.Wizard.Wizard aWiz = sender as Gui.Wizard.Wizard;
            if (aWiz != null)
            {
                double dTempCamReadAngleInDeg = 0.0;
                try
                {
                    dTempCamReadAngleInDeg = Math.Abs(Convert.ToDouble(this.txtBoxCameraReadAngleInDeg.Text));

                    if (dTempCamReadAngleInDeg > 65.0)
                    {
                        this.txtBoxCameraReadAngleInDeg.Focus();
                        errorProviderTopCamWiz.SetError(txtBoxCameraReadAngleInDeg, "Read angle exceeds maximum.");
                        // Keeps the wizard on this page.
                        e.Page = aWiz.Page;
                    }
                    else
                    {
                        // Stored with its sign, ready for the conversions that follow.
                        m_dCameraReadAngleInDegrees = SetSignOfTopCameraPitchAngle(dTempCamReadAngleInDeg);
                    }
                }
				catch 
				{
					errorProviderTopCamWiz.SetError(txtBoxCameraReadAngleInDeg, "Enter a read angle.");
                    this.txtBoxCameraReadAngleInDeg.Focus();
                    // Keeps the wizard on this page.
                    e.Page = aWiz.Page;
				}
			}
        }

        /// <summary>
        /// Negative offsets are stored as their magnitude but still marked invalid, so Next is
        /// blocked until the text is changed. When parsing fails, the last stored value is kept.
        /// </summary>
        private bool CheckIsXScanOffsetIsValid()
        {
            bool bRetXScanDataIsValid = true;

            errorProviderTopCamWiz.SetError(txtCameraXScanOffsetInUserUnits, null);
            try
            {
                double dTemp=0.0;
                // When parsing fails, the stored offset is kept and only the error is set.
                if (AV6010Install.parseFractionalData(txtCameraXScanOffsetInUserUnits.Text,ref dTemp))
                {
                    // Converted before the sign test, so the test is made in inches.
                    m_dCameraXScanOffsetInInches = Tunnel.ConvertUserUnitsToInches(dTemp);
                    if (m_dCameraXScanOffsetInInches < 0.0)
                    {
                        m_dCameraXScanOffsetInInches = Math.Abs(m_dCameraXScanOffsetInInches);
                        errorProviderTopCamWiz.SetError(txtCameraXScanOffsetInUserUnits, "X Scan offset cannot be negative.");
                        bRetXScanDataIsValid = false;
                    }
                }
                else
                {
                    errorProviderTopCamWiz.SetError(txtCameraXScanOffsetInUserUnits, "Invalid numerical format.");
                    bRetXScanDataIsValid = false;
                }
            }
            catch 
            {
		        // An exception zeroes the stored offset.
		        m_dCameraXScanOffsetInInches = 0.0;
                errorProviderTopCamWiz.SetError(txtCameraXScanOffsetInUserUnits, "Enter X Scan Offset.");
                bRetXScanDataIsValid = false;
            }

            return bRetXScanDataIsValid;
        }

        private void txtCameraXScanOffsetInUserUnits_TextChanged(object sender, EventArgs e)
        {
            // The result is dropped here; it matters only when leaving the page.
            CheckIsXScanOffsetIsValid();
        }

        private void CameraXOffsetWizPg_ShowFromBack(object sender, EventArgs e)
        {
            // Shown with three decimals, unlike the single decimal the constructor uses.
            this.txtCameraXScanOffsetInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dCameraXScanOffsetInInches).ToString("0.000");
            this.txtCameraXScanOffsetInUserUnits.Focus();
        }

        private void CameraXOffsetWizPg_ShowFromNext(object sender, EventArgs e)
        {
            // Matches ShowFromBack.
            this.txtCameraXScanOffsetInUserUnits.Text = Tunnel.ConvertInchToUserUnits(m_dCameraXScanOffsetInInches).ToString("0.000");
            this.txtCameraXScanOffsetInUserUnits.Focus();
        }

        private void cameraXScanOffsetPictBox_Paint(object sender, PaintEventArgs e)
        {
            // Paints from the working pose, which holds the X from the last summary pass.
            m_hCamera.PaintTopCameraPicture(cameraXScanOffsetPictBox, e, Camera.eTopViewPictureType.MeasureXScanOffset, m_UpdatedDevicePose);
        }

        /// <summary>
        /// Mirrors the forward skip: going back returns to the second box page when the read-angle
        /// page was not used.
        /// </summary>
        private void CameraXOffsetWizPg_CloseFromBack(object sender, PageEventArgs e)
        {
            if (m_bUserSuppliedReadAngle == false)
            {
                // Matches the jump that SecondBoxZHtWizPg_CloseFromNext makes in the forward
                // direction.
                e.Page = SecondBoxZHtWizPg;
            }
        }

        private void CameraXOffsetWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            //Check the X offset value entered by the user
            if (!CheckIsXScanOffsetIsValid())
            {
                // Setting the target to this page blocks Next.
                e.Page = CameraXOffsetWizPg;
            }
        }

        private void topCameraSummaryPictBox_Paint(object sender, PaintEventArgs e)
        {
            // The summary picture is drawn from a new pose built from the inch fields, not from
            // m_UpdatedDevicePose.
            TunnelDevicePose aPose = new TunnelDevicePose();
            // update our summary screen information based upon the updated camera read angle
            this.ConvertUserMeasurementsToPose(m_dCameraXScanOffsetInInches, m_dCameraFocusDistanceAtConveyorInInches, m_dCameraReadAngleInDegrees, ref aPose);

            m_hCamera.PaintTopCameraPicture(topCameraSummaryPictBox, e, Camera.eTopViewPictureType.PoseSummary, aPose);
        }

        private void CameraSummaryWizPg_ShowFromBack(object sender, EventArgs e)
        {
            // Recomputes from the box data when returning from the finish page.
            PrepareSummaryPageContents();
        }

        private void CameraSummaryWizPg_ShowFromNext(object sender, EventArgs e)
        {
            // Recomputes from the box data on forward entry.
            PrepareSummaryPageContents();
        }

        /// <summary>
        /// An offset below 10 in is replaced by 10 in, but the text box keeps what the user typed
        /// and the check fails.
        /// </summary>
        private bool CheckUserEnteredXScanOffsetDataIsValid()
        {
            // Starts true; each failure sets it false and marks the field.
            bool bRetIsXScanDataIsValid = true;

            //make sure User entered data values are still valid
            errorProviderTopCamWiz.SetError(txtSummaryXScanOffset, null);

            try
            {
                m_dCameraXScanOffsetInInches = Tunnel.ConvertUserUnitsToInches(Convert.ToDouble(this.txtSummaryXScanOffset.Text));

                if (m_dCameraXScanOffsetInInches < 10.0)
                {
                    this.txtSummaryXScanOffset.Focus();
                    // The replacement changes only the field; because the check returns false,
                    // Next is blocked and the pose is not rebuilt.
                    m_dCameraXScanOffsetInInches = 10.0;
                    errorProviderTopCamWiz.SetError(txtSummaryXScanOffset, "X Scan offset is less than minimum.");
                    bRetIsXScanDataIsValid = false;
                }
            }
            catch
            {
                errorProviderTopCamWiz.SetError(txtSummaryXScanOffset, "Enter X Scan Offset.");
                this.txtSummaryXScanOffset.Focus();
                bRetIsXScanDataIsValid = false;
            }

            return bRetIsXScanDataIsValid;
        }

        /// <summary>
        /// The far distance must lie within the camera's near and far working distance. Both bounds
        /// are checked, so each can set its own error.
        /// </summary>
        private bool CheckUserEnteredFarFocusDataIsValid()
        {
            bool bRetIsFarFocusDataIsValid = true;

            //make sure User entered data values are still valid
            errorProviderTopCamWiz.SetError(txtFarFocusDist, null);

            try
            {
                // Converted to inches before it is compared with the camera's limits, which are in
                // inches.
                m_dCameraFocusDistanceAtConveyorInInches = Tunnel.ConvertUserUnitsToInches(Convert.ToDouble(this.txtFarFocusDist.Text));

                // Both limits come from the camera, and a value equal to either one is accepted.
                if (m_dCameraFocusDistanceAtConveyorInInches > m_hCamera.farWorkingDistanceInInches)
                {
                    this.txtFarFocusDist.Focus();
                    errorProviderTopCamWiz.SetError(txtFarFocusDist, "Far working distance exceeds camera's maximum focus distance.");
                    bRetIsFarFocusDataIsValid = false;
                }

                if (m_dCameraFocusDistanceAtConveyorInInches < m_hCamera.nearWorkingDistanceInInches)
                {
                    this.txtFarFocusDist.Focus();
                    errorProviderTopCamWiz.SetError(txtFarFocusDist, "Far working distance is less than camera's minimum focus distance.");
                    bRetIsFarFocusDataIsValid = false;
                }
            }
            catch
            {
                errorProviderTopCamWiz.SetError(txtFarFocusDist, "Enter Far Working Distance.");
                this.txtFarFocusDist.Focus();
                bRetIsFarFocusDataIsValid = false;
            }

            return bRetIsFarFocusDataIsValid;
        }

        /// <summary>
        /// The summary page allows at most 55 degrees, which is stricter than the 65 allowed on the
        /// read-angle page.
        /// </summary>
        private bool CheckUserEnteredReadAngleDataIsValid()
        {
            bool bRetIsReadAngleDataIsValid = true;

            //make sure User entered data values are still valid
            errorProviderTopCamWiz.SetError(txtCameraReadAngle, null);
            try
            {
                // Read angles for Top Back and Top Front cameras must be negative and positive, respectively.
                m_dCameraReadAngleInDegrees = SetSignOfTopCameraPitchAngle(Convert.ToDouble(this.txtCameraReadAngle.Text));

                // Example: 60 fails here, although the read-angle page accepted it.
                if (Math.Abs(m_dCameraReadAngleInDegrees) > 55.0)
                {
                    this.txtCameraReadAngle.Focus();
                    errorProviderTopCamWiz.SetError(txtCameraReadAngle, "Camera angle is out of range.");
                    bRetIsReadAngleDataIsValid = false;
                }
            }
            catch
            {
                errorProviderTopCamWiz.SetError(txtCameraReadAngle, "Enter camera read angle.");
                this.txtCameraReadAngle.Focus();
                bRetIsReadAngleDataIsValid = false;
            }

            return bRetIsReadAngleDataIsValid;
        }

        /// <summary>
        /// All three checks always run, so every bad field gets its error mark, not only the first
        /// one.
        /// </summary>
        private bool CheckAllUserEnteredSummaryDataIsValid()
        {
            bool bRetAllSummaryDataIsValid = true;

            // The conditional keeps a false once it is set but still calls each check, which a
            // chain of && would not.
            bRetAllSummaryDataIsValid = CheckUserEnteredXScanOffsetDataIsValid() ? bRetAllSummaryDataIsValid : false;
            bRetAllSummaryDataIsValid = CheckUserEnteredFarFocusDataIsValid() ? bRetAllSummaryDataIsValid : false;
            bRetAllSummaryDataIsValid = CheckUserEnteredReadAngleDataIsValid() ? bRetAllSummaryDataIsValid : false;

            return bRetAllSummaryDataIsValid;
        }

        private void CameraSummaryWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            Gui.Wizard.Wizard aWiz = sender as Gui.Wizard.Wizard;
            // With any sender other than the wizard nothing is checked and the pose is not
            // rebuilt.
            if (aWiz != null)
            {
                // Check for all data results
                if (!CheckAllUserEnteredSummaryDataIsValid())
                {
                    // Keeping the current page both blocks Next and marks the failure for the test
                    // that follows.
                    e.Page = aWiz.Page;
                }

                // convert our user entered results into the pose data format
                if (e.Page != aWiz.Page)
                {
                    // Runs only after all checks pass, so Finish writes the pose built from the
                    // values the summary showed.
                    ConvertUserMeasurementsToPose(m_dCameraXScanOffsetInInches, m_dCameraFocusDistanceAtConveyorInInches, m_dCameraReadAngleInDegrees, ref m_UpdatedDevicePose);
                }
            }
        }

        /// <summary>
        /// Rebuilds the working pose on each valid edit, so the summary picture follows the angle
        /// as it is typed.
        /// </summary>
        private void txtCameraReadAngle_TextChanged(object sender, EventArgs e)
        {
            //make sure User entered data values are still valid
            if (CheckUserEnteredReadAngleDataIsValid())
            {
                //convert our data results into the pose and update image
                ConvertUserMeasurementsToPose(m_dCameraXScanOffsetInInches, m_dCameraFocusDistanceAtConveyorInInches, m_dCameraReadAngleInDegrees, ref m_UpdatedDevicePose);

                // Repaints the summary picture with the new angle; when the check fails nothing is
                // rebuilt and the old picture stays.
                topCameraSummaryPictBox.Invalidate();
            }
            return;
        }

        /// <summary>
        /// Commits the result. The pose is written to the camera first. The warnings below do not
        /// stop the save, and the tunnel save runs last.
        /// </summary>
        private void CameraFinishedWizPg_CloseFromNext(object sender, PageEventArgs e)
        {
            // Update the device pose values with our measurements from the user
            m_hCamera.updateDevicePose(m_UpdatedDevicePose);

            //Check the camera's x offset value
            if (m_UpdatedDevicePose.m_dX < Tunnel.ConvertInchToUserUnits(Camera.MinimumCameraXScanOffsetFromRangerInInches))
            {
                // Both sides of the test are in user units, since X was stored in user units.
                MainForm.addWarningMessage(m_hCamera.ComponentName + " camera has an X pose that is less than minimum of " + Tunnel.ConvertInchToUserUnits(Camera.MinimumCameraXScanOffsetFromRangerInInches) + " " + Tunnel.GetUserUnitsString());
            }

            //Check the camera's far working distance which will generate a warning if its exceeded
            double dTempActualFarWorkingDistanceInInches = Tunnel.ConvertUserUnitsToInches(m_UpdatedDevicePose.m_dZ / Math.Cos(m_UpdatedDevicePose.m_dPitch * Math.PI / 180.0));
            // Example: a Z of 56.4 in at a pitch of 20 degrees gives 60 in; the warning fires only
            // when this is greater than the camera's far working distance.
            if (dTempActualFarWorkingDistanceInInches > m_hCamera.farWorkingDistanceInInches)
            {
                MainForm.addWarningMessage(m_hCamera.ComponentName + " camera exceeds its maximum far working distance of " + Tunnel.ConvertInchToUserUnits(m_hCamera.farWorkingDistanceInInches) + " " + Tunnel.GetUserUnitsString());
            }

            //Display a message for end of activity
            string s = string.Format("{0} camera pose updated. X={1}{2}, Z={3}{4}, Pitch={5} degrees.",
                                    m_hCamera.ComponentName,
                                    m_UpdatedDevicePose.m_dX.ToString("0.00"),
                                    Tunnel.GetUserUnitsString(),
                                    m_UpdatedDevicePose.m_dZ.ToString("0.00"),
                                    Tunnel.GetUserUnitsString(),
                                    m_UpdatedDevicePose.m_dPitch.ToString("0.00"));

            // The info line shows X and Z in user units and the pitch with its sign.
            MainForm.addInfoMessage(s);

            // save 
            m_hCamera.CameraReadOrientationVerified();

            // save our data to the tunnel
            ZALDETIA.AV6010.InstallApp.Tunnel.SaveXMLParameterToTunnelCommand saveOnTunnel = new ZALDETIA.AV6010.InstallApp.Tunnel.SaveXMLParameterToTunnelCommand(m_hCamera.Tunnel);
            // Saves parameters to the tunnel only after the camera pose and orientation flag are
            // updated, so the saved data includes them.
            saveOnTunnel.Execute();
        }

//########################## END of Page Event Handlers ##########################

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TopCameraWizard));
            this.errorProviderTopCamWiz = new System.Windows.Forms.ErrorProvider(this.components);
            this.wizard1 = new Gui.Wizard.Wizard();
            this.CameraStartWizPg = new Gui.Wizard.WizardPage();
            this.infoPage1 = new Gui.Wizard.InfoPage();
            this.CameraFinishedWizPg = new Gui.Wizard.WizardPage();
            this.infoContainer1 = new Gui.Wizard.InfoContainer();
            this.lblFinishPgInstructions = new System.Windows.Forms.Label();
            this.CameraSummaryWizPg = new Gui.Wizard.WizardPage();
            this.header4 = new Gui.Wizard.Header();
            this.lblXScanOffsetUnits = new System.Windows.Forms.Label();
            this.txtSummaryXScanOffset = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtCameraReadAngle = new System.Windows.Forms.TextBox();
            this.lblFarFocusDistUnits = new System.Windows.Forms.Label();
            this.txtFarFocusDist = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.topCameraSummaryPictBox = new System.Windows.Forms.PictureBox();
            this.CameraXOffsetWizPg = new Gui.Wizard.WizardPage();
            this.XScanOffsetPictBox = new System.Windows.Forms.PictureBox();
            this.header3 = new Gui.Wizard.Header();
            this.lblXScanUnits = new System.Windows.Forms.Label();
            this.txtCameraXScanOffsetInUserUnits = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.lblInstructionsPg4 = new System.Windows.Forms.Label();
            this.cameraXScanOffsetPictBox = new System.Windows.Forms.PictureBox();
            this.CameraReadAngleWizPg = new Gui.Wizard.WizardPage();
            this.readAnglePictBox = new System.Windows.Forms.PictureBox();
            this.label9 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.txtBoxCameraReadAngleInDeg = new System.Windows.Forms.TextBox();
            this.lblCameraReadAngle = new System.Windows.Forms.Label();
            this.hdrTopCameraReadAngle = new Gui.Wizard.Header();
            this.SecondBoxZHtWizPg = new Gui.Wizard.WizardPage();
            this.box2ImagePictBox = new System.Windows.Forms.PictureBox();
            this.header2 = new Gui.Wizard.Header();
            this.lblBox2Units = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lblInstructionsPg3 = new System.Windows.Forms.Label();
            this.box2HeightPictBox = new System.Windows.Forms.PictureBox();
            this.txtSecondBoxHeightInUserUnits = new System.Windows.Forms.TextBox();
            this.FirstBoxZHtWizPg = new Gui.Wizard.WizardPage();
            this.box1ImagePictBox = new System.Windows.Forms.PictureBox();
            this.header1 = new Gui.Wizard.Header();
            this.btnTestEnvironment = new System.Windows.Forms.Button();
            this.lblInstructionsPg2 = new System.Windows.Forms.Label();
            this.btnMeasureBoxHt = new System.Windows.Forms.Button();
            this.lblBox1Units = new System.Windows.Forms.Label();
            this.txtFirstBoxHeightInUserUnits = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.box1HeightPictBox = new System.Windows.Forms.PictureBox();
            this.CameraOrientationWizPg = new Gui.Wizard.WizardPage();
            this.hdrOrientationPg = new Gui.Wizard.Header();
            this.topBackRadioBtn = new System.Windows.Forms.RadioButton();
            this.topFrontRadioBtn = new System.Windows.Forms.RadioButton();
            this.topBackOrientationPictBox = new System.Windows.Forms.PictureBox();
            this.topFrontOrientationPictBox = new System.Windows.Forms.PictureBox();
            this.imageDisplayTimer = new System.Windows.Forms.Timer(this.components);
            this.illuminationTimer = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderTopCamWiz)).BeginInit();
            ((System.Windows.Forms.Control)(this.wizard1)).SuspendLayout();
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).SuspendLayout();
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).SuspendLayout();
            ((System.Windows.Forms.Control)(this.infoContainer1)).SuspendLayout();
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.topCameraSummaryPictBox)).BeginInit();
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.XScanOffsetPictBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cameraXScanOffsetPictBox)).BeginInit();
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.readAnglePictBox)).BeginInit();
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.box2ImagePictBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.box2HeightPictBox)).BeginInit();
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.box1ImagePictBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.box1HeightPictBox)).BeginInit();
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.topBackOrientationPictBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.topFrontOrientationPictBox)).BeginInit();
            this.SuspendLayout();
            // 
            // errorProviderTopCamWiz
            // 
            this.errorProviderTopCamWiz.ContainerControl = this;
            // 
            // wizard1
            // 
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.CameraFinishedWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.CameraSummaryWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.CameraXOffsetWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.CameraReadAngleWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.SecondBoxZHtWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.FirstBoxZHtWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.CameraOrientationWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Controls.Add(this.CameraStartWizPg);
            ((System.Windows.Forms.Control)(this.wizard1)).Dock = System.Windows.Forms.DockStyle.Fill;
            ((System.Windows.Forms.Control)(this.wizard1)).Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            ((System.Windows.Forms.Control)(this.wizard1)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.wizard1)).Name = "wizard1";
            this.wizard1.Pages.AddRange(new Gui.Wizard.WizardPage[] {
            this.CameraStartWizPg,
            this.CameraOrientationWizPg,
            this.FirstBoxZHtWizPg,
            this.SecondBoxZHtWizPg,
            this.CameraReadAngleWizPg,
            this.CameraXOffsetWizPg,
            this.CameraSummaryWizPg,
            this.CameraFinishedWizPg});
            ((System.Windows.Forms.Control)(this.wizard1)).Size = new System.Drawing.Size(871, 601);
            ((System.Windows.Forms.Control)(this.wizard1)).TabIndex = 0;
            this.wizard1.CloseFromFinished += new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);
            ((System.Windows.Forms.UserControl)(this.wizard1)).Load += new System.EventHandler(this.wizard1_Load);
            // 
            // CameraStartWizPg
            // 
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).Controls.Add(this.infoPage1);
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.CameraStartWizPg.IsFinishPage = false;
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).Name = "CameraStartWizPg";
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).TabIndex = 1;
            this.CameraStartWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.CameraStartWizPg_CloseFromNext);
            // 
            // infoPage1
            // 
            ((System.Windows.Forms.Control)(this.infoPage1)).BackColor = System.Drawing.Color.White;
            ((System.Windows.Forms.Control)(this.infoPage1)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPage1.Image = ((System.Drawing.Image)(resources.GetObject("infoPage1.Image")));
            ((System.Windows.Forms.Control)(this.infoPage1)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.infoPage1)).Name = "infoPage1";
            this.infoPage1.PageText = "This wizard enables you to determine the Camera\'s mount position relative to the " +
                "conveyor.";
            this.infoPage1.PageTitle = "Welcome to Top Camera Installation Wizard";
            ((System.Windows.Forms.Control)(this.infoPage1)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.infoPage1)).TabIndex = 0;
            // 
            // CameraFinishedWizPg
            // 
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).Controls.Add(this.infoContainer1);
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.CameraFinishedWizPg.IsFinishPage = true;
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).Name = "CameraFinishedWizPg";
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).TabIndex = 6;
            this.CameraFinishedWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.CameraFinishedWizPg_CloseFromNext);
            // 
            // infoContainer1
            // 
            ((System.Windows.Forms.Control)(this.infoContainer1)).BackColor = System.Drawing.Color.White;
            ((System.Windows.Forms.Control)(this.infoContainer1)).Controls.Add(this.lblFinishPgInstructions);
            ((System.Windows.Forms.Control)(this.infoContainer1)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoContainer1.Image = ((System.Drawing.Image)(resources.GetObject("infoContainer1.Image")));
            ((System.Windows.Forms.Control)(this.infoContainer1)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.infoContainer1)).Name = "infoContainer1";
            this.infoContainer1.PageTitle = "Completing the Top Camera Installation Wizard";
            ((System.Windows.Forms.Control)(this.infoContainer1)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.infoContainer1)).TabIndex = 0;
            // 
            // lblFinishPgInstructions
            // 
            this.lblFinishPgInstructions.AutoSize = true;
            
            this.lblFinishPgInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblFinishPgInstructions.Location = new System.Drawing.Point(170, 60);
            this.lblFinishPgInstructions.Name = "lblFinishPgInstructions";
            this.lblFinishPgInstructions.Size = new System.Drawing.Size(103, 19);
            this.lblFinishPgInstructions.TabIndex = 8;
            this.lblFinishPgInstructions.Text = "Instructions: ";
            // 
            // CameraSummaryWizPg
            // 
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.header4);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.lblXScanOffsetUnits);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.txtSummaryXScanOffset);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.label5);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.txtCameraReadAngle);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.lblFarFocusDistUnits);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.txtFarFocusDist);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.label4);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.label6);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.label7);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Controls.Add(this.topCameraSummaryPictBox);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.CameraSummaryWizPg.IsFinishPage = false;
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Name = "CameraSummaryWizPg";
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).TabIndex = 5;
            this.CameraSummaryWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.CameraSummaryWizPg_CloseFromNext);
            this.CameraSummaryWizPg.ShowFromBack += new System.EventHandler(this.CameraSummaryWizPg_ShowFromBack);
            this.CameraSummaryWizPg.ShowFromNext += new System.EventHandler(this.CameraSummaryWizPg_ShowFromNext);
            // 
            // header4
            // 
            ((System.Windows.Forms.Control)(this.header4)).BackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.header4)).CausesValidation = false;
            this.header4.Description = "";
            ((System.Windows.Forms.Control)(this.header4)).Dock = System.Windows.Forms.DockStyle.Top;
            this.header4.Image = ((System.Drawing.Image)(resources.GetObject("header4.Image")));
            ((System.Windows.Forms.Control)(this.header4)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.header4)).Name = "header4";
            ((System.Windows.Forms.Control)(this.header4)).Size = new System.Drawing.Size(871, 64);
            ((System.Windows.Forms.Control)(this.header4)).TabIndex = 20;
            this.header4.Title = "Summary";
            // 
            // lblXScanOffsetUnits
            // 
            this.lblXScanOffsetUnits.AutoSize = true;
            this.lblXScanOffsetUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblXScanOffsetUnits.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblXScanOffsetUnits.Location = new System.Drawing.Point(323, 340);
            this.lblXScanOffsetUnits.Name = "lblXScanOffsetUnits";
            this.lblXScanOffsetUnits.Size = new System.Drawing.Size(43, 19);
            this.lblXScanOffsetUnits.TabIndex = 19;
            this.lblXScanOffsetUnits.Text = "units";
            this.lblXScanOffsetUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtSummaryXScanOffset
            // 
            this.txtSummaryXScanOffset.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtSummaryXScanOffset.Location = new System.Drawing.Point(253, 337);
            this.txtSummaryXScanOffset.Name = "txtSummaryXScanOffset";
            this.txtSummaryXScanOffset.Size = new System.Drawing.Size(61, 27);
            this.txtSummaryXScanOffset.TabIndex = 2;
            this.txtSummaryXScanOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.label5.Location = new System.Drawing.Point(323, 297);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(64, 19);
            this.label5.TabIndex = 17;
            this.label5.Text = "degrees";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtCameraReadAngle
            // 
            this.txtCameraReadAngle.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtCameraReadAngle.Location = new System.Drawing.Point(253, 294);
            this.txtCameraReadAngle.Name = "txtCameraReadAngle";
            this.txtCameraReadAngle.Size = new System.Drawing.Size(61, 27);
            this.txtCameraReadAngle.TabIndex = 1;
            this.txtCameraReadAngle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtCameraReadAngle.TextChanged += new System.EventHandler(this.txtCameraReadAngle_TextChanged);
            // 
            // lblFarFocusDistUnits
            // 
            this.lblFarFocusDistUnits.AutoSize = true;
            this.lblFarFocusDistUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblFarFocusDistUnits.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblFarFocusDistUnits.Location = new System.Drawing.Point(323, 254);
            this.lblFarFocusDistUnits.Name = "lblFarFocusDistUnits";
            this.lblFarFocusDistUnits.Size = new System.Drawing.Size(43, 19);
            this.lblFarFocusDistUnits.TabIndex = 15;
            this.lblFarFocusDistUnits.Text = "units";
            this.lblFarFocusDistUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtFarFocusDist
            // 
            this.txtFarFocusDist.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtFarFocusDist.Location = new System.Drawing.Point(253, 251);
            this.txtFarFocusDist.Name = "txtFarFocusDist";
            this.txtFarFocusDist.Size = new System.Drawing.Size(61, 27);
            this.txtFarFocusDist.TabIndex = 0;
            this.txtFarFocusDist.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label4.Location = new System.Drawing.Point(29, 340);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(199, 19);
            this.label4.TabIndex = 13;
            this.label4.Text = "X: Scan Offset at Far Focus";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label6.Location = new System.Drawing.Point(66, 297);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(170, 19);
            this.label6.TabIndex = 12;
            this.label6.Text = "T: Camera Read Angle";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label7.Location = new System.Drawing.Point(70, 254);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(159, 19);
            this.label7.TabIndex = 11;
            this.label7.Text = "F: Far Focus Distance";
            // 
            // topCameraSummaryPictBox
            // 
            this.topCameraSummaryPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.topCameraSummaryPictBox.Location = new System.Drawing.Point(10, 70);
            this.topCameraSummaryPictBox.Name = "topCameraSummaryPictBox";
            this.topCameraSummaryPictBox.Size = new System.Drawing.Size(460, 161);
            this.topCameraSummaryPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.topCameraSummaryPictBox.TabIndex = 1;
            this.topCameraSummaryPictBox.TabStop = false;
            this.topCameraSummaryPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.topCameraSummaryPictBox_Paint);
            // 
            // CameraXOffsetWizPg
            // 
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Controls.Add(this.XScanOffsetPictBox);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Controls.Add(this.header3);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Controls.Add(this.lblXScanUnits);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Controls.Add(this.txtCameraXScanOffsetInUserUnits);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Controls.Add(this.label2);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Controls.Add(this.lblInstructionsPg4);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Controls.Add(this.cameraXScanOffsetPictBox);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.CameraXOffsetWizPg.IsFinishPage = false;
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Name = "CameraXOffsetWizPg";
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).TabIndex = 4;
            this.CameraXOffsetWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.CameraXOffsetWizPg_CloseFromNext);
            this.CameraXOffsetWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.CameraXOffsetWizPg_CloseFromBack);
            this.CameraXOffsetWizPg.ShowFromBack += new System.EventHandler(this.CameraXOffsetWizPg_ShowFromBack);
            this.CameraXOffsetWizPg.ShowFromNext += new System.EventHandler(this.CameraXOffsetWizPg_ShowFromNext);
            // 
            // XScanOffsetPictBox
            // 
            this.XScanOffsetPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.XScanOffsetPictBox.Location = new System.Drawing.Point(32, 230);
            this.XScanOffsetPictBox.Name = "XScanOffsetPictBox";
            this.XScanOffsetPictBox.Size = new System.Drawing.Size(364, 235);
            this.XScanOffsetPictBox.TabIndex = 17;
            this.XScanOffsetPictBox.TabStop = false;
            this.XScanOffsetPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.XScanOffsetPictBox_Paint);
            // 
            // header3
            // 
            ((System.Windows.Forms.Control)(this.header3)).BackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.header3)).CausesValidation = false;
            this.header3.Description = "";
            ((System.Windows.Forms.Control)(this.header3)).Dock = System.Windows.Forms.DockStyle.Top;
            this.header3.Image = ((System.Drawing.Image)(resources.GetObject("header3.Image")));
            ((System.Windows.Forms.Control)(this.header3)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.header3)).Name = "header3";
            ((System.Windows.Forms.Control)(this.header3)).Size = new System.Drawing.Size(871, 64);
            ((System.Windows.Forms.Control)(this.header3)).TabIndex = 16;
            this.header3.Title = "Camera X (along conveyor) Scan Offset";
            // 
            // lblXScanUnits
            // 
            this.lblXScanUnits.AutoSize = true;
            this.lblXScanUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblXScanUnits.Location = new System.Drawing.Point(721, 500);
            this.lblXScanUnits.Name = "lblXScanUnits";
            this.lblXScanUnits.Size = new System.Drawing.Size(43, 19);
            this.lblXScanUnits.TabIndex = 15;
            this.lblXScanUnits.Text = "units";
            // 
            // txtCameraXScanOffsetInUserUnits
            // 
            this.txtCameraXScanOffsetInUserUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtCameraXScanOffsetInUserUnits.Location = new System.Drawing.Point(627, 496);
            this.txtCameraXScanOffsetInUserUnits.Name = "txtCameraXScanOffsetInUserUnits";
            this.txtCameraXScanOffsetInUserUnits.Size = new System.Drawing.Size(84, 27);
            this.txtCameraXScanOffsetInUserUnits.TabIndex = 14;
            this.txtCameraXScanOffsetInUserUnits.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtCameraXScanOffsetInUserUnits.TextChanged += new System.EventHandler(this.txtCameraXScanOffsetInUserUnits_TextChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label2.Location = new System.Drawing.Point(518, 500);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(103, 19);
            this.label2.TabIndex = 13;
            this.label2.Text = "X Scan Offset";
            // 
            // lblInstructionsPg4
            // 
            this.lblInstructionsPg4.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblInstructionsPg4.Location = new System.Drawing.Point(12, 73);
            this.lblInstructionsPg4.Name = "lblInstructionsPg4";
            this.lblInstructionsPg4.Size = new System.Drawing.Size(847, 132);
            this.lblInstructionsPg4.TabIndex = 12;
            this.lblInstructionsPg4.Text = "label1";
            // 
            // cameraXScanOffsetPictBox
            // 
            this.cameraXScanOffsetPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.cameraXScanOffsetPictBox.Location = new System.Drawing.Point(411, 230);
            this.cameraXScanOffsetPictBox.Name = "cameraXScanOffsetPictBox";
            this.cameraXScanOffsetPictBox.Size = new System.Drawing.Size(451, 235);
            this.cameraXScanOffsetPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.cameraXScanOffsetPictBox.TabIndex = 11;
            this.cameraXScanOffsetPictBox.TabStop = false;
            this.cameraXScanOffsetPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.cameraXScanOffsetPictBox_Paint);
            // 
            // CameraReadAngleWizPg
            // 
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Controls.Add(this.readAnglePictBox);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Controls.Add(this.label9);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Controls.Add(this.label8);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Controls.Add(this.txtBoxCameraReadAngleInDeg);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Controls.Add(this.lblCameraReadAngle);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Controls.Add(this.hdrTopCameraReadAngle);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.CameraReadAngleWizPg.IsFinishPage = false;
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Name = "CameraReadAngleWizPg";
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).TabIndex = 8;
            this.CameraReadAngleWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.CameraReadAngleWizPg_CloseFromNext);
            this.CameraReadAngleWizPg.ShowFromBack += new System.EventHandler(this.CameraReadAngleWizPg_ShowFromBack);
            this.CameraReadAngleWizPg.ShowFromNext += new System.EventHandler(this.CameraReadAngleWizPg_ShowFromNext);
            // 
            // readAnglePictBox
            // 
            this.readAnglePictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.readAnglePictBox.Location = new System.Drawing.Point(12, 230);
            this.readAnglePictBox.Name = "readAnglePictBox";
            this.readAnglePictBox.Size = new System.Drawing.Size(372, 235);
            this.readAnglePictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.readAnglePictBox.TabIndex = 16;
            this.readAnglePictBox.TabStop = false;
            this.readAnglePictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.readAnglePictBox_Paint);
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label9.Location = new System.Drawing.Point(231, 499);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(66, 19);
            this.label9.TabIndex = 15;
            this.label9.Text = "Degrees";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label8.Location = new System.Drawing.Point(63, 499);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(90, 19);
            this.label8.TabIndex = 14;
            this.label8.Text = "Read Angle";
            // 
            // txtBoxCameraReadAngleInDeg
            // 
            this.txtBoxCameraReadAngleInDeg.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtBoxCameraReadAngleInDeg.Location = new System.Drawing.Point(155, 495);
            this.txtBoxCameraReadAngleInDeg.Name = "txtBoxCameraReadAngleInDeg";
            this.txtBoxCameraReadAngleInDeg.Size = new System.Drawing.Size(71, 27);
            this.txtBoxCameraReadAngleInDeg.TabIndex = 13;
            this.txtBoxCameraReadAngleInDeg.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtBoxCameraReadAngleInDeg.TextChanged += new System.EventHandler(this.txtBoxCameraReadAngleInDeg_TextChanged);
            // 
            // lblCameraReadAngle
            // 
            this.lblCameraReadAngle.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblCameraReadAngle.Location = new System.Drawing.Point(12, 73);
            this.lblCameraReadAngle.Name = "lblCameraReadAngle";
            this.lblCameraReadAngle.Size = new System.Drawing.Size(847, 132);
            this.lblCameraReadAngle.TabIndex = 12;
            this.lblCameraReadAngle.Text = "label1";
            // 
            // hdrTopCameraReadAngle
            // 
            ((System.Windows.Forms.Control)(this.hdrTopCameraReadAngle)).BackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.hdrTopCameraReadAngle)).CausesValidation = false;
            this.hdrTopCameraReadAngle.Description = "Use this page to enter the camera\'s read angle";
            ((System.Windows.Forms.Control)(this.hdrTopCameraReadAngle)).Dock = System.Windows.Forms.DockStyle.Top;
            this.hdrTopCameraReadAngle.Image = ((System.Drawing.Image)(resources.GetObject("hdrTopCameraReadAngle.Image")));
            ((System.Windows.Forms.Control)(this.hdrTopCameraReadAngle)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.hdrTopCameraReadAngle)).Name = "hdrTopCameraReadAngle";
            ((System.Windows.Forms.Control)(this.hdrTopCameraReadAngle)).Size = new System.Drawing.Size(871, 64);
            ((System.Windows.Forms.Control)(this.hdrTopCameraReadAngle)).TabIndex = 11;
            this.hdrTopCameraReadAngle.Title = "Camera Read Angle";
            // 
            // SecondBoxZHtWizPg
            // 
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Controls.Add(this.box2ImagePictBox);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Controls.Add(this.header2);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Controls.Add(this.lblBox2Units);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Controls.Add(this.label3);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Controls.Add(this.lblInstructionsPg3);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Controls.Add(this.box2HeightPictBox);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Controls.Add(this.txtSecondBoxHeightInUserUnits);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.SecondBoxZHtWizPg.IsFinishPage = false;
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Name = "SecondBoxZHtWizPg";
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).TabIndex = 3;
            this.SecondBoxZHtWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.SecondBoxZHtWizPg_CloseFromNext);
            this.SecondBoxZHtWizPg.ShowFromBack += new System.EventHandler(this.SecondBoxZHtWizPg_ShowFromBack);
            this.SecondBoxZHtWizPg.ShowFromNext += new System.EventHandler(this.SecondBoxZHtWizPg_ShowFromNext);
            // 
            // box2ImagePictBox
            // 
            this.box2ImagePictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.box2ImagePictBox.Location = new System.Drawing.Point(32, 230);
            this.box2ImagePictBox.Name = "box2ImagePictBox";
            this.box2ImagePictBox.Size = new System.Drawing.Size(440, 235);
            this.box2ImagePictBox.TabIndex = 15;
            this.box2ImagePictBox.TabStop = false;
            this.box2ImagePictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.box2ImagePictBox_Paint);
            // 
            // header2
            // 
            ((System.Windows.Forms.Control)(this.header2)).BackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.header2)).CausesValidation = false;
            this.header2.Description = "";
            ((System.Windows.Forms.Control)(this.header2)).Dock = System.Windows.Forms.DockStyle.Top;
            this.header2.Image = ((System.Drawing.Image)(resources.GetObject("header2.Image")));
            ((System.Windows.Forms.Control)(this.header2)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.header2)).Name = "header2";
            ((System.Windows.Forms.Control)(this.header2)).Size = new System.Drawing.Size(871, 64);
            ((System.Windows.Forms.Control)(this.header2)).TabIndex = 14;
            this.header2.Title = "Camera Height, Box #2";
            // 
            // lblBox2Units
            // 
            this.lblBox2Units.AutoSize = true;
            this.lblBox2Units.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblBox2Units.Location = new System.Drawing.Point(724, 499);
            this.lblBox2Units.Name = "lblBox2Units";
            this.lblBox2Units.Size = new System.Drawing.Size(43, 19);
            this.lblBox2Units.TabIndex = 13;
            this.lblBox2Units.Text = "units";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label3.Location = new System.Drawing.Point(542, 499);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(112, 19);
            this.label3.TabIndex = 11;
            this.label3.Text = "Box #2 Height";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblInstructionsPg3
            // 
            this.lblInstructionsPg3.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblInstructionsPg3.Location = new System.Drawing.Point(13, 73);
            this.lblInstructionsPg3.Name = "lblInstructionsPg3";
            this.lblInstructionsPg3.Size = new System.Drawing.Size(847, 132);
            this.lblInstructionsPg3.TabIndex = 10;
            this.lblInstructionsPg3.Text = "label1";
            // 
            // box2HeightPictBox
            // 
            this.box2HeightPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.box2HeightPictBox.Location = new System.Drawing.Point(489, 230);
            this.box2HeightPictBox.Name = "box2HeightPictBox";
            this.box2HeightPictBox.Size = new System.Drawing.Size(372, 235);
            this.box2HeightPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.box2HeightPictBox.TabIndex = 9;
            this.box2HeightPictBox.TabStop = false;
            this.box2HeightPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.box2HeightPictBox_Paint);
            // 
            // txtSecondBoxHeightInUserUnits
            // 
            this.txtSecondBoxHeightInUserUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtSecondBoxHeightInUserUnits.Location = new System.Drawing.Point(662, 495);
            this.txtSecondBoxHeightInUserUnits.Name = "txtSecondBoxHeightInUserUnits";
            this.txtSecondBoxHeightInUserUnits.Size = new System.Drawing.Size(55, 27);
            this.txtSecondBoxHeightInUserUnits.TabIndex = 12;
            this.txtSecondBoxHeightInUserUnits.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtSecondBoxHeightInUserUnits.TextChanged += new System.EventHandler(this.txtSecondBoxHeightInUserUnits_TextChanged);
            // 
            // FirstBoxZHtWizPg
            // 
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.box1ImagePictBox);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.header1);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.btnTestEnvironment);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.lblInstructionsPg2);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.btnMeasureBoxHt);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.lblBox1Units);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.txtFirstBoxHeightInUserUnits);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.label1);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Controls.Add(this.box1HeightPictBox);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.FirstBoxZHtWizPg.IsFinishPage = false;
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Name = "FirstBoxZHtWizPg";
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).TabIndex = 2;
            this.FirstBoxZHtWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.FirstBoxZHtWizPg_CloseFromNext);
            this.FirstBoxZHtWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.FirstBoxZHtWizPg_CloseFromBack);
            this.FirstBoxZHtWizPg.ShowFromBack += new System.EventHandler(this.FirstBoxZHtWizPg_ShowFromBack);
            this.FirstBoxZHtWizPg.ShowFromNext += new System.EventHandler(this.FirstBoxZHtWizPg_ShowFromNext);
            // 
            // box1ImagePictBox
            // 
            this.box1ImagePictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.box1ImagePictBox.Location = new System.Drawing.Point(32, 230);
            this.box1ImagePictBox.Name = "box1ImagePictBox";
            this.box1ImagePictBox.Size = new System.Drawing.Size(440, 235);
            this.box1ImagePictBox.TabIndex = 18;
            this.box1ImagePictBox.TabStop = false;
            this.box1ImagePictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.box1ImagePictBox_Paint);
            // 
            // header1
            // 
            ((System.Windows.Forms.Control)(this.header1)).BackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.header1)).CausesValidation = false;
            this.header1.Description = "";
            ((System.Windows.Forms.Control)(this.header1)).Dock = System.Windows.Forms.DockStyle.Top;
            this.header1.Image = ((System.Drawing.Image)(resources.GetObject("header1.Image")));
            ((System.Windows.Forms.Control)(this.header1)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.header1)).Name = "header1";
            ((System.Windows.Forms.Control)(this.header1)).Size = new System.Drawing.Size(871, 64);
            ((System.Windows.Forms.Control)(this.header1)).TabIndex = 13;
            this.header1.Title = "Camera Height, Box #1";
            // 
            // btnTestEnvironment
            // 
            this.btnTestEnvironment.Enabled = false;
            this.btnTestEnvironment.Location = new System.Drawing.Point(139, 507);
            this.btnTestEnvironment.Name = "btnTestEnvironment";
            this.btnTestEnvironment.Size = new System.Drawing.Size(75, 46);
            this.btnTestEnvironment.TabIndex = 12;
            this.btnTestEnvironment.Text = "Environment Comp";
            this.btnTestEnvironment.UseVisualStyleBackColor = true;
            this.btnTestEnvironment.Visible = false;
            this.btnTestEnvironment.Click += new System.EventHandler(this.btnTestEnvironment_Click);
            // 
            // lblInstructionsPg2
            // 
            this.lblInstructionsPg2.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblInstructionsPg2.Location = new System.Drawing.Point(12, 73);
            this.lblInstructionsPg2.Name = "lblInstructionsPg2";
            this.lblInstructionsPg2.Size = new System.Drawing.Size(847, 132);
            this.lblInstructionsPg2.TabIndex = 7;
            this.lblInstructionsPg2.Text = "label1";
            // 
            // btnMeasureBoxHt
            // 
            this.btnMeasureBoxHt.Enabled = false;
            this.btnMeasureBoxHt.Location = new System.Drawing.Point(27, 507);
            this.btnMeasureBoxHt.Name = "btnMeasureBoxHt";
            this.btnMeasureBoxHt.Size = new System.Drawing.Size(75, 46);
            this.btnMeasureBoxHt.TabIndex = 11;
            this.btnMeasureBoxHt.Text = "Measure Box Ht";
            this.btnMeasureBoxHt.UseVisualStyleBackColor = true;
            this.btnMeasureBoxHt.Visible = false;
            this.btnMeasureBoxHt.Click += new System.EventHandler(this.btnMeasureBoxHt_Click);
            // 
            // lblBox1Units
            // 
            this.lblBox1Units.AutoSize = true;
            this.lblBox1Units.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblBox1Units.Location = new System.Drawing.Point(725, 499);
            this.lblBox1Units.Name = "lblBox1Units";
            this.lblBox1Units.Size = new System.Drawing.Size(43, 19);
            this.lblBox1Units.TabIndex = 10;
            this.lblBox1Units.Text = "units";
            // 
            // txtFirstBoxHeightInUserUnits
            // 
            this.txtFirstBoxHeightInUserUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtFirstBoxHeightInUserUnits.Location = new System.Drawing.Point(663, 495);
            this.txtFirstBoxHeightInUserUnits.Name = "txtFirstBoxHeightInUserUnits";
            this.txtFirstBoxHeightInUserUnits.Size = new System.Drawing.Size(55, 27);
            this.txtFirstBoxHeightInUserUnits.TabIndex = 9;
            this.txtFirstBoxHeightInUserUnits.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtFirstBoxHeightInUserUnits.TextChanged += new System.EventHandler(this.txtFirstBoxHeightInUserUnits_TextChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label1.Location = new System.Drawing.Point(542, 499);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(112, 19);
            this.label1.TabIndex = 8;
            this.label1.Text = "Box #1 Height";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // box1HeightPictBox
            // 
            this.box1HeightPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.box1HeightPictBox.Location = new System.Drawing.Point(489, 230);
            this.box1HeightPictBox.Name = "box1HeightPictBox";
            this.box1HeightPictBox.Size = new System.Drawing.Size(372, 235);
            this.box1HeightPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.box1HeightPictBox.TabIndex = 6;
            this.box1HeightPictBox.TabStop = false;
            this.box1HeightPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.box1HeightPictBox_Paint);
            // 
            // CameraOrientationWizPg
            // 
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Controls.Add(this.hdrOrientationPg);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Controls.Add(this.topBackRadioBtn);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Controls.Add(this.topFrontRadioBtn);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Controls.Add(this.topBackOrientationPictBox);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Controls.Add(this.topFrontOrientationPictBox);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.CameraOrientationWizPg.IsFinishPage = false;
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Name = "CameraOrientationWizPg";
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).Size = new System.Drawing.Size(871, 553);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).TabIndex = 7;
            this.CameraOrientationWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.CameraOrientationWizPg_CloseFromNext);
            this.CameraOrientationWizPg.ShowFromNext += new System.EventHandler(this.CameraOrientationWizPg_ShowFromNext);
            // 
            // hdrOrientationPg
            // 
            ((System.Windows.Forms.Control)(this.hdrOrientationPg)).BackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.hdrOrientationPg)).CausesValidation = false;
            this.hdrOrientationPg.Description = "This page is used to select the angular orientation of a top camera.";
            ((System.Windows.Forms.Control)(this.hdrOrientationPg)).Dock = System.Windows.Forms.DockStyle.Top;
            this.hdrOrientationPg.Image = ((System.Drawing.Image)(resources.GetObject("hdrOrientationPg.Image")));
            ((System.Windows.Forms.Control)(this.hdrOrientationPg)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.hdrOrientationPg)).Name = "hdrOrientationPg";
            ((System.Windows.Forms.Control)(this.hdrOrientationPg)).Size = new System.Drawing.Size(871, 64);
            ((System.Windows.Forms.Control)(this.hdrOrientationPg)).TabIndex = 8;
            this.hdrOrientationPg.Title = "Top Camera Angular Orientation Selector";
            // 
            // topBackRadioBtn
            // 
            this.topBackRadioBtn.AutoSize = true;
            this.topBackRadioBtn.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.topBackRadioBtn.Location = new System.Drawing.Point(567, 325);
            this.topBackRadioBtn.Name = "topBackRadioBtn";
            this.topBackRadioBtn.Size = new System.Drawing.Size(106, 27);
            this.topBackRadioBtn.TabIndex = 7;
            this.topBackRadioBtn.Text = "Top-Back";
            this.topBackRadioBtn.UseVisualStyleBackColor = true;
            // 
            // topFrontRadioBtn
            // 
            this.topFrontRadioBtn.AutoSize = true;
            this.topFrontRadioBtn.Checked = true;
            this.topFrontRadioBtn.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.topFrontRadioBtn.Location = new System.Drawing.Point(143, 325);
            this.topFrontRadioBtn.Name = "topFrontRadioBtn";
            this.topFrontRadioBtn.Size = new System.Drawing.Size(111, 27);
            this.topFrontRadioBtn.TabIndex = 5;
            this.topFrontRadioBtn.TabStop = true;
            this.topFrontRadioBtn.Text = "Top-Front";
            this.topFrontRadioBtn.UseVisualStyleBackColor = true;
            // 
            // topBackOrientationPictBox
            // 
            this.topBackOrientationPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.topBackOrientationPictBox.Location = new System.Drawing.Point(434, 70);
            this.topBackOrientationPictBox.Name = "topBackOrientationPictBox";
            this.topBackOrientationPictBox.Size = new System.Drawing.Size(372, 235);
            this.topBackOrientationPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.topBackOrientationPictBox.TabIndex = 4;
            this.topBackOrientationPictBox.TabStop = false;
            this.topBackOrientationPictBox.Click += new System.EventHandler(this.topBackOrientationPictBox_Click);
            this.topBackOrientationPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.topBackOrientationPictBox_Paint);
            // 
            // topFrontOrientationPictBox
            // 
            this.topFrontOrientationPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.topFrontOrientationPictBox.Location = new System.Drawing.Point(12, 70);
            this.topFrontOrientationPictBox.Name = "topFrontOrientationPictBox";
            this.topFrontOrientationPictBox.Size = new System.Drawing.Size(372, 235);
            this.topFrontOrientationPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.topFrontOrientationPictBox.TabIndex = 2;
            this.topFrontOrientationPictBox.TabStop = false;
            this.topFrontOrientationPictBox.Click += new System.EventHandler(this.topFrontOrientationPictBox_Click);
            this.topFrontOrientationPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.topFrontOrientationPictBox_Paint);
            // 
            // imageDisplayTimer
            // 
            this.imageDisplayTimer.Enabled = true;
            this.imageDisplayTimer.Tick += new System.EventHandler(this.imageDisplayTimer_Tick);
            // 
            // illuminationTimer
            // 
            this.illuminationTimer.Enabled = true;
            this.illuminationTimer.Interval = 7000;
            this.illuminationTimer.Tick += new System.EventHandler(this.illuminationTimer_Tick);
            // 
            // TopCameraWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(871, 601);
            this.Controls.Add(this.wizard1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.Name = "TopCameraWizard";
            this.Text = "Top Camera Install Wizard";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.TopCameraWizard_FormClosed);
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderTopCamWiz)).EndInit();
            ((System.Windows.Forms.Control)(this.wizard1)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.CameraStartWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.CameraFinishedWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.infoContainer1)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.infoContainer1)).PerformLayout();
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.CameraSummaryWizPg)).PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.topCameraSummaryPictBox)).EndInit();
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.CameraXOffsetWizPg)).PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.XScanOffsetPictBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cameraXScanOffsetPictBox)).EndInit();
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.CameraReadAngleWizPg)).PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.readAnglePictBox)).EndInit();
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.SecondBoxZHtWizPg)).PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.box2ImagePictBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.box2HeightPictBox)).EndInit();
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.FirstBoxZHtWizPg)).PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.box1ImagePictBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.box1HeightPictBox)).EndInit();
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.CameraOrientationWizPg)).PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.topBackOrientationPictBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.topFrontOrientationPictBox)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
