using System;
using System.Runtime.InteropServices;
using System.Security.AccessControl;
using System.Xml;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp	
{
    /// <summary>Model of a Photoeye</summary>
    public class Photoeye : TunnelComponent
    {
        /// <value>Specify what level corresponds to a package being present in front of the Photoeye sensor</value>
        public enum ePhotoeyeActiveLevel : int { Low = 0, High };

        // All these work with XML Tunnel param file
        double m_dPhotoeyeDebounceInInches;                  ///< [in] Delay from trigger start to image collection 
        ePhotoeyeActiveLevel m_ePhotoeyePackagePresentActiveLevel;   ///< Photoeye feedback indicating package in front of Photoeye
        Ranger m_hRanger;					// Proxy for the tunnel's or the light curtain's distance to the conveyor's surface.
        private bool m_bDisposed = false;		// To register if Dispose method has been called

        /// <summary>Distance from Photoeye sensor to package scan line</summary>
        public double DistanceToScanLineInUserUnits
        {
            get
            {
                double dDist = 0f;
                // With a light curtain as focus source the distance belongs to the light curtain;
                // otherwise it is the X of the range finder's device pose.
                if (this.Tunnel.IsLightCurtainTheTunnelFocusSource())
                {
                    dDist = this.Tunnel.getLightCurtain.DistanceToPhotoeyeInUserUnits;
                }
                else
                {
                    dDist = getRangeFinder().getDevicePose().m_dX;
                }
                return dDist;
            }
            set
            {
                if (this.Tunnel.IsLightCurtainTheTunnelFocusSource())
                {
                    // Only the magnitude is kept, so a setter value of -12 is stored as 12.
                    this.Tunnel.getLightCurtain.DistanceToPhotoeyeInUserUnits = Math.Abs(value);
                }
                else
                {
                    // The pose is read, modified, then pushed back with updateDevicePose so the
                    // change reaches the ranger.
                    TunnelDevicePose pose = getRangeFinder().getDevicePose();
                    pose.m_dX = Math.Abs(value);
                    getRangeFinder().updateDevicePose(pose);
                }
				SaveRequired = true;
            }
        }

        /// <summary>Photoeye debounce distance</summary>
        public double PhotoeyeDebounceDistanceInUserUnits
        {
            get
            {
                return (Tunnel.ConvertInchToUserUnits(m_dPhotoeyeDebounceInInches));
            }
            set
            {
                // Stored internally in inches so a later change of user units does not change the
                // physical debounce.
                m_dPhotoeyeDebounceInInches = Tunnel.ConvertUserUnitsToInches(Math.Abs(value));
				SaveRequired = true;
            }
        }

        /// <summary>Whether Photoeye active level corresponds to package being present in front of sensor</summary>
        public ePhotoeyeActiveLevel PackagePresentActiveLevel
        {
            get
            {
                return (m_ePhotoeyePackagePresentActiveLevel);
            }
            set
            {
                m_ePhotoeyePackagePresentActiveLevel = value;
				SaveRequired = true;
            }
        }


        /// <summary>Constructor for a Photoeye</summary>
        /// <param name="hTunnel">Tunnel parent</param>
        /// <param name="strName">Name of the Photoeye</param>
        /// <returns>None</returns>
        public Photoeye(Tunnel hTunnel, string strName) : base(hTunnel, strName, TunnelComponentType.Photoeye)
        {
            m_hRanger = null;
        }


		/// <summary>Disposes a Photoeye component</summary>
		/// <param name="disposing">True when called from Dispose(), false when called from the finalizer</param>
		/// <returns>None</returns>
		/// <remarks>
		/// NOTE: Dispose() calls Dispose(true)
		/// NOTE: The Garbage Collector calls Object.Finalize() which calls
		///       Dispose(false)
		/// NOTE: If this object was NOT disposed by the Dispose() method, no
		///       assumption can be made about the state of the other member
		///       objects. The resource cleanup must only occur on unmanaged
		///       resources.
		/// NOTE: If this object WAS disposed by the Dispose() method, all
		///       other objects referenced by this object are also
		///       automatically Dispose()'d and their Finalize()'s are
		///       suppressed.
		/// </remarks>
		protected override void Dispose(bool disposing)
		{
			// In case subclass needs to do this, we are going to let it...
			if (!this.m_bDisposed)
			{
				// The flag is set before base.Dispose so a throw from the base still leaves this
				// object marked disposed.
				try 
				{
					// Indicate that this object has been disposed.
					this.m_bDisposed = true;
				}
				finally
				{
					base.Dispose(disposing);
				}
			}
		} //end proc Dispose


        /// <summary>Initializes a Photoeye</summary>
        /// <returns>int -- 0 if successful, otherwise -1</returns>
        public override int initialize()
        {
            base.initialize();

            // Initialization reads values from the XML file rather than writing the defaults.
            UpdateTunnelParameters(true);
            return 0;
        }

        /// <summary>Reads or writes Photoeye parameters to the tunnel parameter XML file</summary>
        /// <param name="bReadParam">flag to read parameters</param>
        /// <returns>int -- 0 if successful, otherwise -1</returns>
        public override int UpdateTunnelParameters(bool bReadParam)
        {
            int iRetCode = 0;
            string strXMLParentNodeName = "System_Configuration";
            string strXMLAttributeName;

            try
            {
                // Get system config node
                XmlNode hSysConfigNode = Tunnel.TunnelParameterXMLDoc.DocumentElement[strXMLParentNodeName];

                if (hSysConfigNode != null)
                {
                    #region Photoeye parameters

                    // Get Photoeye Node
                    XmlNode hPhItem = hSysConfigNode["Trigger"];
                    // Get debounce attribute
                    strXMLAttributeName = "Debounce";
                    // hPhItem is not null-checked; a missing Trigger node throws here and is
                    // caught by the outer handler, which returns -1.
                    XmlAttribute hDebounceAttribute = hPhItem.Attributes[strXMLAttributeName];
                    
					try
					{
						if (bReadParam)
						{
							// Read data from XML file
							// Set position to what is currently in Tunnel Parameter file
							// Convert debounce to inches
							m_dPhotoeyeDebounceInInches = Math.Abs(Tunnel.ConvertUserUnitsToInches(Convert.ToDouble(hDebounceAttribute.Value)));
						}
						else
						{
							// Write current parameters to XML file
							// Convert debounce to distance in user units
							hDebounceAttribute.Value = Tunnel.ConvertInchToUserUnits(Math.Abs(m_dPhotoeyeDebounceInInches)).ToString("0.00");
						}
					}
					catch
					{
						// Any failure in the read or write, including a null attribute or a
						// non-numeric value, resets the debounce to zero rather than aborting the
						// rest of the Trigger node.
						m_dPhotoeyeDebounceInInches = 0.0F;
                        if (hDebounceAttribute == null)
                            Tunnel.MainForm.addErrorMessage(strXMLAttributeName + " attribute of 'Trigger' node is missing in XML file.");
                        else
							Tunnel.MainForm.addWarningMessage(strXMLAttributeName + " attribute of 'Trigger' node is invalid, using a default.");
					}

                    // Get Active attribute
                    strXMLAttributeName = "Active";
                    XmlAttribute hActiveAttribute = hPhItem.Attributes[strXMLAttributeName];
                    if (hActiveAttribute != null)
                    {
                        if (bReadParam)        // read active level
                        {
                            // Only a case-insensitive "Low" after trimming selects Low; any other
                            // text, including an empty value, is read as High.
                            m_ePhotoeyePackagePresentActiveLevel = (string.Compare("Low", hActiveAttribute.Value.Trim(), true) == 0) ? ePhotoeyeActiveLevel.Low : ePhotoeyeActiveLevel.High;
                        }
                        else        // write active level
                        {
                            // Enum ToString writes "Low" or "High", which the read path above
                            // parses back to the same level.
                            hActiveAttribute.Value = m_ePhotoeyePackagePresentActiveLevel.ToString();
                        }
                    }
                    else
                    {
                        // A missing Active attribute falls back to Low on both read and write, and
                        // the attribute is not created in the file.
                        m_ePhotoeyePackagePresentActiveLevel = ePhotoeyeActiveLevel.Low;
                        Tunnel.MainForm.addErrorMessage(strXMLAttributeName + " attribute of 'Trigger' node does not exist, using a default.");
                    }

                    // The trigger node is part of the Sys Config node, so we do not
                    // need to write out the System Configuration node

                    #endregion
                }
                else
                {
                    Tunnel.MainForm.addErrorMessage(strXMLParentNodeName + " node in XML does not exist.");
                }
                // The separate Ranger is written out only when the range finder is not the focus
                // source; otherwise the tunnel's own Ranger is saved elsewhere.
                if (!Tunnel.IsRangeFinderTheTunnelFocusSource() && !bReadParam)
                {
                    // Assumes we got the distance from the file, and now we are saving it.
                    getRangeFinder().UpdateTunnelParameters(bReadParam);
                }
            } //end try 
            catch (Exception e)
            {
                iRetCode = -1;
                if (bReadParam)
                    AV6010Install.AV6010_MessageBox("Error: Could not read Photoeye data from <" + strXMLParentNodeName + "> section of XML tunnel parameters file.\r\nMessage: " + e.Message);
                else
                    AV6010Install.AV6010_MessageBox("Error: Could not write Photoeye data to <" + strXMLParentNodeName + "> section of XML tunnel parameters file.\r\nMessage: " + e.Message);
            }
            finally
			{
				// Runs on success and failure alike, so a failed write still clears the
				// pending-save flag.
				SaveRequired = false;
			}
            // Callers can check XMLParameterDataValid instead of the return code; it is false
            // after any exception reached the outer catch.
            XMLParameterDataValid = iRetCode == 0;
            return iRetCode;		//return 0 for sucess, -1 for fail
        }

        private Ranger getRangeFinder()
        {
            // The Ranger is created or fetched once and cached for the life of this photoeye.
            if (m_hRanger == null)
            {
                if (Tunnel.IsRangeFinderTheTunnelFocusSource())
                {
                    // Shares the tunnel's Ranger when it is the focus source so both edit the same
                    // pose.
                    m_hRanger = Tunnel.getRanger;
                }
                else
                {
                    // We need a Ranger object
                    m_hRanger = new Ranger(Tunnel);
                    // A private Ranger must load its pose from the file before its X can be used
                    // as the scan-line distance.
                    m_hRanger.UpdateTunnelParameters(bReadParam: true);
                }
            }
            return m_hRanger;
        }

        private System.Windows.Forms.Button startWizardButton;
        /// <summary>Handles Start Wizard button clicks</summary>
        /// <param name="sender">Button that was clicked</param>
        /// <param name="e">Ignored</param>
        /// <returns>None</returns>
        public override void FormClickHandler(object sender, EventArgs e) 
        {
            this.startWizardButton = (System.Windows.Forms.Button)sender;
            // The main form stays disabled until the wizard raises WizardClosed, which re-enables
            // it.
            this.Tunnel.MainForm.EnableUIControls(false);
            ZALDETIA.AV6010.PhotoeyeInstallWizard.PhotoeyeInstallWizardForm frmPhotoeyeWizard = new ZALDETIA.AV6010.PhotoeyeInstallWizard.PhotoeyeInstallWizardForm(this.Tunnel.MainForm);
            frmPhotoeyeWizard.WizardClosed += new ZALDETIA.AV6010.PhotoeyeInstallWizard.PhotoeyeInstallWizardForm.WizardClosedEventHandler(this.frmPhotoeyeWizard_WizardClosed);
            // Show, not ShowDialog, so the handler returns immediately and completion is reported
            // through the event.
            frmPhotoeyeWizard.Show();
            frmPhotoeyeWizard.Activate();
        }

        /// <summary>
        /// Indicates the Photoeye wizard has been exited, by completion or otherwise.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="args">
        /// The <see cref="WizardFormClosedEventArgs"/> instance containing the event data.
        /// </param>
        private void frmPhotoeyeWizard_WizardClosed(object sender, WizardFormClosedEventArgs args)
        {
            if (args.m_bWizardFinished)
            {
                this.Tunnel.MainForm.addInfoMessage("Successful Photoeye Calibration.");
            }
            else
            {
                this.Tunnel.MainForm.addErrorMessage("Failed Photoeye Calibration.");
            }
            // UI controls are re-enabled whether calibration finished or not.
            this.Tunnel.MainForm.EnableUIControls(true);
        }
    } //end class Photoeye
} //end namespace ZALDETIA.AV6010.InstallApp
