/*
 * Logs the per-scan measurements gathered while a camera is focused and writes them out as a
 * comma-separated text file plus a grayscale strip image, alongside a small pose type and a
 * wizard-closed event argument. Callers add each scan through addDataItem, which puts it into one
 * of three lists by measurement type, keeps that list sorted, and copies the scan's first 8192
 * image bytes into a shared buffer indexed by a running scan counter. The best-coarse, gain and
 * final-focus setters and RecordPolynomialCoefficients only store values that appear in the text
 * file's last two lines. saveDataItemsToFile reads all of this state, so it is meant to run after
 * the scans and summary values have been recorded. TunnelDevicePose holds six doubles and can be
 * copied or parsed from a comma-separated string.
 */
using System;
using System.Drawing;
using System.IO;
using System.Collections;
using ZALDETIA.AV6010.FocusQualityDLLLayer;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// This class is used to log the individual scan data that is collected during the focus process.
    /// It is essentially a wrapper for an ArrayList.
    /// </summary>
    public class FocusMeasurementDataCollection
    {
        /// <summary>
        /// The type is not written to the text file; it only chooses which list an item goes into
        /// and which sort key CompareTo uses.
        /// </summary>
        public enum eFocusMeasureDataType
        {
            CoarseFocus = 0,
            FineFocus = 1,
            Intensity = 2
        }

        private class FocusMeasurementData : IComparable
        {
            /// <summary>
            /// Only the first entries of fqtData.FocusData and fqtData.PatternData are kept; the
            /// focus score is that entry's standard deviation, and any further entries are ignored.
            /// </summary>
            public FocusMeasurementData(uint scanNbrIndex, eFocusMeasureDataType eType,
                double cameraFocusDistanceInMils, uint focusMirrorPositionInCounts, uint cameraVideoGainLevel,
                ref FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_DATA fqtData)
            {
                m_dCameraFocusDistanceInMils        = cameraFocusDistanceInMils;
                m_uCameraFSMPositionInCounts        = focusMirrorPositionInCounts;
                m_dFocusQualityScore                = fqtData.FocusData[0].Stdev;
                m_nFocusQualityStatus               = fqtData.Status;
                m_nTargetStartLocationInPixel       = fqtData.PatternData[0].StartEdge;  
                m_nTargetEndLocationInPixel         = fqtData.PatternData[0].StopEdge;
                m_nTargetAvgWhiteLevelIntensity     = fqtData.PatternData[0].SpaceAvgGray;
                m_nTargetAvgBlackLevelIntensity     = fqtData.PatternData[0].BarAvgGray;
                m_uCameraVideoGainLevel             = cameraVideoGainLevel;
                m_uScanNbrIndex                     = scanNbrIndex;
                m_eDataType                         = eType;
            }

            /// <summary>
            /// Called by ArrayList.Sort. Intensity items order by average white level and all other
            /// items by focus distance, ascending, with the key chosen from this item's type alone.
            /// Both branches return -1 or 1, never 0, so a tie returns 1.
            /// </summary>
            public int CompareTo(Object obj)
            {
                if (obj is FocusMeasurementData)
                {
                    FocusMeasurementData fmdItem = (FocusMeasurementData)obj;
                    if (this.m_eDataType == eFocusMeasureDataType.Intensity)
                    {
                        if (this.m_nTargetAvgWhiteLevelIntensity < fmdItem.m_nTargetAvgWhiteLevelIntensity) return (-1);
                        else return 1;
                    }
                    else
                    {
                        if (this.m_dCameraFocusDistanceInMils < fmdItem.m_dCameraFocusDistanceInMils) return (-1);
                        else return (1);
                    }
                }
                else
                {
                    throw new ArgumentException("object is not a FocusMeasurementData");
                }
            }

            /// <summary>
            /// Writes one text line whose column order is scan index, focus distance, mirror
            /// counts, status, score, start edge, stop edge, white level, black level and gain. The
            /// data type is not written, so a row's type is known only from which block of the file
            /// it sits in.
            /// </summary>
            public override string ToString()
            {
                string strFormat = "{0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}";
                return String.Format(strFormat, m_uScanNbrIndex, m_dCameraFocusDistanceInMils, m_uCameraFSMPositionInCounts,
                                    m_nFocusQualityStatus, m_dFocusQualityScore, m_nTargetStartLocationInPixel, 
                                    m_nTargetEndLocationInPixel, m_nTargetAvgWhiteLevelIntensity, m_nTargetAvgBlackLevelIntensity,
                                    m_uCameraVideoGainLevel);
            }

            private double  m_dCameraFocusDistanceInMils;
            private uint    m_uCameraFSMPositionInCounts;
            private double  m_dFocusQualityScore;
            private int     m_nFocusQualityStatus;
            private int     m_nTargetStartLocationInPixel;
            private int     m_nTargetEndLocationInPixel;
            private int     m_nTargetAvgWhiteLevelIntensity;
            private int     m_nTargetAvgBlackLevelIntensity;
            private uint    m_uCameraVideoGainLevel;
            private uint    m_uScanNbrIndex;
            private eFocusMeasureDataType m_eDataType;
        }

        /// <summary>
        /// Caps how many scans keep an image row; at 8192 bytes per scan the buffer is 60 × 8192 =
        /// 491,520 bytes.
        /// </summary>
        private const int maxNbrOfScansThatCanBeSaved = 60;
        private const int m_nNbrOfPolynomialCoeff = 5;
        /// <summary>
        /// One list per measurement type; each is re-sorted after every insert so it stays in
        /// CompareTo order.
        /// </summary>
        private ArrayList   m_ListOfCoarseFocusDataItems;
        private ArrayList   m_ListOfFineFocusDataItems;
        private ArrayList   m_ListOfIntensityDataItems;
        /// <summary>
        /// Holds the five fitted coefficients, all zero until RecordPolynomialCoefficients is given
        /// an array of at least five values.
        /// </summary>
        private double[]    m_arrPolynomialCoeff = new double[m_nNbrOfPolynomialCoeff];
        
        /// <summary>
        /// Counts scans of every type together, so it is both the scan index stored in each item
        /// and the row of the image buffer that scan fills.
        /// </summary>
        private uint        m_uDataPointItemNbr;
        private byte[]      m_arrCameraImageData;
        private double      m_dBestCoarseFocusDistanceInInhes;
        private double      m_uCameraVideoGain;
        private double      m_dFinalFocusDistanceInInhes;

        /// <summary>
        /// Write-only, like the two setters below; the value is read only when the summary line of
        /// the text file is written.
        /// </summary>
        public double BestCoarseFocusInInches
        {
            set
            {
                m_dBestCoarseFocusDistanceInInhes = value;
            }
        }

        public double VideoGainSetpoint
        {
            set
            {
                m_uCameraVideoGain = value;
            }
        }

        public double FinalFocusInInches
        {
            set
            {
                m_dFinalFocusDistanceInInhes = value;
            }
        }

        /// <summary>
        /// Copies elements 0 to 4 when the array has at least five; a shorter array is ignored and
        /// the previous coefficients stay, while elements past the fifth are dropped.
        /// </summary>
        public void RecordPolynomialCoefficients(ref double[] polyCoeff)
        {
            if (polyCoeff.GetLength(0) >= m_nNbrOfPolynomialCoeff)
            {
                for (int i = 0; i < m_nNbrOfPolynomialCoeff; i++)
                {
                    m_arrPolynomialCoeff[i] = polyCoeff[i];
                }
            }
        }

        /// <summary>
        /// The argument is only the starting capacity of each list; the lists still grow past it,
        /// and the image buffer size does not depend on it.
        /// </summary>
        public FocusMeasurementDataCollection(int intialArraySize)
        {
            m_ListOfCoarseFocusDataItems    = new ArrayList(intialArraySize);
            m_ListOfFineFocusDataItems      = new ArrayList(intialArraySize);
            m_ListOfIntensityDataItems      = new ArrayList(intialArraySize);
            m_uDataPointItemNbr             = 0;
            // We will save the first 60 scans
            m_arrCameraImageData            = new byte[maxNbrOfScansThatCanBeSaved * 8192];
        }

        /// <summary>
        /// Resets the lists and the scan counter so new scans overwrite image rows from the top;
        /// the image buffer, coefficients and summary values are left as they were.
        /// </summary>
        public void clearAllDataItem()
        {
            m_ListOfCoarseFocusDataItems.Clear();
            m_ListOfFineFocusDataItems.Clear();
            m_ListOfIntensityDataItems.Clear();
            m_uDataPointItemNbr = 0;
        }

        /// <summary>
        /// Each call adds one item and sorts that whole list, so n adds cost n sorts. The scan
        /// counter rises on every call, for any type and past sixty, so scan indexes stay unique
        /// until cleared. An eType outside the three values adds no item but still uses a scan
        /// index and an image row.
        /// </summary>
        public void addDataItem(eFocusMeasureDataType eType, double cameraFocusDistanceInMils, uint focusMirrorPositionInCounts, 
                                uint cameraVideoGainLevel, ref FocusQualityDLLLayer.FocusQualityDLLLayer.FQT_DATA fqtData)
        {
            switch (eType)
            {
                case eFocusMeasureDataType.CoarseFocus:
                    m_ListOfCoarseFocusDataItems.Add(new FocusMeasurementData(m_uDataPointItemNbr, eType, cameraFocusDistanceInMils,
                                                                              focusMirrorPositionInCounts, cameraVideoGainLevel, ref fqtData));
                    m_ListOfCoarseFocusDataItems.Sort();
                    break;
                case eFocusMeasureDataType.FineFocus:
                    m_ListOfFineFocusDataItems.Add(new FocusMeasurementData(m_uDataPointItemNbr, eType, cameraFocusDistanceInMils, 
                                                                            focusMirrorPositionInCounts, cameraVideoGainLevel, ref fqtData));
                    m_ListOfFineFocusDataItems.Sort();
                    break;
                case eFocusMeasureDataType.Intensity:
                    m_ListOfIntensityDataItems.Add(new FocusMeasurementData(m_uDataPointItemNbr, eType, cameraFocusDistanceInMils, 
                                                                            focusMirrorPositionInCounts, cameraVideoGainLevel, ref fqtData));
                    m_ListOfIntensityDataItems.Sort();
                    break;
            }

            if (m_uDataPointItemNbr < maxNbrOfScansThatCanBeSaved)
            {
                // Copies 8192 bytes from the start of the scan image into row m_uDataPointItemNbr;
                // for the third scan (counter 2) that starts at offset 16,384. The source array
                // must hold at least 8192 bytes, or Array.Copy throws.
                Array.Copy(fqtData.ImageData.Image, 0, m_arrCameraImageData, (int)m_uDataPointItemNbr * 8192, 8192);
            }

            m_uDataPointItemNbr++;
        }

        /// <summary>
        /// Writes the text file first and the PNG second, each in its own try block, so a failure
        /// in one is reported by message box and the other is still attempted.
        /// </summary>
        public void saveDataItemsToFile(string strCameraName, string strDirectoryPath)
        {
            int         i               = 0;
            string      strPixelImage   = String.Empty;
            string      strFilePath     = String.Empty;
            StreamWriter streamFD       = null;

            try
            {
                // For directory "logs" and camera "CamA" the files become logs\CamA_FocusData.txt
                // and logs\CamA_FocusData.png; with no directory the names are relative to the
                // current directory, and a missing camera name becomes "Unknown".
                if (String.IsNullOrEmpty(strDirectoryPath) == false)
                {
                    strFilePath += strDirectoryPath;
                    strFilePath += "\\";
                }
                if (String.IsNullOrEmpty(strCameraName) == false)
                {
                    strFilePath += strCameraName;
                }
                else
                {
                    strFilePath += "Unknown";
                }
                strFilePath += "_FocusData";
                strPixelImage = strFilePath;
                strFilePath += ".txt";
                strPixelImage += ".png";
                
                streamFD = new StreamWriter(strFilePath);

                // Blocks are written coarse, then intensity, then fine, each already in its sorted
                // order.
                for (i = 0; i < m_ListOfCoarseFocusDataItems.Count; i++)
                {
                    streamFD.WriteLine(m_ListOfCoarseFocusDataItems[i].ToString());
                }

                for (i = 0; i < m_ListOfIntensityDataItems.Count; i++)
                {
                    streamFD.WriteLine(m_ListOfIntensityDataItems[i].ToString());
                }

                for (i = 0; i < m_ListOfFineFocusDataItems.Count; i++)
                {
                    streamFD.WriteLine(m_ListOfFineFocusDataItems[i].ToString());
                }

                // The summary line holds best coarse focus, video gain and final focus, in that
                // order.
                streamFD.WriteLine(String.Format("{0}, {1}, {2}", m_dBestCoarseFocusDistanceInInhes, m_uCameraVideoGain, m_dFinalFocusDistanceInInhes));
                // Coefficients are written from index 4 down to index 0.
                streamFD.WriteLine(String.Format("{0}, {1}, {2}, {3}, {4}", m_arrPolynomialCoeff[4], m_arrPolynomialCoeff[3],
                                    m_arrPolynomialCoeff[2], m_arrPolynomialCoeff[1], m_arrPolynomialCoeff[0]));
            }
            catch (SystemException e)
            {
                AV6010Install.AV6010_MessageBox("Unable to save focus data to file. Caught exception: " + e.ToString());
            }
            finally
            {
                if (streamFD != null)
                {
                    streamFD.Close();
                }
            }

            try
            {
                if (m_uDataPointItemNbr > 0)
                {
                    // Height is the number of saved rows: 75 scans give 60 rows, 12 scans give 12.
                    UInt32 uNbrOfScans = (m_uDataPointItemNbr < maxNbrOfScansThatCanBeSaved) ? m_uDataPointItemNbr : maxNbrOfScansThatCanBeSaved;
                    Bitmap imageBitmap = new Bitmap(8192, (int)uNbrOfScans, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    Rectangle    rect  = new Rectangle(0, 0, imageBitmap.Width, imageBitmap.Height);
                    System.Drawing.Imaging.BitmapData  imageData = imageBitmap.LockBits(rect, System.Drawing.Imaging.ImageLockMode.ReadWrite, imageBitmap.PixelFormat);
                    IntPtr               ip         = imageData.Scan0;
                    // At 24 bits per pixel a row is 8192 × 3 = 24,576 bytes, already a multiple of
                    // four, so the locked stride has no padding and width × height × 3 covers the
                    // whole bitmap.
                    int                  bytes      = imageBitmap.Width * imageBitmap.Height * 3;
                    byte[]               rgbValues  = new byte[bytes];
                    System.Runtime.InteropServices.Marshal.Copy(ip, rgbValues, 0, bytes);
                    
                    int                  j          = 0;
                    // Each gray byte is written to all three colour channels, and j walks the
                    // buffer row after row, so pixel (x, row) takes m_arrCameraImageData[row ×
                    // 8192 + x].
                    for (i = 0; i < rgbValues.Length; i += 3)
                    {
                        byte pixel  = m_arrCameraImageData[j++];
                        rgbValues[i]   = pixel;
                        rgbValues[i+1] = pixel;
                        rgbValues[i+2] = pixel;
                    }
                    
                    System.Runtime.InteropServices.Marshal.Copy(rgbValues, 0, ip, bytes);
                    imageBitmap.UnlockBits(imageData);
                    // GetFullPath maps a path written with backslashes under Mono's IO mapping;
                    // Bitmap.Save alone does not.
                    imageBitmap.Save(Path.GetFullPath(strPixelImage));
                }
            }
            catch (Exception e)
            {
                AV6010Install.AV6010_MessageBox("Unable to save focus image data to file. Caught exception: " + e.ToString());
            }
        }
    }

    /// <summary>
    /// Holds a position and three angles as public fields; ToString prints the positions with three
    /// decimals and the angles with two.
    /// </summary>
    public class TunnelDevicePose
    {
        public double m_dX;
        public double m_dY;
        public double m_dZ;
        public double m_dRoll;
        public double m_dPitch;
        public double m_dYaw;
        /// <summary>
        /// Constructor
        /// </summary>
        public TunnelDevicePose()
        {
            m_dX = m_dY = m_dZ = m_dRoll = m_dPitch = m_dYaw = 0.0;
        }

        public override string ToString()
        {
            string strFormat = "X={0:F3}, Y={1:F3}, Z={2:F3}, Roll={3:F2}, Pitch={4:F2}, Yaw={5:F2}";
            return String.Format(strFormat, m_dX, m_dY, m_dZ, m_dRoll, m_dPitch, m_dYaw);
        }

        /// <summary>
        /// Copy constructor; argPose must not be null, or reading its fields throws.
        /// </summary>
        public TunnelDevicePose(TunnelDevicePose argPose)
        {
            m_dX        = argPose.m_dX;
            m_dY        = argPose.m_dY;
            m_dZ        = argPose.m_dZ;
            m_dRoll     = argPose.m_dRoll;
            m_dPitch    = argPose.m_dPitch;
            m_dYaw      = argPose.m_dYaw;
        }

        /// <summary>
        /// Copies this pose into the caller's object instead of returning one, so argPose must
        /// already exist.
        /// </summary>
        public void getPose(TunnelDevicePose argPose)
        {
            argPose.m_dX        = m_dX;
            argPose.m_dY        = m_dY;
            argPose.m_dZ        = m_dZ;
            argPose.m_dRoll     = m_dRoll;
            argPose.m_dPitch    = m_dPitch;
            argPose.m_dYaw      = m_dYaw;
        }

        public void setPose(TunnelDevicePose argPose)
        {
            this.m_dX       = argPose.m_dX;
            this.m_dY       = argPose.m_dY;
            this.m_dZ       = argPose.m_dZ;
            this.m_dRoll    = argPose.m_dRoll;
            this.m_dPitch   = argPose.m_dPitch;
            this.m_dYaw     = argPose.m_dYaw;
        }

        /// <summary>
        /// Returns true only when the string splits into exactly six numbers; on false, strErrorMsg
        /// explains why, and the return value is the only success signal.
        /// </summary>
        public bool setPose(string strPoseToParse, ref string strErrorMsg)
        {
            strErrorMsg = String.Empty;
            bool bTransformSpecified = false;
            try
            {
                // <X, Y, Z, Roll, Pitch, Yaw>
                string strPoseWithoutSpaces = strPoseToParse.Replace(" ", "");
                // Only spaces are removed before splitting, so "1, 2, 3, 0, 0, 90" yields six
                // tokens, while "1,2,3" yields three and the message reports "3 detected".
                string[] arrPoseTokens = strPoseWithoutSpaces.Split(new Char[] { ',' });
                if (6 == arrPoseTokens.Length)
                {
                    m_dX = Convert.ToDouble(arrPoseTokens[0]);
                    m_dY = Convert.ToDouble(arrPoseTokens[1]);
                    m_dZ = Convert.ToDouble(arrPoseTokens[2]);
                    m_dRoll = Convert.ToDouble(arrPoseTokens[3]);
                    m_dPitch = Convert.ToDouble(arrPoseTokens[4]);
                    m_dYaw = Convert.ToDouble(arrPoseTokens[5]);
                    bTransformSpecified = true;
                }
                else
                {
                    //
                    // Incorrect number of parameters in the Pose
                    //
                    strErrorMsg = "Unable to parse contents of pose '" + strPoseToParse + "'." + Environment.NewLine +
                        "Six parameters are required, " + arrPoseTokens.Length +
                        " detected.";
                }
            }
            catch (FormatException)
            {
                strErrorMsg = "Unable to parse contents of pose '" + strPoseToParse + "'." + Environment.NewLine +
                    "Format error.";
            }
            catch (OverflowException)
            {
                strErrorMsg = "Unable to parse contents of pose '" + strPoseToParse + "'." + Environment.NewLine +
                    "Numeric value causes an overflow.";
            }
            catch (Exception e)
            {
                // A null input string lands here, since calling Replace on null throws.
                strErrorMsg = "Unable to parse contents of pose '" + strPoseToParse + "'." + Environment.NewLine +
                    "Caught Exception: " + e.ToString();
            }
            return bTransformSpecified;
        }
    }

    /// <summary>
    /// m_bWizardFinished starts false, so handlers see an unfinished wizard unless the sender sets
    /// it.
    /// </summary>
    public class WizardFormClosedEventArgs : EventArgs
    {
        public bool m_bWizardFinished;

        public WizardFormClosedEventArgs()
        {
            m_bWizardFinished = false;
        }
    }
}
