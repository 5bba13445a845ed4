/*
 * Collects hand-typed numeric values for one of several setup steps. The constructor takes a form
 * type and a component name, then shows and labels only as many of the four numbered text-box rows
 * as that type needs. The OK and Cancel buttons close the dialog with the matching DialogResult.
 * After it closes, the caller reads typed properties, and each one parses a fixed text box on
 * every access. Several properties share one box and none of them check the form type, so the
 * caller must read only the properties that match the type it passed in; text that fails to
 * convert reads as 0.
 */
using System;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.InstallApp
{
    public partial class DeskTopSimulationForm : Form
    {


        /// <summary>
        /// Picks the labels and the row count the constructor sets up: 1 row for CAMERA_FOCUS, 2
        /// for CAMERA_GAIN, 4 for RANGER_FOCUS and CAMERA_HEADER, and 3 for the two testing types.
        /// </summary>
        public enum eFormType
        {
            CAMERA_FOCUS = 0,
            CAMERA_GAIN,
            RANGER_FOCUS,
            CAMERA_HEADER,
            CAMERA_FOCUS_TESTING,
            PKG_DIMENSION_WIZARD_TESTING
        }

        /// <summary>
        /// Only the constructor's branch selection reads this; the property getters never consult
        /// it.
        /// </summary>
        private eFormType m_eFormType;

        public DeskTopSimulationForm(eFormType eFormType, string strComponentName) {
            m_eFormType = eFormType;
            // Must run before any label or text box is touched below, since it creates those
            // controls.
            InitializeComponent();
            if( m_eFormType == eFormType.CAMERA_FOCUS)
            {
                EnableControls(1);
                lblInstructions.Text = "Enter " + strComponentName + " camera best focus measurement distance in inches.";
                lblTextBox1.Text = "Camera Focus Distance (inches)";
            }
            else if( m_eFormType == eFormType.CAMERA_GAIN)
            {
                EnableControls(2);
                lblInstructions.Text = "Enter " + strComponentName + " camera white and black levels. Range 0 to 255.";
                lblTextBox1.Text = "Camera white level";
                lblTextBox2.Text = "Camera black level";
            }
            else if( m_eFormType == eFormType.RANGER_FOCUS)
            {
                EnableControls(4);
                lblInstructions.Text = "Enter Ranger Focus Data.";
                lblTextBox1.Text = "Z in inches";
                lblTextBox2.Text = "Left Edge in inches";
                lblTextBox3.Text = "Right Edge in inches";
                lblTextBox4.Text = "Tachometer Count";
            }
            else if( m_eFormType == eFormType.CAMERA_HEADER)
            {
                EnableControls(4);
                lblInstructions.Text = "Enter " + strComponentName + " Camera Header Data.";
                lblTextBox1.Text = "Serial Number";
                lblTextBox2.Text = "Focal Length (mm)";
                lblTextBox3.Text = "Near Working Distance in inches";
                lblTextBox4.Text = "Far Working Distance in inches";
            }
            else if (m_eFormType == eFormType.CAMERA_FOCUS_TESTING) {
                EnableControls(3);
                lblInstructions.Text = "Enter " + strComponentName + " Camera Focus Measurement Test Parameters.";
                lblTextBox1.Text = "Number of trials (1 to 50)";
                lblTextBox2.Text = "Target Height above conveyor (0 to 40 inches)";
                lblTextBox3.Text = "Target Y position across conveyor (0 to +/- 24 inches)";
            }
            else if( m_eFormType == eFormType.PKG_DIMENSION_WIZARD_TESTING)
            {
                EnableControls(3);
                lblInstructions.Text = "Enter " + strComponentName + " Pkg Dimension Results Measurement.";
                lblTextBox1.Text = "Pkg Length";
                lblTextBox2.Text = "Pkg Width";
                lblTextBox3.Text = "Pkg Height";
            }
            else
            {
                // Reached only for a value outside the six named members, such as an integer cast
                // to the enum. With a count of 0 every numbered row is hidden, leaving just the
                // instructions and the buttons.
                EnableControls(0);
                lblInstructions.Text = "ERROR: Unknown form type.";
            }
            TextBox1.Focus();
        }
        /// <summary>
        /// Reparses TextBox1 on each read, so the result follows the current text. An empty or
        /// non-numeric box such as "abc" makes Convert throw, and the catch returns 0, which looks
        /// the same as a typed zero.
        /// </summary>
        public double PkgDimensionLengthInUserUnits
        {
            get
            {
                double nVal = 0.0;
                try
                {
                    nVal = Convert.ToDouble(TextBox1.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        public double PkgDimensionWidthInUserUnits
        {
            get
            {
                double nVal = 0.0;
                try
                {
                    nVal = Convert.ToDouble(TextBox2.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

            
        public double PkgDimensionHeightInUserUnits
        {
                get
                {
                    double nVal = 0.0;
                    try
                    {
                        nVal = Convert.ToDouble(TextBox3.Text);
                    }
                    catch
                    {
                        nVal = 0;
                    }

                    return nVal;
                }
        }
        /// <summary>
        /// Reads the same TextBox1 as the package length and camera properties; what the text means
        /// depends on the form type chosen at construction.
        /// </summary>
        public double RangerZInInches
        {
            get
            {
                double nVal = 0.0;
                try
                {
                    nVal = Convert.ToDouble(TextBox1.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        public double RangerLeftEdgeInInches
        {
            get
            {
                double nVal = 0.0;
                try
                {
                    nVal = Convert.ToDouble(TextBox2.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        public double RangerRightEdgeInInches
        {
            get
            {
                double nVal = 0.0;
                try
                {
                    nVal = Convert.ToDouble(TextBox3.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        /// <summary>
        /// ToUInt32 rejects a fraction such as "12.5" as a format error, and a negative such as
        /// "-3" or anything above 4294967295 as an overflow. Each of these is caught and reads as
        /// 0.
        /// </summary>
        public UInt32 RangerTachometer
        {
            get
            {
                UInt32 nVal = 0;
                try
                {
                    nVal = Convert.ToUInt32(TextBox4.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }


        public double CameraFocusDistanceInInches
        {
            get
            {
                double nVal = 0.0;
                try
                {
                    nVal = Convert.ToDouble(TextBox1.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        /// <summary>
        /// The 0 to 255 range shown in the instructions is not checked here: "300" reads as 300,
        /// while "12.5" fails ToInt32 and reads as 0.
        /// </summary>
        public int CameraWhiteLevel
        {
            get
            {
                int nVal = 0;
                try
                {
                    nVal = Convert.ToInt32(TextBox1.Text);
                }
                catch
                {
                    nVal = 0;
                }
               
                return nVal;
            }
        }

        public int CameraBlackLevel
        {
            get
            {
                int nVal = 0;
                try
                {
                    nVal = Convert.ToInt32(TextBox2.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        /// <summary>
        /// The serial number is parsed as an unsigned 32-bit integer, so leading zeros are dropped
        /// ("00123" reads 123) and any letter makes it read 0.
        /// </summary>
        public uint CameraSerialNumber
        {
            get
            {
                uint nVal = 0;
                try
                {
                    nVal = Convert.ToUInt32(TextBox1.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }


        public uint CameraFocalLenghtInMM
        {
            get
            {
                uint nVal = 0;
                try
                {
                    nVal = Convert.ToUInt32(TextBox2.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        public uint CameraNearWorkingDistanceInInches
        {
            get
            {
                uint nVal = 0;
                try
                {
                    nVal = Convert.ToUInt32(TextBox3.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }

        public uint CameraFarWorkingDistanceInInches
        {
            get
            {
                uint nVal = 0;
                try
                {
                    nVal = Convert.ToUInt32(TextBox4.Text);
                }
                catch
                {
                    nVal = 0;
                }

                return nVal;
            }
        }
        /// <summary>
        /// Matches controls by name. "TextBox" occurs in both TextBox1–4 and lblTextBox1–4, so each
        /// label shows or hides together with its box, while lblInstructions and the buttons are
        /// untouched. Both Enabled and Visible are set, so a hidden row also takes no input.
        /// </summary>
        private void EnableControls(int nNbrOfControlsToEnable)
        {
            int nCtrlNbr = 0;
            foreach (Control c in this.Controls)
            {
                if (c.Name.Contains("TextBox"))
                {
                    // Takes the row number from the name's last character. With a count of 2,
                    // TextBox2 gives '2' - '0' = 2 ≤ 2 and stays shown, while TextBox3 gives 3 > 2
                    // and is hidden. This holds only while names end in a single digit;
                    // "TextBox10" would yield 0, which passes for any count.
                    nCtrlNbr = (int)(c.Name[c.Name.Length - 1] - '0');
                    if (nCtrlNbr <= nNbrOfControlsToEnable)
                    {
                        c.Enabled = true;
                        c.Visible = true;
                    }
                    else
                    {
                        c.Enabled = false;
                        c.Visible = false;
                    }
                }
            }
        }
    }
}
