/*
 * Plots one camera frame as a line graph of intensity against sensor pixel number, with a mouse
 * readout and drag-to-zoom. Frames arrive through the Camera event and are copied under a lock
 * into a shared buffer, and a flag is set. The 25 ms display timer sees the flag and repaints.
 * Paint snapshots the buffer, draws the grid, labels and trace, then clears the flag. Mouse
 * handlers set the zoom state, which the next Paint applies. A second timer re-sends the
 * illumination mode every 7000 ms.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.AV6010.InstallApp;


namespace ZALDETIA.AV6010.CameraImageDataDisplay
{
    public partial class CameraImageDisplayForm : Form
    {
        #region Camera Display Data
        
        //partial class used to display grey level image data
        const UInt32 maxIntensity = 256;
        /// <summary>
        /// Size of both buffers and the byte count copied per frame, and also the exclusive end of
        /// the full view; an incoming array shorter than this makes Array.Copy throw.
        /// </summary>
        const UInt32 maxSensorPixelNumber = 8192;

        /// <summary>
        /// Guards m_arrImageData between the camera event handler and Paint's snapshot copy.
        /// </summary>
        readonly object m_ImageDataDataLock = new object();  //make access to image data thread safe       
        byte[] m_arrImageData = new byte[maxSensorPixelNumber];

        /// <summary>
        /// Recomputed by every Paint and then reused by the mouse handlers to turn an X coordinate
        /// back into a sensor pixel number, so they reflect the last drawn view.
        /// </summary>
        Rectangle graphingRect = new Rectangle();
        double vertScaleIntensityToPixel = 1;
        double horzScaleSensorPixelNbrToPixel = 1;
        /// <summary>
        /// Exclusive end of the displayed window; startSensorPixelNumber is its inclusive start.
        /// </summary>
        UInt32 finishSensorPixelNumber = maxSensorPixelNumber;
        #endregion

       
        Camera m_hCamera;
        Camera.CameraImageDataRcvdEventHandler eventCameraImageDataHandler;
        /// <summary>
        /// Set when a frame arrives and cleared in Paint; the display timer repaints only while it
        /// is set.
        /// </summary>
        bool m_bImageDataDisplayRefreshRequired = false;

        bool m_bMouseTracking = false;
        /// <summary>
        /// Idle moves to SizeChangeInProgress on a left press, then to ResizeRequired on a left
        /// release, then back to Idle once Paint has applied the new range; mouse enter and leave
        /// also reset it to Idle.
        /// </summary>
        enum eDisplaySizeChangeStates { Idle, SizeChangeInProgress, ResizeRequired }
        eDisplaySizeChangeStates m_eDisplaySizeState = eDisplaySizeChangeStates.Idle;
        UInt32 m_nMouseSensorPixelNbr = 0;
        UInt32 m_nMouseSensorDownPixelNbr = 0;
        /// <summary>
        /// Initial values 0 and maxSensorPixelNumber describe the full range, the same pair that
        /// the reset handlers restore.
        /// </summary>
        UInt32 m_nMouseSensorUpPixelNbr = maxSensorPixelNumber;
        UInt32 startSensorPixelNumber = 0;


        /// <summary>
        /// The delegate is kept in a field so Dispose can unsubscribe exactly the instance that was
        /// added.
        /// </summary>
        public CameraImageDisplayForm(Camera hCamera)
        {
            m_hCamera = hCamera;
            InitializeComponent();
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);

            eventCameraImageDataHandler = new Camera.CameraImageDataRcvdEventHandler(CameraImageDataRcvdEventHandler);
            m_hCamera.CameraImageDataRcvdEvent += eventCameraImageDataHandler;

            this.Text = "Image Display -- " + m_hCamera.ComponentName + " camera";
        }

        /// <summary>
        /// Unsubscribing stops the camera from calling into a disposed form, and nulling the field
        /// keeps a second Dispose from unsubscribing again.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if(eventCameraImageDataHandler != null)
            {
                m_hCamera.CameraImageDataRcvdEvent -= eventCameraImageDataHandler;
                eventCameraImageDataHandler = null;
            }
            base.Dispose(disposing);
        }

        #region Camera programming in event handlers
        /// <summary>
        /// Copying under the lock means Paint never snapshots a half-written frame.
        /// </summary>
        void CameraImageDataRcvdEventHandler(object sender, Camera.CameraImageDataEventArgs arg)
        {
            lock (m_ImageDataDataLock)
            {
                System.Array.Copy(arg.m_arrCameraImageData, m_arrImageData, maxSensorPixelNumber);  //copy arg.imageData array data to m_arrImageData 
                m_bImageDataDisplayRefreshRequired = true;
            }
        }
        #endregion

        #region Camera Illumination Control
        /// <summary>
        /// The timer starts enabled, so from construction the mode is re-sent on every 7000 ms
        /// tick.
        /// </summary>
        private void m_ctlIlluminationTimer_Tick(object sender, EventArgs e)
        {
            m_hCamera.SetCameraIlluminationMode(true);
        }
        #endregion
       
        /// <summary>
        /// Update forces the invalidated picture box to paint now rather than when the message
        /// queue is idle, which limits data-driven repaints to one per 25 ms tick.
        /// </summary>
        private void imageDisplayTimer_Tick(object sender, EventArgs e)
        {
            if (m_bImageDataDisplayRefreshRequired)
            {
                imageDataPictBox.Invalidate();
                this.Update();
            }
        }

        private void imageDataPictBox_Paint(object sender, PaintEventArgs e)
        {
            // A local snapshot lets all drawing run without holding the lock.
            byte[] arrImageData = new byte[maxSensorPixelNumber];

            lock (m_ImageDataDataLock)
            {
                System.Array.Copy(m_arrImageData, arrImageData, maxSensorPixelNumber);  //copy m_arrImageData to local arrImageData 
            }

            Graphics g = e.Graphics;

            Rectangle pictRect = imageDataPictBox.ClientRectangle;
            Rectangle parentRect = imageDataPictBox.Parent.ClientRectangle;
            Point parentLoc = imageDataPictBox.Location;

            String strValue = "Grid";
            System.Drawing.Font printFont = new System.Drawing.Font("Arial", 10);
            SolidBrush sb = new SolidBrush(Color.Black);
            PointF pfLocString = new PointF();
            // Axis labels fall outside the picture box, so they are drawn on the parent form;
            // their positions add the picture box Location to box coordinates.
            Graphics gr = imageDataPictBox.Parent.CreateGraphics();
        
            Brush bGround = new SolidBrush(Color.Yellow);

            g.FillRectangle(bGround, pictRect);

            UInt32 nSensorIndicesOnHorzAxis = 8;
            UInt32 nMinorHorzTicsBetweenMajorHorzTics = 4;
            UInt32 nSensorIndicesOnVertAxis = 8;
            UInt32 nMinorVertTicsBetweenMajorVertTics = 4;

            // A drag narrower than 8 × 4 = 32 sensor pixels is ignored, but the state still
            // returns to Idle. The ends are ordered first. For example, dragging from 3000 back to
            // 1000 gives start 1000 and finish 3000, and because 2000 < 8192 the restore button
            // appears. A reset to 0..8192 hides it again.
            if (m_eDisplaySizeState == eDisplaySizeChangeStates.ResizeRequired)
            {
                if ((Math.Abs((long)m_nMouseSensorUpPixelNbr - (long)m_nMouseSensorDownPixelNbr)) >= (nSensorIndicesOnHorzAxis * nMinorHorzTicsBetweenMajorHorzTics))
                {
                    if (m_nMouseSensorDownPixelNbr > m_nMouseSensorUpPixelNbr)
                    {
                        startSensorPixelNumber = m_nMouseSensorUpPixelNbr;
                        finishSensorPixelNumber = m_nMouseSensorDownPixelNbr;
                    }
                    else
                    {
                        startSensorPixelNumber = m_nMouseSensorDownPixelNbr;
                        finishSensorPixelNumber = m_nMouseSensorUpPixelNbr;
                    }
                    btnFullView.Visible = ((finishSensorPixelNumber - startSensorPixelNumber) < maxSensorPixelNumber);
                }
                m_eDisplaySizeState = eDisplaySizeChangeStates.Idle;
            }

            // Number of points plotted. The horizontal scale is the box width divided by this: a
            // 2000-pixel window in a 500-pixel-wide box gives 0.25 screen pixels per sensor pixel.
            UInt32 finiteSensorPixelNumber = finishSensorPixelNumber - startSensorPixelNumber;

            PointF[] arrLinePnts = new PointF[finiteSensorPixelNumber];

            graphingRect = pictRect;
            // Full scale is 256 grey levels, so each level takes Height/256 screen pixels; Y is
            // later inverted so that bright values plot near the top.
            vertScaleIntensityToPixel = (double)graphingRect.Height / (double)maxIntensity;
            horzScaleSensorPixelNbrToPixel = (double)graphingRect.Width / (double)finiteSensorPixelNumber;

            Int32 n;    //sensor pixel number counter
            Int32 i;    //counting counter

            Int32 nHorzValue;
            Int32 nVertValue;

            Pen myBlackPen = new Pen(Color.Black, 2);

            myBlackPen.Width = 2;
            myBlackPen.Color = Color.Black;

            g.DrawRectangle(myBlackPen, pictRect);
            g.DrawRectangle(myBlackPen, graphingRect);

            SizeF stringSize = new SizeF();

            myBlackPen.Width = 1;
            myBlackPen.Color = Color.Green;

            // Screen distance between major gridlines: (count / 8) × scale, which reduces to width
            // / 8; the minor spacing is a quarter of that.
            double dbSensorPixelToPixelRatio =(double)finiteSensorPixelNumber/(double)nSensorIndicesOnHorzAxis*horzScaleSensorPixelNbrToPixel;

            double dbMinorSensorPixelToPixelRatio = dbSensorPixelToPixelRatio / (double)nMinorHorzTicsBetweenMajorHorzTics;
            
            // Draws 7 interior gridlines, each labelled with start + n × count / 8. With start
            // 1000 and count 2000 the labels are 1250, 1500, … 2750. Each label's area is first
            // filled with the form's BackColor so text from the previous view is overwritten.
            for (n = 1; n < (Int32)nSensorIndicesOnHorzAxis; n++)
            { //draw vertical horz axis tics

                nHorzValue = Convert.ToInt32(Math.Floor(n * dbSensorPixelToPixelRatio))+graphingRect.X;
               
                g.DrawLine(myBlackPen, nHorzValue, 0, nHorzValue, graphingRect.Height);       

                strValue = Convert.ToString(Convert.ToInt32(Math.Floor(n * dbSensorPixelToPixelRatio / horzScaleSensorPixelNbrToPixel + startSensorPixelNumber)));
                stringSize = gr.MeasureString(strValue, printFont);

                pfLocString.X = nHorzValue - stringSize.Width / 2 + parentLoc.X;
                pfLocString.Y = graphingRect.Height+5 + parentLoc.Y;
                gr.FillRectangle(
                    new SolidBrush(this.BackColor),
                    pfLocString.X, pfLocString.Y,
                    stringSize.Width, stringSize.Height);
                gr.DrawString(strValue, printFont, sb, pfLocString);
            } 

            // Three minor ticks per major interval, each 10 pixels tall, rising from the bottom
            // edge.
            for (n = 0; n < nSensorIndicesOnHorzAxis; n++)
            {
                for (i = 1; i < nMinorHorzTicsBetweenMajorHorzTics; i++)
                {
                    nHorzValue = Convert.ToInt32(Math.Floor(n * dbSensorPixelToPixelRatio + i * dbMinorSensorPixelToPixelRatio)) + graphingRect.X;                   
                    g.DrawLine(myBlackPen, nHorzValue, graphingRect.Height, nHorzValue, graphingRect.Height - 10);
                }
            } 
            //draw intensity value hash marks on vertical axis
            double dbIntensityValueToPixelRatio =(double)maxIntensity/(double)nSensorIndicesOnVertAxis*vertScaleIntensityToPixel;

            // Major spacing is 256 / 8 = 32 grey levels. The label for row n is 256 − 32n, so the
            // rows read 224, 192, … 32 from top to bottom, and each label is placed left of the
            // box by roughly its character count times the font size.
            double dbMinorIntentiyValueToPixelRatio = dbIntensityValueToPixelRatio / (double)nMinorVertTicsBetweenMajorVertTics;

            for (n = 1; n < nSensorIndicesOnVertAxis; n++)
            {
                nVertValue = Convert.ToInt32(Math.Floor(n * dbIntensityValueToPixelRatio)) ;

                g.DrawLine(myBlackPen, graphingRect.X, nVertValue, graphingRect.Width + graphingRect.X, nVertValue);

                strValue = Convert.ToString(Convert.ToInt32(Math.Floor(maxIntensity - n * dbIntensityValueToPixelRatio / vertScaleIntensityToPixel)));
                pfLocString.X = parentLoc.X - printFont.SizeInPoints * strValue.Length;
                pfLocString.Y = nVertValue - printFont.Height / 2 + parentLoc.Y;
                gr.DrawString(strValue, printFont, sb, pfLocString);
            }

            for (n = 0; n < nSensorIndicesOnVertAxis; n++)
            {
                for (i = 1; i < nMinorVertTicsBetweenMajorVertTics; i++)
                {
                    nVertValue = Convert.ToInt32(Math.Floor(n * dbIntensityValueToPixelRatio + i * dbMinorIntentiyValueToPixelRatio)) ;
                    g.DrawLine(myBlackPen, graphingRect.X, nVertValue, graphingRect.X + 10, nVertValue);
                }
            }

            myBlackPen.Width = 1;
            myBlackPen.Color = Color.Black;

            m_bImageDataDisplayRefreshRequired = false;

            n = 0;
            // X is counted from 0 within the window while the data index runs from start to
            // finish, so the first displayed sensor pixel sits at the box's left edge.
            for (UInt32 nIndex = startSensorPixelNumber; nIndex < (finishSensorPixelNumber); nIndex++)
            { //fill arrLinePnts points
                arrLinePnts[n].X = Convert.ToSingle(Math.Floor(n * horzScaleSensorPixelNbrToPixel));
                arrLinePnts[n].Y = graphingRect.Height - Convert.ToSingle(Math.Floor(arrImageData[nIndex] * vertScaleIntensityToPixel));
                n++;
            }

            g.DrawLines(myBlackPen, arrLinePnts);

            // Refreshes the status readout on every repaint so the intensity follows new frames
            // while the cursor is still; the index is an absolute sensor number into the full
            // snapshot.
            if (m_bMouseTracking && (m_eDisplaySizeState != eDisplaySizeChangeStates.ResizeRequired))
            {
                toolStripPixelNbr.Text = "Pixel # " + m_nMouseSensorPixelNbr.ToString();
                toolStripGreyLevel.Text = "Intensity = " + arrImageData[m_nMouseSensorPixelNbr].ToString();
            } 
        }

        private void imageDataPictBox_MouseEnter(object sender, EventArgs e)
        {
            m_bMouseTracking = true;
            m_eDisplaySizeState = eDisplaySizeChangeStates.Idle;
            Cursor.Current = Cursors.Cross;
        }

        private void imageDataPictBox_MouseLeave(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.Default;
            m_bMouseTracking = false;
            m_eDisplaySizeState = eDisplaySizeChangeStates.Idle;
            toolStripPixelNbr.Text = "Pixel #";
            toolStripGreyLevel.Text = "Intensity =";
        }

        private void imageDataPictBox_MouseMove(object sender, MouseEventArgs e)
        {
            // The X position is converted to a sensor number as (X − rect.X) / scale + start,
            // rounded to the nearest integer. With start 1000 and scale 0.25, X = 100 gives 1400.
            // The loop shows the value only when that number lies inside the current window.
            if (m_bMouseTracking && (m_eDisplaySizeState != eDisplaySizeChangeStates.ResizeRequired))
            {
                //y not being tracked.  Too confusing in this case since pixel has only one brightness value
                m_nMouseSensorPixelNbr = Convert.ToUInt32(((e.Location.X - graphingRect.X) / horzScaleSensorPixelNbrToPixel) + startSensorPixelNumber);
                UInt32 n = startSensorPixelNumber;
                UInt32 i = 0;
                while (n < (finishSensorPixelNumber))
                { //n is sensor pixel number, i is pixel counting variable
                    if (n == m_nMouseSensorPixelNbr)
                    {
                        toolStripPixelNbr.Text = "Pixel # " + n.ToString();
                        toolStripGreyLevel.Text = "Intensity = " + m_arrImageData[n].ToString();
                        break;
                    }
                    n++; i++;
                }
            }
        }

        /// <summary>
        /// Records the sensor pixel under the press as one end of a zoom drag.
        /// </summary>
        private void imageDataPictBox_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                m_eDisplaySizeState = eDisplaySizeChangeStates.SizeChangeInProgress;
                m_nMouseSensorDownPixelNbr = Convert.ToUInt32(((e.Location.X - graphingRect.X) / horzScaleSensorPixelNbrToPixel) + startSensorPixelNumber);
            }
        }

        private void imageDataPictBox_MouseUp(object sender, MouseEventArgs e)
        {
            // The release position is stored for any button, but only a left release that follows
            // a left press requests a resize; the invalidate makes Paint apply it.
            m_nMouseSensorUpPixelNbr = Convert.ToUInt32(((e.Location.X - graphingRect.X) / horzScaleSensorPixelNbrToPixel) + startSensorPixelNumber);
            if ((m_eDisplaySizeState == eDisplaySizeChangeStates.SizeChangeInProgress) && (e.Button == MouseButtons.Left))
            {
                m_eDisplaySizeState = eDisplaySizeChangeStates.ResizeRequired;
                imageDataPictBox.Invalidate();
            }           
        }

        private void imageDataPictBox_MouseClick(object sender, MouseEventArgs e)
        {
            // A right click resets to the full 0..8192 range through the same ResizeRequired path,
            // and Paint then hides the restore button because the width equals the maximum.
            if (e.Button == MouseButtons.Right)
            {
                m_nMouseSensorDownPixelNbr = 0;
                m_nMouseSensorUpPixelNbr = maxSensorPixelNumber;
                m_eDisplaySizeState = eDisplaySizeChangeStates.ResizeRequired;
                imageDataPictBox.Invalidate();
            }
        }

        /// <summary>
        /// Same reset as a right click, except that the button hides itself at once.
        /// </summary>
        private void btnFullView_Click(object sender, EventArgs e) //restore full view of CCD data
        {
            m_nMouseSensorDownPixelNbr = 0;
            m_nMouseSensorUpPixelNbr = maxSensorPixelNumber;
            m_eDisplaySizeState = eDisplaySizeChangeStates.ResizeRequired;
            imageDataPictBox.Invalidate();
            btnFullView.Visible = false;
        }

    }
}
