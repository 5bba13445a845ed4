/*
 * Keeps a light curtain's Z offset relative to the conveyor and its distance to the photoeye,
 * stored internally in inches and shown in the tunnel's user units. UpdateTunnelParameters moves
 * both values between these fields and the Offset and Distance_from_PE attributes of the
 * LightCurtain element under System_Configuration in the tunnel's XML document. It reads when its
 * flag is true and writes when it is false, and initialize calls it in read mode. A button click
 * opens a modeless calibration wizard and disables the main form's controls; the wizard's closed
 * event reports the outcome and turns the controls back on.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using ZALDETIA.AV6010.LightCurtainInstallWizard;

namespace ZALDETIA.AV6010.InstallApp
{
    public class LightCurtain : TunnelComponent
    {
        #region Fields

        /// <summary>
        /// Held in inches whatever unit the user works in, and kept non-negative because both the
        /// property setter and the XML reader apply Math.Abs.
        /// </summary>
        private double m_dDistanceToPhotoeyeInInches;
        /// <summary>
        /// Held in inches; unlike the photoeye distance, this value keeps its sign.
        /// </summary>
        private double m_dZOffsetWRTConveyorInInches;

        private bool m_bDisposed;

        /// <summary>
        /// The button that raised the most recent wizard click; set in FormClickHandler from the
        /// event sender.
        /// </summary>
        private Button startWizardButton;

        #endregion

        #region Properties

        public double DistanceToPhotoeyeInUserUnits
        {
            get { return Tunnel.ConvertInchToUserUnits(this.m_dDistanceToPhotoeyeInInches); }
            set
            {
                // Math.Abs is applied before the conversion, so entering -2 stores the same inch
                // value as entering 2. Any assignment flags the component as needing a save, even
                // an unchanged value.
                this.m_dDistanceToPhotoeyeInInches = Tunnel.ConvertUserUnitsToInches(Math.Abs(value));
                SaveRequired = true;
            }
        }

        public double ZOffsetWithRespectToConveyorInUserUnits
        {
            get { return Tunnel.ConvertInchToUserUnits(this.m_dZOffsetWRTConveyorInInches); }
            set
            {
                // The sign is kept as entered, and every assignment flags SaveRequired.
                this.m_dZOffsetWRTConveyorInInches = Tunnel.ConvertUserUnitsToInches(value);
                SaveRequired = true;
            }
        }

        #endregion

        #region methods
        public LightCurtain(Tunnel hTunnel, string strName)
            : base(hTunnel, strName, TunnelComponentType.LightCurtain)
        {
        }

        protected override void Dispose(
            bool disposing)
        {
            // The flag lets repeated Dispose calls do the work only once, and the finally block
            // still reaches base.Dispose if anything in the try throws.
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

            // Reads both values from the already loaded XML document after the base setup. The
            // read's result code is not passed on, so initialize returns 0 even when the read
            // failed.
            this.UpdateTunnelParameters(true);

            return 0;
        }

        public override int UpdateTunnelParameters(
            bool bReadParam)
        {
            int nRetval = 0;
            const string SYSTEM_NODE = "System_Configuration";

            try
            {
                // Indexing an XmlElement by name returns the first child with that name, or null,
                // hence the check. A missing LightCurtain child is not checked: the Attributes
                // access below throws into the outer catch, which returns -1.
                XmlNode systemNode = this.Tunnel.TunnelParameterXMLDoc.DocumentElement[SYSTEM_NODE];
                if (systemNode != null)
                {
                    XmlNode lightCurtainNode = systemNode["LightCurtain"];

                    const string OFFSET_ATTR = "Offset";
                    // A missing attribute comes back as null, and reading .Value then throws; the
                    // catch uses that null to tell a missing attribute from one that failed to
                    // parse.
                    XmlAttribute offsetAttr = lightCurtainNode.Attributes[OFFSET_ATTR];
                    try
                    {
                        if (bReadParam)
                        {
                            this.m_dZOffsetWRTConveyorInInches = Tunnel.ConvertUserUnitsToInches(Convert.ToDouble(offsetAttr.Value));
                        }
                        else
                        {
                            // Write mode: the value is converted back to user units and formatted
                            // with three decimals.
                            offsetAttr.Value = Tunnel.ConvertInchToUserUnits(this.m_dZOffsetWRTConveyorInInches).ToString("0.000");
                        }
                    }
                    catch
                    {
                        // This runs for failed writes as well as failed reads, so a failed write
                        // also sets the in-memory offset to 0.
                        this.m_dZOffsetWRTConveyorInInches = 0;
                        if (offsetAttr == null)
                        {
                            this.Tunnel.MainForm.addErrorMessage(OFFSET_ATTR + " attribute of 'LightCurtain' node is missing in XML file.");
                        }
                        else
                        {
                            this.Tunnel.MainForm.addWarningMessage(OFFSET_ATTR + " attribute of 'LightCurtain' node is invalid, using a default.");
                        }
                    }

                    const string DIST_FROM_PE_ATTR = "Distance_from_PE";
                    XmlAttribute distFromPEAttr = lightCurtainNode.Attributes[DIST_FROM_PE_ATTR];
                    try
                    {
                        if (bReadParam)
                        {
                            // Abs is applied after parsing, so a negative value in the file is
                            // stored as positive.
                            this.m_dDistanceToPhotoeyeInInches = Math.Abs(Tunnel.ConvertUserUnitsToInches(Convert.ToDouble(distFromPEAttr.Value)));
                        }
                        else
                        {
                            distFromPEAttr.Value = Tunnel.ConvertInchToUserUnits(Math.Abs(this.m_dDistanceToPhotoeyeInInches)).ToString("0.000");
                        }
                    }
                    catch
                    {
                        this.m_dDistanceToPhotoeyeInInches = 0;
                        if (distFromPEAttr == null)
                        {
                            this.Tunnel.MainForm.addErrorMessage(DIST_FROM_PE_ATTR + " attribute of 'LightCurtain' node is missing in XML file.");
                        }
                        else
                        {
                            this.Tunnel.MainForm.addWarningMessage(DIST_FROM_PE_ATTR + " attribute of 'LightCurtain' node is invalid, using a default.");
                        }
                    }
                }
                else
                {
                    // Only a message is raised here. nRetval stays 0, so XMLParameterDataValid
                    // below is still set true.
                    this.Tunnel.MainForm.addErrorMessage(SYSTEM_NODE + " node in XML does not exist.");
                }
            }
            catch (Exception e)
            {
                nRetval = -1;
                if (bReadParam)
                    AV6010Install.AV6010_MessageBox("Error: Could not read Light Curtain data from <" + SYSTEM_NODE + "> section of XML tunnel parameters file.\r\nMessage: " + e.Message);
                else
                    AV6010Install.AV6010_MessageBox("Error: Could not write Light Curtain data to <" + SYSTEM_NODE + "> section of XML tunnel parameters file.\r\nMessage: " + e.Message);
            }
            finally
            {
                // Cleared after every read or write, whether it succeeded or not.
                this.SaveRequired = false;
            }
            // Only an exception that reaches the outer catch marks the XML data invalid; the
            // per-attribute fallbacks to 0 do not.
            this.XMLParameterDataValid = (nRetval == 0);
            return nRetval;
        }

        public override void FormClickHandler(object sender,
            EventArgs e)
        {
            // The cast throws InvalidCastException if this handler is attached to anything other
            // than a Button.
            this.startWizardButton =
                (System.Windows.Forms.Button)sender;

            // Disable all the form controls
            this.Tunnel.MainForm.EnableUIControls(false);

            // Create and display the wizard form
            LightCurtainInstallWizardForm wizardForm =
                new LightCurtainInstallWizardForm(this.Tunnel.MainForm);

            // Show returns at once without waiting for the wizard, so this handler is the only
            // place where the controls are enabled again; it is attached before Show so that no
            // close can go unhandled.
            wizardForm.WizardClosed +=
                new LightCurtainInstallWizardForm.WizardClosedEventHandler(
                    this.frmLightCurtainWizard_WizardClosed);

            wizardForm.Show();
            wizardForm.Activate();
        }

        private void frmLightCurtainWizard_WizardClosed(
            object sender,
            WizardFormClosedEventArgs args)
        {
            _ = this.startWizardButton;

            // The wizard is closed
            if (args.m_bWizardFinished)
            {
                // The wizard's finished flag selects an info or an error message. The
                // light-curtain values are not reread from XML here.
                this.Tunnel.MainForm.addInfoMessage(
                    "Successful Light Curtain Calibration.");
            }
            else
            {
                this.Tunnel.MainForm.addErrorMessage(
                    "Failed Light Curtain Calibration.");
            }
            // Re-enable form controls
            this.Tunnel.MainForm.EnableUIControls(true);
        }
        #endregion
    }
}
