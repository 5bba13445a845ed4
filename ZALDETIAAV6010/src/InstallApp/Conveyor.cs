/*
 * Holds one tunnel's conveyor settings (tachometer, belt width, speed and dimensioning) and moves
 * them between fields and the System_Configuration element of the tunnel's XML parameter document.
 * UpdateTunnelParameters works in both directions: with true it parses attributes into fields, and
 * with false it writes fields into attributes that already exist. The constructor and initialize
 * both call it to read. Property setters clamp or replace out-of-range values and OR any change
 * into SaveRequired, while each run that finds System_Configuration clears that flag and sets
 * XMLParameterDataValid from its error code. WriteAutoCalSetupParameters formats four of the
 * values as newline-separated text.
 */
#region Using Directives

using System;
using System.Xml;

#endregion // Using Directives

namespace ZALDETIA.AV6010.InstallApp
{
    public class Conveyor : TunnelComponent
    {
        /// <summary>
        /// These are element names looked up under the Tachometer element, which TACH names;
        /// BELT_WIDTH is instead an attribute name on the Belt element.
        /// </summary>
        private const String TACH = "Tachometer";
        private const String MAN_NAMEPLATE_TACH_RESOLUTION = "Resolution";
        private const String CONVEYOR_FIXED_SPEED = "Fixed_Belt_Speed";
        private const String BELT_WIDTH = "Width";
        private const String TACH_SCALE_FACTOR = "Tach_Scale_Factor";

        /// <summary>
        /// Set to Belt only in the constructor and read only by WriteAutoCalSetupParameters, where
        /// its enum name becomes the first line.
        /// </summary>
        private TunnelConveyorType m_eConveyorType;

        /// <summary>
        /// The constructor sets this to 20 again, and a read of the Resolution element may
        /// overwrite it.
        /// </summary>
        private Double m_dTachNamePlateResolutionCountsPerInch = 20;

        //Scale factor to apply to the tach resolution for internal tach physical measurement
        private Double m_dScaleFactor = 1.0;

        /// <summary>
        /// There is no setter, so only the constructor's 500 or a read of Fixed_Belt_Speed changes
        /// this value.
        /// </summary>
        private Double m_dConveyorSpeedInFtPerMinute;

        /// <summary>
        /// The setter clamps to 1 through 30, so assigning 45 stores 30 and 0.5 stores 1. Its
        /// change test is an exact comparison, unlike the tolerance the other setters use.
        /// </summary>
        public Double TachometerNamePlateResolutionInCountsPerInch
        {
            get { return m_dTachNamePlateResolutionCountsPerInch; }

            set
            {
                if (value < 1.0)
                    value = 1.0;

                if (value > 30.0)
                    value = 30.0;

                // The flag is ORed, so an unchanged value keeps a pending save from an earlier
                // change.
                SaveRequired |= !(value == m_dTachNamePlateResolutionCountsPerInch);

                m_dTachNamePlateResolutionCountsPerInch = value;
            }
        }

        /// <summary>
        /// The setter clamps to 0.25 through 2.0 before comparing, so assigning 3.0 when the factor
        /// is already 2.0 leaves the save flag as it was.
        /// </summary>
        public Double TachometerScaleFactor
        {
            get { return m_dScaleFactor; }

            set
            {
                if (value < 0.25)
                    value = 0.25;
                if (value > 2.0)
                    value = 2.0;

                // A tolerance of 0.0001 keeps rounding noise from a text round trip from counting
                // as a change; like the other setters, this keeps any earlier pending flag.
                SaveRequired |= Math.Abs(value-m_dScaleFactor) > 0.0001;

                m_dScaleFactor = value;
            }
        }

        /// <summary>
        /// Actual Tachometre Resolution accounting for scale factor
        /// </summary>
        public Double TachometerActualResolutionInCountsPerInch
        {
            // Example: a nameplate of 20 counts per inch with a scale factor of 1.5 gives 30. When
            // both values were set through their properties, the product lies between 0.25 and 60.
            get { return m_dScaleFactor * m_dTachNamePlateResolutionCountsPerInch; }
        }

