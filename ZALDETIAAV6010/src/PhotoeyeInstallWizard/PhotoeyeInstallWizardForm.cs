/*
 * Runs a three-page wizard (start, configure, finish) that edits the tunnel photoeye's distance to
 * the scan line, its debounce distance and its package-present active level. The constructor
 * copies the photoeye's current values into private fields. The TextChanged handlers and the
 * configure page's Next handler parse the text boxes back into those fields, flag bad input with
 * the error provider, and hold the wizard on the configure page when needed. The finish page
 * summarises the fields. Only the finish page's Next handler writes them back to the photoeye,
 * logs a message on the main form and runs a save command against the tunnel. Closing the form
 * raises WizardClosed, reporting whether the Finish path was taken.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.AV6010.InstallApp;


namespace ZALDETIA.AV6010.PhotoeyeInstallWizard
{
    /// <summary>
    /// This class displays the photoeye wizard that  assists the 
    /// user in configuring and setting up the photoeye to trigger the tunnel
    /// </summary>
    public partial class PhotoeyeInstallWizardForm : Form
    {
        #region Private data

        private AV6010Install m_hMainForm;          // The main application.
        private ZALDETIA.AV6010.InstallApp.Photoeye m_hPhotoeye;  // The photoeye
        private double m_dDistanceToScanLineInUserUnits; // photoeye to scanline in UserUnits
        private double m_dPhotoeyeDebounceDistanceInUserUnits; // photoeye debounce distance in UserUnits
        /// <summary>
        /// Set once in the constructor to 5 inches converted to user units. It is both the figure
        /// quoted on the configure page and the threshold for the finish-page warning when D minus
        /// debounce falls below it.
        /// </summary>
        private readonly double m_dPhotoeyeMountedToCloseDistanceInUserUnits; // minimum distance from mounting surface to nearest photoeye edge according to sensor specifications
        /// <summary>
        /// Loaded from the photoeye in the constructor. After that it is refreshed from the Low
        /// radio button only when the configure page is left with Next and the sender is the
        /// wizard.
        /// </summary>
        private bool m_bPhotoeyeActiveLow = true; // package present level is active low
        /// <summary>
        /// Set true only by the wizard's CloseFromFinished handler and false by CloseFromCancel. It
        /// starts false, so a form closed any other way reports that the wizard did not finish.
        /// </summary>
        private bool m_bWizardClosedFromFinished = false;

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

        #region Public and protected methods

        /// <summary>
        /// Gets the application main form.
        /// </summary>
        /// <value>The application main form.</value>
        private AV6010Install MainForm
        {
            get
            {
                return m_hMainForm;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Order matters here: the fields are loaded from the photoeye before InitializeComponent
        /// and before the text boxes are filled. Assigning the boxes' Text fires the TextChanged
        /// handlers, which re-parse the text into the same fields and range-check debounce against
        /// the already loaded distance.
        /// </summary>
        public PhotoeyeInstallWizardForm(AV6010Install hMainForm)
        {
            // Data initialization
            m_hMainForm = hMainForm;
            // Changes stay in the fields below until the finish page's Next handler copies them
            // onto this photoeye instance.
            m_hPhotoeye = m_hMainForm.Tunnel.getPhotoeye;
            m_dDistanceToScanLineInUserUnits = m_hPhotoeye.DistanceToScanLineInUserUnits;
            m_dPhotoeyeDebounceDistanceInUserUnits = m_hPhotoeye.PhotoeyeDebounceDistanceInUserUnits;

            m_bPhotoeyeActiveLow = (m_hPhotoeye.PackagePresentActiveLevel ==
                                    Photoeye.ePhotoeyeActiveLevel.Low);

            // Converting the fixed 5-inch minimum into user units keeps every comparison and
            // displayed figure in the same unit system as the two distances.
            m_dPhotoeyeMountedToCloseDistanceInUserUnits = Tunnel.ConvertInchToUserUnits(5); // 5 inches

            InitializeComponent();

            // hook wizard events
            wizard1.CloseFromCancel += wizard1_CloseFromCancel;
            wizard1.CloseFromFinished += wizard1_CloseFromFinished;

            // The designer's start-page title and text are replaced here at run time.
            infoPage1.PageTitle = "This wizard enables you to set the Photoeye's position and configuration in the Tunnel"
                 + Environment.NewLine + Environment.NewLine;
            infoPage1.PageText = "A tape measure is required to complete this wizard.";

            lblPhotoeyeConfigInstr.Text = "1) Measure and enter the distance 'D' along the conveyor from " +
                "the Photoeye to the Focus Source's scan line.";
            lblPhotoeyeConfigInstr.Text += Environment.NewLine;

            lblPhotoeyeConfigInstr.Text += "2) Enter the Photoeye debounce distance.";
            lblPhotoeyeConfigInstr.Text += Environment.NewLine;

            lblPhotoeyeConfigInstr.Text += "3) Select the Photoeye's package present (Active) level.";
            lblPhotoeyeConfigInstr.Text += Environment.NewLine;

            lblPhotoeyeConfigInstr.Text += "4) Then select 'Next'.";

            // lblInfo is built only once, so the recommended gap it shows is the constructor-time
            // value with two decimals, for example 5 becoming 5.00, followed by the user-units
            // string.
            lblInfo.Text = "Debounce distance should always be a positive value and less than the distance to scan line 'D'.";
            lblInfo.Text += Environment.NewLine;
            lblInfo.Text += Environment.NewLine;
            lblInfo.Text += "It's recommended that the difference between these two "
                         + "distances be at least " + string.Format("{0:F2}", m_dPhotoeyeMountedToCloseDistanceInUserUnits) + string.Format(" {0}",Tunnel.GetUserUnitsString()) 
                         + ".";
            lblInfo.Text += Environment.NewLine;
            lblInfo.Text += Environment.NewLine;
            // Debounce is shown with two decimals here, but the configure page's Show handlers
            // later use three; D uses three in both places.
            txtPhotoeyeDebounce.Text = m_dPhotoeyeDebounceDistanceInUserUnits.ToString("0.00");
            txtPhotoeyeDist.Text     = m_dDistanceToScanLineInUserUnits.ToString("0.000");
            // Exactly one radio button starts checked, so the configure page always has an active
            // level to read.
            btnPEActiveLow.Checked   = m_bPhotoeyeActiveLow;
            btnPEActiveHigh.Checked  = !m_bPhotoeyeActiveLow;

            // Load picture boxes
            this.photoeyeLayoutPictBox.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.PhotoeyeConfiguration;
            // Both unit labels also act as anchors for the error provider's icons, which is why
            // validation errors are set on them rather than on the text boxes.
            lblPhotoeyeDebounceUnits.Text = Tunnel.GetUserUnitsString();
            lblPhotoeyeDistanceUnits.Text = Tunnel.GetUserUnitsString();

        }

        #endregion

        #region Event handlers


        /// <summary>
        /// Centers the form to the screen when loded.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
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
            // components also owns the error provider, which InitializeComponent created with this
            // container, so disposing the container disposes it as well.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // unhook wizard events
            wizard1.CloseFromCancel -= wizard1_CloseFromCancel;
            // The close handlers are detached before the base class disposes the controls.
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

        /// <summary>
        /// Runs whichever way the form closed. Subscribers get m_bWizardFinished true only when the
        /// wizard's Finish close came first. With no subscribers nothing is raised.
        /// </summary>
        private void PhotoeyeInstallWizard_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (WizardClosed != null)
            {
                WizardFormClosedEventArgs wizardFormClosedEventArgsEx = new WizardFormClosedEventArgs();
                wizardFormClosedEventArgsEx.m_bWizardFinished = m_bWizardClosedFromFinished;
                WizardClosed(this, wizardFormClosedEventArgsEx);
            }           
        }

        /// <summary>
        /// Rewrites both boxes from the stored fields. This fires the TextChanged handlers, so each
        /// field is re-parsed from its three-decimal text; a D of 12.3456 shows as 12.346, and the
        /// field then holds what parseFractionalData makes of that.
        /// </summary>
        private void PEConfigureWizPg_ShowFromBack(object sender, EventArgs e)
        {

            txtPhotoeyeDebounce.Text = m_dPhotoeyeDebounceDistanceInUserUnits.ToString("0.000");
            txtPhotoeyeDist.Text     = m_dDistanceToScanLineInUserUnits.ToString("0.000");
            txtPhotoeyeDist.Focus();
        }

        /// <summary>
        /// Same refresh as the Back path, so entering the page from the start page shows the
        /// photoeye's loaded values with three decimals.
        /// </summary>
        private void PEConfigureWizPg_ShowFromNext(object sender, EventArgs e)
        {
            txtPhotoeyeDebounce.Text = m_dPhotoeyeDebounceDistanceInUserUnits.ToString("0.000");
            txtPhotoeyeDist.Text = m_dDistanceToScanLineInUserUnits.ToString("0.000");
            txtPhotoeyeDist.Focus();
        }

        /// <summary>
        /// Both error marks are cleared first, so only problems found in this pass remain. Both
        /// boxes are parsed even when the first fails, so the user sees every error at once. Any
        /// failure points e.Page back at the current page.
        /// </summary>
        private void PEConfigureWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, null);
            errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, null);
   
            // Stay on the current page when an entry is invalid.
            Gui.Wizard.Wizard wizard = sender as Gui.Wizard.Wizard;
            // When the sender is not the wizard, nothing is validated and the active level is not
            // read, so the page change goes ahead.
            if (wizard != null)
            {
                // The same variable receives both parses. A failed parse leaves the matching field
                // at the value it already held, often one set by the TextChanged handler.
                double dPhotoeyeParam = 0d; // holds photoeye parameters
                m_bPhotoeyeActiveLow = btnPEActiveLow.Checked; 
                try
                {
                    // parseFractionalData signals bad text either by returning false or by
                    // throwing. Both outcomes mark the debounce units label, with different
                    // messages.
                    if (AV6010Install.parseFractionalData(txtPhotoeyeDebounce.Text, ref dPhotoeyeParam))
                    {
                        // get the absolute value so user can enter negatives
                        m_dPhotoeyeDebounceDistanceInUserUnits = Math.Abs(dPhotoeyeParam);
                    }
                    else
                    {
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, "Invalid numerical format.");
                        txtPhotoeyeDebounce.Focus();
                        e.Page = wizard.Page;
                    }
                }
                catch
                {
                    errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, "Enter a valid photoeye debounce distance.");
                    txtPhotoeyeDebounce.Focus();
                    e.Page = wizard.Page;
                }

                try
                {
                    // Same two failure paths as the debounce parse, reported on the distance units
                    // label.
                    if (AV6010Install.parseFractionalData(txtPhotoeyeDist.Text, ref dPhotoeyeParam))
                    {
                        // get the absolute value so user can enter negatives, distance to scan line can't be negative
                        m_dDistanceToScanLineInUserUnits = Math.Abs(dPhotoeyeParam);
                    }
                    else
                    {
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, "Invalid numerical format.");
                        txtPhotoeyeDist.Focus();
                        e.Page = wizard.Page;
                    }
                }
                catch
                {
                    errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, "Enter a valid photoeye to scan line distance 'D'.");
                    txtPhotoeyeDist.Focus();
                    e.Page = wizard.Page;
                }

                // Compares the stored values after both parses. A debounce of 12 with a D of 10
                // keeps the page and marks the distance label. Equal values pass because the test
                // is strict.
                if (m_dPhotoeyeDebounceDistanceInUserUnits > m_dDistanceToScanLineInUserUnits)
                {
                    errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, "Photoeye debounce must be less than distance to scan line 'D'.");
                    txtPhotoeyeDist.Focus();
                    e.Page = wizard.Page;
                }
            }
        }

        /// <summary>
        /// Runs on every edit of the D box. A successful parse updates the field at once, so later
        /// range checks see the latest D even before Next is pressed. Only the distance label is
        /// updated, so a range error already on the debounce label stays until that box changes or
        /// Next clears it.
        /// </summary>
        private void txtPhotoeyeDist_TextChanged(object sender, EventArgs e)
        {
            double dDist = 0;
            try
            {
                if (AV6010Install.parseFractionalData(txtPhotoeyeDist.Text, ref dDist))
                {
                    // get the absolute value so user can enter negatives
                    m_dDistanceToScanLineInUserUnits = Math.Abs(dDist);
                    if (m_dDistanceToScanLineInUserUnits < 0)  // we are going to change the value to force positive
                    {
                        m_dDistanceToScanLineInUserUnits = Math.Abs(m_dDistanceToScanLineInUserUnits);
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, "Photoeye distance 'D' cannot be negative.");
                    }
                    else if (m_dPhotoeyeDebounceDistanceInUserUnits > m_dDistanceToScanLineInUserUnits) // else check for range
                    {
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, "Photoeye debounce must be less than distance to scan line 'D'.");
                    }
                    else // parsed and in range of ok, clear it
                    {
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, null);
                    }
                }
                else
                {
                    errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, "Invalid numerical format.");
                }
            }
            catch
            {  // did not parse, nan values
                // An exception from the parser zeroes D, so any positive debounce then fails the
                // range checks until a valid D is entered.
                m_dDistanceToScanLineInUserUnits = 0;
                errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDistanceUnits, "Enter the photoeye to scan line distance 'D'.");
            }
        }

        /// <summary>
        /// Mirror of the D handler for the debounce box. It compares the new debounce against the D
        /// currently stored and marks only the debounce label.
        /// </summary>
        private void txtPhotoeyeDebounce_TextChanged(object sender, EventArgs e)
        {
            double dDist = 0;
            try
            {
                if (AV6010Install.parseFractionalData(txtPhotoeyeDebounce.Text, ref dDist))
                {
                    // get the absolute value so user can enter negatives
                    m_dPhotoeyeDebounceDistanceInUserUnits = Math.Abs(dDist);
                    if (m_dPhotoeyeDebounceDistanceInUserUnits < 0)  // we are going to change the value to force positive
                    {
                        m_dPhotoeyeDebounceDistanceInUserUnits = Math.Abs(m_dPhotoeyeDebounceDistanceInUserUnits);
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, "Photoeye debounce distance cannot be negative.");
                    }
                    else if (m_dPhotoeyeDebounceDistanceInUserUnits > m_dDistanceToScanLineInUserUnits) // else check for range
                    {
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, "Photoeye debounce must be less than distance to scan line 'D'.");
                    }
                    else // parsed and in range of ok, clear it
                    {
                        errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, null);
                    }
                }
                else
                {
                    errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, "Invalid numerical format.");
                }
            }
            catch
            {  // did not parse, nan values
                // Zeroing debounce here means it passes the debounce-versus-D range check for any
                // D.
                m_dPhotoeyeDebounceDistanceInUserUnits = 0;
                errorProviderPhotoeyeWiz.SetError(lblPhotoeyeDebounceUnits, "Enter the photoeye debounce distance.");
            }
        }

        /// <summary>
        /// Rebuilt from the fields each time the page is reached with Next, so going Back, editing
        /// and returning shows the new values. D is shown with three decimals and debounce with
        /// two.
        /// </summary>
        private void PEFinishWizPg_ShowFromNext(object sender, EventArgs e)
        {
            lblFinishPgInstructions.Text = "Photoeye Configuration Summary";
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Photoeye distance to scan line is: " + 
                    string.Format("{0:F3}", m_dDistanceToScanLineInUserUnits) + string.Format(" {0}.", Tunnel.GetUserUnitsString());
            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Photoeye debounce distance is: " +
                    string.Format("{0:F2}", m_dPhotoeyeDebounceDistanceInUserUnits) + string.Format(" {0}.", Tunnel.GetUserUnitsString());
            lblFinishPgInstructions.Text += Environment.NewLine;
            if (m_bPhotoeyeActiveLow)
            {
                lblFinishPgInstructions.Text += "Package present is active low.";
            }
            else
            {
                lblFinishPgInstructions.Text += "Package present is active high.";
            }

            lblFinishPgInstructions.Text += Environment.NewLine;

            // With a minimum of 5.00 user units, a D of 20 and a debounce of 17 leave 3, so the
            // warning is added. This is advisory only: Finish stays available.
            if (((m_dDistanceToScanLineInUserUnits - m_dPhotoeyeDebounceDistanceInUserUnits) <
                 m_dPhotoeyeMountedToCloseDistanceInUserUnits))
            {
                lblFinishPgInstructions.Text += Environment.NewLine;
                lblFinishPgInstructions.Text += "WARNING: Distance to scan line minus debounce distance is less than the recommended minimum of " +
                                                string.Format("{0:F2}", m_dPhotoeyeMountedToCloseDistanceInUserUnits) + 
                                                string.Format(" {0}.", Tunnel.GetUserUnitsString());
                lblFinishPgInstructions.Text += Environment.NewLine;
            }

            lblFinishPgInstructions.Text += Environment.NewLine;
            lblFinishPgInstructions.Text += "Select 'Finish' to accept and save Photoeye configuration.";
            lblFinishPgInstructions.Text += Environment.NewLine;

            lblFinishPgInstructions.Text += "Select 'Back' to modify the Photoeye configuration.";
            lblFinishPgInstructions.Text += Environment.NewLine;

            lblFinishPgInstructions.Text += "Select 'Cancel' to discard the Photoeye configuration.";

        }

        /// <summary>
        /// Commits the edits. This is the only place in the form that writes to the photoeye, so
        /// Cancel or closing the window leaves it as loaded. The message is built from the
        /// photoeye's properties after assignment, so it reports what the photoeye now holds.
        /// </summary>
        private void PEFinishWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e)
        {
            m_hPhotoeye.DistanceToScanLineInUserUnits = m_dDistanceToScanLineInUserUnits;
            m_hPhotoeye.PhotoeyeDebounceDistanceInUserUnits = m_dPhotoeyeDebounceDistanceInUserUnits;
            m_hPhotoeye.PackagePresentActiveLevel = (m_bPhotoeyeActiveLow)
                                                      ? Photoeye.ePhotoeyeActiveLevel.Low
                                                      : Photoeye.ePhotoeyeActiveLevel.High;
            string sMsg = String.Format("Photoeye configuration updated. ScanLine={0:F3}, Debounce={1:F2} {2}, Active={3}.",
                                        m_hPhotoeye.DistanceToScanLineInUserUnits,
                                        m_hPhotoeye.PhotoeyeDebounceDistanceInUserUnits,
                                        Tunnel.GetUserUnitsString(),
                                       m_hPhotoeye.PackagePresentActiveLevel.ToString());
            MainForm.addInfoMessage(sMsg);
            // save these params to the tunnel
            Tunnel.SaveXMLParameterToTunnelCommand saveCommand = new Tunnel.SaveXMLParameterToTunnelCommand(m_hMainForm.Tunnel);
            // The save command wraps the main form's tunnel and is executed last, after the
            // photoeye has been updated and the message logged.
            saveCommand.Execute();


        
        }

        #endregion
    }
}
