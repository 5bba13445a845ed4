/*
 * Runs the RangeFinder setup wizard. It has an info page, a mount-and-height page, a conveyor-edge
 * page and a summary page. The constructor copies the Ranger's current Z, yaw and edge limits into
 * fields, and the page handlers edit only those copies. This form writes them back to the Ranger
 * and saves the tunnel only in the summary page's CloseFromNext handler. Typed and taught
 * distances all go through ParseDistance, which updates a field only when the text is valid, and
 * each page's CloseFromNext parses again and holds the page on failure. FormClosed stops the live
 * timer and raises WizardClosed, telling listeners whether Finish or Cancel ended the wizard.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.AV6010.InstallApp;
using ZALDETIA.AV6010.RangerDataDisplay;


namespace ZALDETIA.AV6010.RangerInstallWizard
{
    /// <summary>
    /// This class displays the RangeFinder wizard that assists the user in setting the
    /// RangeFinder's mounting height above the conveyor and the conveyor region it measures.
    /// </summary>
    public partial class RangerWizardForm : Form
    {
        #region Private data

        private AV6010Install m_hMainForm;          // The main application.
        private Ranger m_hRanger;                   // The RangeFinder
        /// <summary>
        /// Fixed at construction, so readings are always converted against the pose the Ranger held
        /// when the form opened, not against a height the user has since entered; the Ranger keeps
        /// that pose until Finish.
        /// </summary>
        private readonly double m_dRangerZInUserUnits; // Z pose the RangeFinder measures heights with now
        /// <summary>
        /// Starts as the current pose Z and changes only when ParseDistance accepts a height, so it
        /// always holds the last valid value.
        /// </summary>
        private double m_dHeightAboveConveyorInUserUnits; // RangeFinder height above the conveyor in UserUnits
        private double m_dOperatingRangeLeftInUserUnits;  // conveyor region left edge in UserUnits
        private double m_dOperatingRangeRightInUserUnits; // conveyor region right edge in UserUnits
        private bool m_bStandardMount = true;       // standard (yaw 0) or non-standard (yaw 180) mount
        /// <summary>
        /// Set by the wizard's Finish event and cleared by Cancel; a form closed any other way
        /// reports false unless Finish had already fired.
        /// </summary>
        private bool m_bWizardClosedFromFinished = false;
        /// <summary>
        /// One buffer filled by every focus read, both the waiting reads of the teach and read
        /// buttons and the non-waiting reads of the timer; each handler uses it right after its own
        /// fill.
        /// </summary>
        private Ranger.PELRALIORangerFocusData m_FocusData = new Ranger.PELRALIORangerFocusData();
        private Ranger.CodeWordDataEventArgs m_CodeWordData = new Ranger.CodeWordDataEventArgs();

        #endregion

        #region Public delegate and events

        /// <summary>
        /// Delegate used to indicate the wizard form has closed
        /// </summary>
        public delegate void WizardClosedEventHandler(object sender, WizardFormClosedEventArgs e);
        /// <summary>
        /// Event that indicates the wizard form has closed
        /// </summary>
        public event WizardClosedEventHandler WizardClosed;

        #endregion

        #region Constructors

        public RangerWizardForm(AV6010Install hMainForm, Ranger hRanger)
        {
            // Data initialization. The RangeFinder itself is changed only on Finish.
            m_hMainForm = hMainForm;
            m_hRanger = hRanger;
            TunnelDevicePose rangerPose = m_hRanger.getDevicePose();
            m_dRangerZInUserUnits = rangerPose.m_dZ;
            m_dHeightAboveConveyorInUserUnits = rangerPose.m_dZ;
            // Only a yaw within 0.001 of 180 counts as non-standard. For example, 180 gives 0,
            // which is not above 0.001, so the mount is non-standard; 0 gives 180, so it is
            // standard; a yaw of 90 is also taken as standard.
            m_bStandardMount = (Math.Abs(rangerPose.m_dYaw - 180.0) > 0.001);
            // The Ranger keeps its edges in inches; they are edited here in user units and
            // converted back on Finish.
            m_dOperatingRangeLeftInUserUnits = Tunnel.ConvertInchToUserUnits(m_hRanger.OperatingRangeLeftInInches);
            m_dOperatingRangeRightInUserUnits = Tunnel.ConvertInchToUserUnits(m_hRanger.OperatingRangeRightInInches);

            // Must come before the text assignments below, which need the designer-created
            // controls.
            InitializeComponent();

            infoPage1.PageTitle = "This wizard enables you to set the RangeFinder's mounting and the Conveyor region it measures"
                 + Environment.NewLine + Environment.NewLine;
            infoPage1.PageText = "A tape measure and an empty Conveyor are required to complete this wizard.";

            lblMountInstr.Text = "1) Select how the RangeFinder is mounted.";
            lblMountInstr.Text += Environment.NewLine;
            lblMountInstr.Text += "2) With the Conveyor empty under the RangeFinder, select 'Read from RangeFinder', " +
                "or measure and enter the height 'H' of the RangeFinder above the Conveyor's surface.";
            lblMountInstr.Text += Environment.NewLine;
            lblMountInstr.Text += "3) Then select 'Next'.";

            // The limits come from properties that read the Ranger on each access.
            lblMountInfo.Text = "The height above the Conveyor's surface must be from " +
                string.Format("{0:F3} to {1:F3} {2}.", MinimumHeightInUserUnits, MaximumHeightInUserUnits, Tunnel.GetUserUnitsString());

            lblROIInstr.Text = "1) Place a target on the Conveyor against its left edge and select 'Teach Left', " +
                "then against its right edge and select 'Teach Right'; or measure and enter each edge's distance " +
                "from the RangeFinder's center line.";
            lblROIInstr.Text += Environment.NewLine;
            lblROIInstr.Text += "2) Each edge must be no further than " +
                string.Format("{0:F3} {1}", OperatingRangeLimitInUserUnits, Tunnel.GetUserUnitsString()) +
                ". 'Height Map' shows what the RangeFinder sees.";
            lblROIInstr.Text += Environment.NewLine;
            lblROIInstr.Text += "3) Then select 'Next'.";

            lblHeightUnits.Text = Tunnel.GetUserUnitsString();
            lblLeftEdgeUnits.Text = Tunnel.GetUserUnitsString();
            lblRightEdgeUnits.Text = Tunnel.GetUserUnitsString();

            // Load picture boxes
            btnStdMount.Checked = m_bStandardMount;
            btnNonStdMount.Checked = !m_bStandardMount;
            // Called here as well as on mount changes so the pictures match the mount read from
            // the pose.
            ShowMountPictures();
            conveyorROIPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.ConveyorROI;
        }

        #endregion

        #region Private properties and methods

        private AV6010Install MainForm
        {
            get { return m_hMainForm; }
        }

        private double MinimumHeightInUserUnits
        {
            // Reads the Ranger's inch limit on each call, so the check always uses the Ranger's
            // current value.
            get { return Tunnel.ConvertInchToUserUnits(m_hRanger.MinimumHeightAboveConveyorSurfaceInInches); }
        }

        private double MaximumHeightInUserUnits
        {
            get { return Tunnel.ConvertInchToUserUnits(m_hRanger.MaximumHeightAboveConveyorSurfaceInInches); }
        }

        private double OperatingRangeLimitInUserUnits
        {
            get { return Tunnel.ConvertInchToUserUnits(m_hRanger.OperatingRangeLimitInInches); }
        }

        /// <summary>
        /// The RangeFinder reports heights measured with the Z pose it holds now, so over the
        /// empty belt its reading is that pose minus its real height above the conveyor.
        /// The reading is a two's complement value, as a too low pose gives a negative height.
        /// </summary>
        private double HeightAboveConveyorFromReading(Ranger.PELRALIORangerFocusData focusData)
        {
            // The uint reading is cast to int, so a large value becomes negative before
            // conversion. In inches, with a pose Z of 40 and a reading of 12000, the result is 40
            // - 12 = 28. A reading of 0xFFFFFC18 becomes -1000, giving 40 + 1 = 41.
            return m_dRangerZInUserUnits - MilliInchToUserUnits((int)focusData.m_uZHeightInMilliInches);
        }

        private static double MilliInchToUserUnits(int nMilliInches)
        {
            // Divides by 1000.0 so the fraction is kept: 1500 becomes 1.5 inches before the unit
            // conversion, where integer division would give 1.
            return Tunnel.ConvertInchToUserUnits(nMilliInches / 1000.0);
        }

        private void ShowMountPictures()
        {
            // Reads m_bStandardMount, so it must run after every change to that flag.
            rangerMountPictBox.Image = (m_bStandardMount)
                ? ZALDETIA.AV6010.InstallApp.Properties.Resources.RangeFinderStdMount
                : ZALDETIA.AV6010.InstallApp.Properties.Resources.RangeFinderNonStdMount;
            teachROIPictBox.Image = (m_bStandardMount)
                ? ZALDETIA.AV6010.InstallApp.Properties.Resources.TeachConveyerROIStdMount
                : ZALDETIA.AV6010.InstallApp.Properties.Resources.TeachConveyerROINonStdMount;
        }

        /// <summary>
        /// Parses a distance typed in user units; negative entries are taken as their magnitude.
        /// The value is kept only when it parses and lies within dMin..dMax; otherwise the units
        /// label is marked and false is returned.
        /// </summary>
        private bool ParseDistance(TextBox txtDistance, Label lblUnits, double dMinInUserUnits, double dMaxInUserUnits, ref double dValueInUserUnits)
        {
            double dValue = 0;
            string strError = null;
            if (!AV6010Install.parseFractionalData(txtDistance.Text, ref dValue))
            {
                strError = "Invalid numerical format.";
            }
            else if ((Math.Abs(dValue) < dMinInUserUnits) || (Math.Abs(dValue) > dMaxInUserUnits))
            {
                strError = string.Format("Enter a value from {0:F3} to {1:F3} {2}.", dMinInUserUnits, dMaxInUserUnits, Tunnel.GetUserUnitsString());
            }
            else
            {
                // The ref field is written only here. On any failure it keeps its last accepted
                // value, which the page Show handlers put back into the text box.
                dValueInUserUnits = Math.Abs(dValue);
            }
            // The same call marks or clears the error: a null message on success removes any mark
            // left by earlier text.
            errorProviderRangerWiz.SetError(lblUnits, strError);
            return (strError == null);
        }

        /// <summary>
        /// Waits for the next focus datagram. On a timeout the control is marked and false is returned.
        /// </summary>
        private bool ReadRangerFocusData(Control ctrlError)
        {
            // The true argument waits for a datagram, and a return of 0 means one arrived. On any
            // other result the buffer is not trusted and the caller skips its update.
            bool bReceived = (m_hRanger.GetRangerFocusData(m_FocusData, true) == 0);
            errorProviderRangerWiz.SetError(ctrlError, (bReceived) ? null : "No data received from the RangeFinder.");
            return bReceived;
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// Centers the form to the screen when loded.
        /// </summary>
        private void wizard1_Load(object sender, EventArgs e)
        {
            // Centers the form to the screen
            this.CenterToScreen();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // unhook wizard events
            wizard1.CloseFromCancel -= wizard1_CloseFromCancel;
            wizard1.CloseFromFinished -= wizard1_CloseFromFinished;
            base.Dispose(disposing);
        }

        private void wizard1_CloseFromFinished(object sender, EventArgs e)
        {
            m_bWizardClosedFromFinished = true;
        }

        private void wizard1_CloseFromCancel(object sender, CancelEventArgs e)
        {
            m_bWizardClosedFromFinished = false;
        }

        private void RangerWizardForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Stopped before the event is raised, so no tick touches the Ranger or the labels
            // after closing.
            liveDataTimer.Stop();
            // With no subscribers nothing is raised, and the finished flag is simply dropped.
            if (WizardClosed != null)
            {
                WizardFormClosedEventArgs wizardFormClosedEventArgsEx = new WizardFormClosedEventArgs();
                wizardFormClosedEventArgsEx.m_bWizardFinished = m_bWizardClosedFromFinished;
                WizardClosed(this, wizardFormClosedEventArgsEx);
            }
        }

        /// <summary>
        /// Shows the RangeFinder's latest height, edges and code word count without waiting.
        /// </summary>
        private void liveDataTimer_Tick(object sender, EventArgs e)
        {
            // Non-waiting reads whose return values are ignored. When nothing new has come, the
            // labels show what the buffers already hold, from an earlier read or their initial
            // defaults.
            m_hRanger.GetRangerFocusData(m_FocusData, false);
            m_hRanger.GetRangerCodeWordData(m_CodeWordData, false);

            // {2}, the units string, is reused for both distances. In inches, with a pose Z of 40
            // and a raw reading of 12000, the text shows 12.000 read and 28.000 above the
            // conveyor.
            lblLiveHeight.Text = string.Format("RangeFinder reads {0:F3} {2} over the belt: height above Conveyor {1:F3} {2}. Code words found: {3}.",
                MilliInchToUserUnits((int)m_FocusData.m_uZHeightInMilliInches), HeightAboveConveyorFromReading(m_FocusData),
                Tunnel.GetUserUnitsString(), m_CodeWordData.m_uNbrOfCodeWordsFound);
            lblLiveEdges.Text = string.Format("RangeFinder edges: left {0:F3} {2}, right {1:F3} {2}.",
                MilliInchToUserUnits(m_FocusData.m_nLeftEdgeInMilliInches),
                MilliInchToUserUnits(m_FocusData.m_nRightEdgeInMilliInches), Tunnel.GetUserUnitsString());
        }

        private void btnMount_CheckedChanged(object sender, EventArgs e)
        {
            // Both radio buttons share this handler. Reading btnStdMount alone gives the right
            // mount whichever one raised it.
            m_bStandardMount = btnStdMount.Checked;
            ShowMountPictures();
        }

        private void btnReadHeight_Click(object sender, EventArgs e)
        {
            // Blocks until a datagram arrives or the read times out; a timeout marks this button
            // and leaves the text unchanged.
            if (ReadRangerFocusData(btnReadHeight))
            {
                // Raises TextChanged, which checks the height against the limits.
                txtHeight.Text = HeightAboveConveyorFromReading(m_FocusData).ToString("0.000");
            }
        }

        private void txtHeight_TextChanged(object sender, EventArgs e)
        {
            // Runs on every keystroke. Text that is partial or out of range only shows the error
            // mark and leaves the stored height unchanged.
            ParseDistance(txtHeight, lblHeightUnits, MinimumHeightInUserUnits, MaximumHeightInUserUnits, ref m_dHeightAboveConveyorInUserUnits);
        }

        private void RFMountWizPg_Show(object sender, EventArgs e)
        {
            // Reloading the text discards any unparsed text and shows the last accepted value.
            txtHeight.Text = m_dHeightAboveConveyorInUserUnits.ToString("0.000");
            txtHeight.Focus();
        }

        private void RFMountWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            // Stay on the current page when the height is invalid or outside the limits.
            Gui.Wizard.Wizard wizard = sender as Gui.Wizard.Wizard;
            // Checks only when the sender is a Wizard; any other sender lets the page advance
            // unchecked.
            if ((wizard != null) &&
                !ParseDistance(txtHeight, lblHeightUnits, MinimumHeightInUserUnits, MaximumHeightInUserUnits, ref m_dHeightAboveConveyorInUserUnits))
            {
                txtHeight.Focus();
                e.Page = wizard.Page;
            }
        }

        private void btnTeachLeft_Click(object sender, EventArgs e)
        {
            // The picture changes before the read, so it changes even when the read times out.
            conveyorROIPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.ConveyorROILeftSide;
            if (ReadRangerFocusData(btnTeachLeft))
            {
                // The sign is dropped: a left edge of -12500 milli-inches becomes 12.500 in
                // inches. Setting the text raises TextChanged, which checks the value against the
                // limit.
                txtLeftEdge.Text = Math.Abs(MilliInchToUserUnits(m_FocusData.m_nLeftEdgeInMilliInches)).ToString("0.000");
            }
        }

        private void btnTeachRight_Click(object sender, EventArgs e)
        {
            conveyorROIPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.ConveyorROIRightSide;
            if (ReadRangerFocusData(btnTeachRight))
            {
                // Same as the left edge. An edge beyond the limit still fills the box, but the
                // parse rejects it and the error mark shows.
                txtRightEdge.Text = Math.Abs(MilliInchToUserUnits(m_FocusData.m_nRightEdgeInMilliInches)).ToString("0.000");
            }
        }

        private void txtLeftEdge_Enter(object sender, EventArgs e)
        {
            conveyorROIPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.ConveyorROILeftSide;
        }

        private void txtRightEdge_Enter(object sender, EventArgs e)
        {
            conveyorROIPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.ConveyorROIRightSide;
        }

        private void txtLeftEdge_TextChanged(object sender, EventArgs e)
        {
            // A minimum of 0 means only the operating-range limit is checked.
            ParseDistance(txtLeftEdge, lblLeftEdgeUnits, 0, OperatingRangeLimitInUserUnits, ref m_dOperatingRangeLeftInUserUnits);
        }

        private void txtRightEdge_TextChanged(object sender, EventArgs e)
        {
            ParseDistance(txtRightEdge, lblRightEdgeUnits, 0, OperatingRangeLimitInUserUnits, ref m_dOperatingRangeRightInUserUnits);
        }

        private void btnHeightMap_Click(object sender, EventArgs e)
        {
            // Modal, and the using block disposes the display form once it closes.
            using (RangerDataDisplayForm frmRangerDataDisplay = new RangerDataDisplayForm(m_hRanger))
            {
                frmRangerDataDisplay.ShowDialog(this);
            }
        }

        private void RFConveyorROIWizPg_Show(object sender, EventArgs e)
        {
            // Reloading the text discards any unparsed text and shows the last accepted values.
            txtLeftEdge.Text = m_dOperatingRangeLeftInUserUnits.ToString("0.000");
            txtRightEdge.Text = m_dOperatingRangeRightInUserUnits.ToString("0.000");
            // Puts back the neutral picture, which teaching an edge or focusing an edge box
            // replaces.
            conveyorROIPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.ConveyorROI;
        }

        private void RFConveyorROIWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            // Both edges are checked so both error marks show; any failure keeps the page open.
            Gui.Wizard.Wizard wizard = sender as Gui.Wizard.Wizard;
            if (wizard != null)
            {
                // Both parses are separate statements, so the second runs even when the first
                // fails.
                bool bRightValid = ParseDistance(txtRightEdge, lblRightEdgeUnits, 0, OperatingRangeLimitInUserUnits, ref m_dOperatingRangeRightInUserUnits);
                bool bLeftValid = ParseDistance(txtLeftEdge, lblLeftEdgeUnits, 0, OperatingRangeLimitInUserUnits, ref m_dOperatingRangeLeftInUserUnits);
                if (!bLeftValid || !bRightValid)
                {
                    ((bLeftValid) ? txtRightEdge : txtLeftEdge).Focus();
                    e.Page = wizard.Page;
                }
            }
        }

        private void RFFinishWizPg_ShowFromNext(object sender, EventArgs e)
        {
            // Built from this form's fields, not the Ranger, so it shows exactly what Finish will
            // write. It is rebuilt each time the page is shown from Next.
            lblFinishPgInstructions.Text = "RangeFinder Configuration Summary";
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += (m_bStandardMount) ? "RangeFinder has a standard mount." : "RangeFinder has a non-standard mount.";
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "RangeFinder height above the Conveyor is: " +
                    string.Format("{0:F3} {1}.", m_dHeightAboveConveyorInUserUnits, Tunnel.GetUserUnitsString());
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Conveyor region left edge is: " +
                    string.Format("{0:F3} {1}.", m_dOperatingRangeLeftInUserUnits, Tunnel.GetUserUnitsString());
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Conveyor region right edge is: " +
                    string.Format("{0:F3} {1}.", m_dOperatingRangeRightInUserUnits, Tunnel.GetUserUnitsString());
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Select 'Finish' to accept and save RangeFinder configuration.";
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Select 'Back' to modify the RangeFinder configuration.";
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Select 'Cancel' to discard the RangeFinder configuration.";
        }

        private void RFFinishWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            // The RangeFinder is changed only here, on Finish: Z is its height above the
            // conveyor and the yaw tells its mount (0 standard, 180 non-standard).
            TunnelDevicePose rangerPose = m_hRanger.getDevicePose();
            // The pose is read fresh and only Z and yaw are changed, so its other components pass
            // through unchanged to updateDevicePose.
            rangerPose.m_dZ = m_dHeightAboveConveyorInUserUnits;
            // The mount is always written as exactly 0 or 180, so a pose that was, say, 90 becomes
            // 0.
            rangerPose.m_dYaw = (m_bStandardMount) ? 0.0 : 180.0;
            m_hRanger.updateDevicePose(rangerPose);
            // Edges are converted back to inches, the units the Ranger stores.
            m_hRanger.OperatingRangeLeftInInches = Tunnel.ConvertUserUnitsToInches(m_dOperatingRangeLeftInUserUnits);
            m_hRanger.OperatingRangeRightInInches = Tunnel.ConvertUserUnitsToInches(m_dOperatingRangeRightInUserUnits);

            // Reads the values back from the Ranger after the update, so the message shows what
            // the Ranger now holds rather than the form's copies.
            string sMsg = String.Format("RangeFinder configuration updated. Height={0:F3}, Left={1:F3}, Right={2:F3} {3}, Yaw={4:F2}.",
                                        m_hRanger.getDevicePose().m_dZ,
                                        Tunnel.ConvertInchToUserUnits(m_hRanger.OperatingRangeLeftInInches),
                                        Tunnel.ConvertInchToUserUnits(m_hRanger.OperatingRangeRightInInches),
                                        Tunnel.GetUserUnitsString(),
                                        m_hRanger.getDevicePose().m_dYaw);
            MainForm.addInfoMessage(sMsg);
            // save these params to the tunnel
            Tunnel.SaveXMLParameterToTunnelCommand saveCommand = new Tunnel.SaveXMLParameterToTunnelCommand(m_hMainForm.Tunnel);
            saveCommand.Execute();
        }

        #endregion
    }
}