        public Double GetConveyorSetpointSpeedInFeetPerMinute()
        {
            return m_dConveyorSpeedInFtPerMinute;
        }

        private enum eTachometerInputMode : int
        {
            Internal = 0,
            External = 1
        };

        /// <summary>
        /// Defaults to External, which also stays in force when the Input_Mode text contains
        /// neither keyword.
        /// </summary>
        private eTachometerInputMode m_eTachometerInputMode = eTachometerInputMode.External;

        public bool IsExternalTachInputMode() 
        { 
            return m_eTachometerInputMode == eTachometerInputMode.External; 
        }

        /// <summary>
        /// These belt width bounds in inches are shared by all instances; both the property setter
        /// and the XML read clamp to them.
        /// </summary>
        private static readonly Double m_dMaximumConveyorWidthInInches = 40.0;
        private static readonly Double m_dMinimumConveyorWidthInInches = 10.0;

        public static Double GetMaxAllowedConveyorWidthInInches() { return m_dMaximumConveyorWidthInInches; }

        public static Double GetMinAllowedConveyorWidthInInches() { return m_dMinimumConveyorWidthInInches; }

        /// <summary>
        /// Starts at the 40 inch maximum, which is also the fallback whenever the Width attribute
        /// cannot be used.
        /// </summary>
        private Double m_dBeltWidthInInches = m_dMaximumConveyorWidthInInches;

        public Double ConveyorBeltWidthInInches
        {
            get { return m_dBeltWidthInInches; }
            set 
            {
                if (value < m_dMinimumConveyorWidthInInches)
                    value = m_dMinimumConveyorWidthInInches;
                if (value > m_dMaximumConveyorWidthInInches)
                    value = m_dMaximumConveyorWidthInInches;

                // The comparison uses the clamped value, so setting 50 on a belt that is already
                // 40 inches does not set the save flag.
                SaveRequired |= Math.Abs(value - m_dBeltWidthInInches) > 0.0001;

                m_dBeltWidthInInches = value;
            }
        }

/// <summary>
/// Changed only by a read in UpdateTunnelParameters and exposed read-only through
/// IsADimensioningTunnel.
/// </summary>
private Boolean m_bPackageDimensioningEnabled;
        public Boolean IsADimensioningTunnel { get { return m_bPackageDimensioningEnabled; } }

        private Double m_dDimensioningDPIScaleFactor = 1.0;
        /// <summary>
        /// Unlike the other setters, an out-of-range value is replaced rather than clamped: 1.2
        /// becomes 1.0, while 0.9 is kept as is.
        /// </summary>
        public Double DimensioningDPIScaleFactor
        {
            get { return m_dDimensioningDPIScaleFactor; }

            set
            {
                if ((value < 0.85) || (value > 1.15))   // accepted range is 1.0 +/- 0.15; outside it the factor must not be used
                    value = 1.0;      // the old fixed value

                SaveRequired |= Math.Abs(value - m_dDimensioningDPIScaleFactor) > 0.0001;

                m_dDimensioningDPIScaleFactor = value;
            }
        }

        /// <summary>
        /// UpdateTunnelParameters selects CM only when the CERT Mode attribute is the integer 2;
        /// the numeric values here are never compared with that attribute.
        /// </summary>
        public enum eDimensioningCertModeUnits : int
        {
            Inches = 0,
            CM = 1
        };
/// <summary>
/// Reset to Inches at the start of every read, so it reports CM only while the last read found Mode
/// 2.
/// </summary>
private eDimensioningCertModeUnits m_eDimensioningModeUnits;
        public Boolean IsDimensioningModeInches { get { return m_eDimensioningModeUnits == eDimensioningCertModeUnits.Inches; } }

        //*************************************************************************************
        //*************************************************************************************	
        public Conveyor(Tunnel hTunnel, String strName)
            : base(hTunnel, strName, TunnelComponentType.Conveyor)
        {
            //////////////////////////////////
            // Validate the initial values of the public properties.
            //////////////////////////////////
            m_dTachNamePlateResolutionCountsPerInch = 20.0F; // Mini Beast setting
            m_dScaleFactor = 1.0F;
            m_eConveyorType = TunnelConveyorType.Belt;
            m_dConveyorSpeedInFtPerMinute = 500.0;
            // Runs after the defaults above so that values from the XML replace them. The first
            // document lookup in UpdateTunnelParameters sits outside its try block, so a missing
            // parameter document throws out of this constructor.
            UpdateTunnelParameters(true);
        }

        //*************************************************************************************
        //*************************************************************************************
        private Boolean m_bDisposed;
            	
        /// <summary>
        /// The flag makes repeated calls do nothing here, and the finally block still passes the
        /// call to the base class if the body throws.
        /// </summary>
        protected override void Dispose(Boolean disposing)
        {
            if (!m_bDisposed)
            {
                try
                {
                    m_bDisposed = true;
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
        }

        //*************************************************************************************
        //*************************************************************************************
        public override Int32 initialize()
        {
            base.initialize();

            // Rereads the XML after base initialization. The method returns 0 whatever this call
            // reports, so callers must check XMLParameterDataValid for the outcome.
            UpdateTunnelParameters(true);

            return 0;
        }

        //*************************************************************************************
        //*************************************************************************************
        public override Int32 UpdateTunnelParameters(Boolean bReadParam)
        {
            // The error code is 0 on success and -1 when System_Configuration or Tachometer is
            // missing or empty, or when any exception reaches the outer catch.
            Int32 iErrorCode = 0;

            // A missing System_Configuration element skips every read and write, and it also skips
            // the SaveRequired reset in the finally block below.
            XmlNode xmlSysConfigTag = Tunnel.TunnelParameterXMLDoc.DocumentElement["System_Configuration"];
            if ((xmlSysConfigTag == null) || (!xmlSysConfigTag.HasChildNodes))
            {
                iErrorCode = -1;

                AV6010Install.AV6010_MessageBox("Error: 'System_Configuration' element or its child nodes are not in XML file.");
            }
            else
            {
                try
                {
                    XmlNode xmlTachometerTag = xmlSysConfigTag[TACH];
                    if ((xmlTachometerTag == null) || (!xmlTachometerTag.HasChildNodes))
                    {
                        iErrorCode = -1;

                        AV6010Install.AV6010_MessageBox("Error: '" + TACH + "' or its child nodes in the 'System_Configuration' element are not in XML file.");
                    }
                    else
                    {
                        // A missing Input_Mode attribute makes the next line throw. That exception
                        // lands in the outer catch with code -1 and skips every later setting,
                        // including dimensioning.
                        XmlAttribute xmlInputMode = xmlTachometerTag.Attributes["Input_Mode"];

                        // Matching is case-insensitive and by substring, with internal tested
                        // first: 'Internal_Tach' selects Internal, and a value containing both
                        // words also selects Internal.
                        String strTachInputMode = xmlInputMode.Value.ToLower();
                        if (strTachInputMode.Contains("internal"))
                            m_eTachometerInputMode = eTachometerInputMode.Internal;
                        else if (strTachInputMode.Contains("external"))
                            m_eTachometerInputMode = eTachometerInputMode.External;
                        else
                            Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid Tachometer Input Mode of: " + xmlInputMode.Value + ". It must be Internal or External.");

                        // Check to see if there are child nodes (for tach info from XML file)
                        if (xmlTachometerTag.HasChildNodes)
                        {
                            XmlNode childNode;
                            XmlAttribute nodeAttr;

                            //-------------------
                            // Numeric attributes
                            //-------------------
                            childNode = xmlTachometerTag[MAN_NAMEPLATE_TACH_RESOLUTION];
                            // A missing Resolution element or Value attribute throws here, outside
                            // the inner try, so it fails the whole call instead of taking the
                            // fallback.
                            nodeAttr = childNode.Attributes["Value"];
                            try
                            {
                                // Reading parses with the current culture and stores the number
                                // without the setter's 1 to 30 clamp, so 45 in the file stays 45.
                                // Writing formats with two decimals, so 20.5 is saved as 20.50.
                                if (bReadParam)
                                    m_dTachNamePlateResolutionCountsPerInch = Convert.ToDouble(nodeAttr.Value);
                                else nodeAttr.Value = m_dTachNamePlateResolutionCountsPerInch.ToString("0.00");
                            }
                            catch
                            {
                                // Bad data and so use fall back default data value.
                                m_dTachNamePlateResolutionCountsPerInch = 20.0F; // Experimentally determined for compact Mini Beast configuration
                                // A value that fails to parse falls back to 20, the constructor
                                // default; the warning names only the attribute, not its element.
                                Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid data for attribute: " + "Value");
                            }


                            childNode = xmlTachometerTag[CONVEYOR_FIXED_SPEED];
                            nodeAttr = childNode.Attributes["Value"];
                            try
                            {
                                // Speed is written with one decimal, so 512.34 is saved as 512.3.
                                if (bReadParam)
                                    m_dConveyorSpeedInFtPerMinute = Convert.ToDouble(nodeAttr.Value);
                                else nodeAttr.Value = m_dConveyorSpeedInFtPerMinute.ToString("0.0");
                            }
                            catch
                            {
                                // Bad data and so use fall back default data value.
                                m_dConveyorSpeedInFtPerMinute = 250.0F;
                                // The parse fallback here is 250 feet per minute, not the 500 that
                                // the constructor sets.
                                Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid data for attribute: " + "Value");
                            }

                            childNode = xmlTachometerTag[TACH_SCALE_FACTOR];
                            nodeAttr = childNode.Attributes["Value"];
                            try
                            {
                                // Four decimals on write match the 0.0001 tolerance in the
                                // TachometerScaleFactor setter, so 1.23456 is saved as 1.2346. A
                                // read stores the number without the setter's 0.25 to 2.0 clamp.
                                if (bReadParam)
                                    m_dScaleFactor = Convert.ToDouble(nodeAttr.Value);
                                else nodeAttr.Value = m_dScaleFactor.ToString("0.0000");
                            }
                            catch
                            {
                                // Bad data and so use fall back default data value.
                                m_dScaleFactor = 1.0F;
                                // A factor that fails to parse reverts to 1.0, which makes the
                                // actual resolution equal to the nameplate value.
                                Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid data for attribute: " + "Value");
                            }
                        }
                        else
                        {
                            AV6010Install.AV6010_MessageBox("Error: No child nodes in <" + xmlTachometerTag.Name + "> section of XML tunnel parameters file.");
                            iErrorCode = -2;
                        }

                        XmlNode xmlBeltNode = xmlSysConfigTag["Belt"];
                        // A missing Belt element throws here and fails the whole call through the
                        // outer catch. A missing Width attribute throws only inside the inner try
                        // and takes its fallback instead.
                        XmlAttribute xmlBeltWidthAttr = xmlBeltNode.Attributes[BELT_WIDTH];
                        try
                        {
                            if (bReadParam)
                            {
                                // The file holds the width in the tunnel's user units.
                                // Tunnel.ConvertUserUnitsToInches converts it first, so the 10 to
                                // 40 inch bounds apply to the converted number.
                                m_dBeltWidthInInches = Convert.ToDouble(xmlBeltWidthAttr.Value);
                                // convert the user unit width to inches if needed. Will
                                // only convert if it is a CM type of tunnel
                                m_dBeltWidthInInches = Tunnel.ConvertUserUnitsToInches(m_dBeltWidthInInches);

                                // Example: a converted width of 8 becomes 10 and one of 42 becomes
                                // 40, each with a warning.
                                if (m_dBeltWidthInInches < m_dMinimumConveyorWidthInInches)
                                {
                                    m_dBeltWidthInInches = m_dMinimumConveyorWidthInInches;
                                    Tunnel.MainForm.addWarningMessage(ComponentName + " Belt width parameter is below minimum value.");
                                }
                                if (m_dBeltWidthInInches > m_dMaximumConveyorWidthInInches)
                                {
                                    m_dBeltWidthInInches = m_dMaximumConveyorWidthInInches;
                                    Tunnel.MainForm.addWarningMessage(ComponentName + " Belt width parameter is greater than maximum value.");
                                }
                            }
                            else xmlBeltWidthAttr.Value = Tunnel.ConvertInchToUserUnits(m_dBeltWidthInInches).ToString("0.00");
                        }
                        catch
                        {
                            // Bad data and so use fall back default data value.
                            m_dBeltWidthInInches = m_dMaximumConveyorWidthInInches;
                            // Any exception in the inner try, on read or on write, sets the width
                            // to the 40 inch maximum.
                            Tunnel.MainForm.addWarningMessage(ComponentName + " has invalid data for attribute: " + BELT_WIDTH);
                        }
                    }

                    // Dimensioning is cleared before reading, so a missing element or attribute
                    // leaves it disabled; a write keeps the value read, since the attribute is
                    // only read.
                    if (bReadParam) m_bPackageDimensioningEnabled = false;
                    // Dimensioning_Settings is optional: when it is absent, the code only adds an
                    // info message and the error code stays 0.
                    XmlNode xmlDimensioningNode = xmlSysConfigTag["Dimensioning_Settings"];
                    if (xmlDimensioningNode != null)
                    {
                        XmlNode xmlEnableNode = xmlDimensioningNode["Dimensioning"];
                        if (xmlEnableNode != null)
                        {
                            XmlAttribute xmlAtt = xmlEnableNode.Attributes["Enabled"];
                            if (xmlAtt != null)
                            {
                                try
                                {
                                    // Any integer other than 0 enables dimensioning, so '2' counts
                                    // as enabled. Text that is not an integer is caught below and
                                    // disables it without a warning. A write never stores this
                                    // flag back.
                                    if (bReadParam)
                                        m_bPackageDimensioningEnabled = (Convert.ToInt32(xmlAtt.Value.Trim()) == 0 ? false : true);
                                }
                                catch
                                {
                                    m_bPackageDimensioningEnabled = false;
                                }
                            }
                            else
                                Tunnel.MainForm.addWarningMessage("XML tunnel parameter file is missing attribute 'Enabled' of element <" + xmlEnableNode.Name + ">; using default value.");
                        }
                        else
                        {
                            Tunnel.MainForm.addWarningMessage("XML tunnel parameter file is missing element <Dimensioning> in <" + xmlDimensioningNode.Name + ">.");
                        }

                        // The order matters here: whether a missing DPI_Factor element or Value
                        // attribute counts as an error depends on the Enabled flag just read, and
                        // on a write it depends on the last read.
                        XmlNode xmlDPINode = xmlDimensioningNode["DPI_Factor"];
                        if (xmlDPINode != null)
                        {
                            XmlAttribute xmlAtt = xmlDPINode.Attributes["Value"];
                            if (xmlAtt != null)
                            {
                                try
                                {
                                    // Reading goes through the DimensioningDPIScaleFactor
                                    // property, so a file value outside 0.85 to 1.15 is stored as
                                    // 1.0. Any save flag this sets is cleared by the finally
                                    // block.
                                    if (bReadParam)
                                        DimensioningDPIScaleFactor = Convert.ToDouble(xmlAtt.Value.Trim());
                                    else xmlAtt.Value = DimensioningDPIScaleFactor.ToString("0.0000");
                                }
                                catch
                                {
                                    // The fallback also passes through the property; 1.0 is inside
                                    // the accepted range, so it is stored unchanged.
                                    DimensioningDPIScaleFactor = 1.0;
                                    Tunnel.MainForm.addWarningMessage("XML tunnel parameter file has invalid data for attribute '" + xmlAtt.Name + "' of element <" + xmlDPINode.Name + ">; using default value.");
                                }
                            }
                            else if (m_bPackageDimensioningEnabled)
                                Tunnel.MainForm.addErrorMessage("XML tunnel parameter file is missing attribute 'Value' of element <" + xmlDPINode.Name + ">; using default value.");
                        }
                        else if (m_bPackageDimensioningEnabled)
                            Tunnel.MainForm.addErrorMessage("XML tunnel parameter file is missing element <DPI_Factor> in <" + xmlDimensioningNode.Name + ">.");

                        // Cleared to Inches before reading, so a missing CERT element or Mode
                        // attribute yields Inches; a write never stores Mode back.
                        if (bReadParam) m_eDimensioningModeUnits = eDimensioningCertModeUnits.Inches;
                        XmlNode xmlCertNode = xmlDimensioningNode["CERT"];
                        if (xmlCertNode != null)
                        {
                            XmlAttribute xmlAtt = xmlCertNode.Attributes["Mode"];
                            if (xmlAtt != null)
                            {
                                try
                                {
                                    if (bReadParam)
                                    {
                                        // Only the integer 2 selects CM. Values such as 0 and 1
                                        // leave Inches, and non-numeric text is caught below.
                                        Int32 nCertModeNumber = Convert.ToInt32(xmlAtt.Value.Trim());
                                        if (nCertModeNumber == 2)
                                            m_eDimensioningModeUnits = eDimensioningCertModeUnits.CM;
                                    }
                                }
                                catch
                                {
                                    m_eDimensioningModeUnits = eDimensioningCertModeUnits.Inches;
                                }
                            }
                            else
                                Tunnel.MainForm.addWarningMessage("XML tunnel parameter file is missing attribute 'Mode' of element <" + xmlCertNode.Name + ">; using default value.");
                        }
                        else
                        {
                            Tunnel.MainForm.addWarningMessage("XML tunnel parameter file is missing element <CERT> in <" + xmlDimensioningNode.Name + ">.");
                        }
                    }
                    else
                        Tunnel.MainForm.addInfoMessage("XML tunnel parameter file does not contain dimensioning section: <Dimensioning_Settings>.");

                }
                catch (Exception ex)
                {
                    // Any exception in the body, such as a missing node, stops the remaining
                    // settings, which keep their previous values. The message says read or write
                    // according to bReadParam.
                    iErrorCode = -1;

                    if (bReadParam)
                        AV6010Install.AV6010_MessageBox("Error: Could not read tunnel parameters from element " + "'System_Configuration'.\r\nMessage: " + ex.Message);
                    else AV6010Install.AV6010_MessageBox("Error: Could not write tunnel parameters to element " + "'System_Configuration'.\r\nMessage: " + ex.Message);
                }
                finally
                {
                    // Runs after success and failure alike, so both a read and a write leave the
                    // component marked as having no unsaved changes.
                    SaveRequired = false;     // No changes yet!
                }
            }

            // Warnings and info messages do not affect validity; only a nonzero error code marks
            // the XML data as invalid.
            XMLParameterDataValid = iErrorCode == 0;
            return iErrorCode;
        }
        //*************************************************************************************
        //*************************************************************************************	
        public override string WriteAutoCalSetupParameters()
        {
            // Builds four lines, each ended by Environment.NewLine: the conveyor type name, the
            // belt width in inches, the nameplate resolution and the scale factor. With the
            // defaults this gives Belt, 40.00, 20.0 and 1.00.
            String strParameters = String.Empty;

            strParameters += m_eConveyorType.ToString();
            strParameters += Environment.NewLine;
            // The width is always given in inches here, unlike the XML write, which converts it to
            // user units.
            strParameters += ConveyorBeltWidthInInches.ToString("0.00");
            strParameters += Environment.NewLine;
            strParameters += TachometerNamePlateResolutionInCountsPerInch.ToString("0.0");
            strParameters += Environment.NewLine;
            // The scale factor is rounded to two decimals here while the XML keeps four, so 1.2346
            // appears as 1.23.
            strParameters += TachometerScaleFactor.ToString("0.00");
            strParameters += Environment.NewLine;

            return strParameters;
        }

    }
}
