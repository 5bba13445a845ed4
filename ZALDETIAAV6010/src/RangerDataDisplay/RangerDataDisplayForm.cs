/*
 * Shows the latest code word measurements from a Ranger as a bar graph of height against Y offset,
 * and reports the bar under the mouse in a status bar. The Ranger's CodeWordDataRcvdEvent hands
 * each new result set to a handler. When the radio buttons select that pattern generator, the
 * handler copies the data into the form's arrays under a lock and raises a refresh flag. A
 * designer timer polls the flag and invalidates the picture box. Its Paint handler redraws the
 * grid, scales and bars and clears the flag. Paint also computes the graphing rectangle and pixel
 * scales that the mouse handlers reuse to turn a pointer position into a Y offset and find a bar
 * within a quarter inch of it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.RangerDataDisplay
{
    public partial class RangerDataDisplayForm : Form
    {
        private InstallApp.Ranger m_hRanger;
        private uint m_uCodeWordTachometerCount = 0;
        /// <summary>
        /// Source of the most recent event, stored even when the event is filtered out. A value of
        /// 0 matches the Left button and any other value matches the Right button.
        /// </summary>
        private ushort m_uDOESource = 0;
        /// <summary>
        /// Number of valid entries at the front of the code word arrays; Paint and MouseMove read
        /// only that many.
        /// </summary>
        private ushort m_uNbrOfCodeWordsFound = 0;
        /// <summary>
        /// Set when new data has been copied and cleared by Paint; the display timer repaints only
        /// while it is set.
        /// </summary>
        private bool m_bCodeWordDisplayRefreshRequired = false;
        /// <summary>
        /// Guards the count and arrays while the event handler overwrites them and Paint reads
        /// them.
        /// </summary>
        private readonly object m_CodeWordDataLock = new object();

        /// <summary>
        /// Pixels reserved at the left of the picture box for the height labels and below the graph
        /// for the Y offset labels.
        /// </summary>
        private const int nVertScaleTextWidth = 40;
        private const int nHorzScaleTextWidth = 30;

        // The graphing area covers 40000 mils of height and 50000 mils of Y offset,
        // centred on a Y offset of zero. Values outside that range are not displayed.
        private const uint maxZHeightInMilliInch = 40000;
        /// <summary>
        /// Stored offsets are shifted by this half range, so -25000 lands on the left edge of the
        /// graph and 0 in its centre.
        /// </summary>
        private const uint maxYOffsetInMilliInch = 25000;
        private const uint rangeYOffsetInMilliInch = maxYOffsetInMilliInch * 2;

        /// <summary>
        /// Fixed-size buffers that receive maxCodeWordIndex entries from each accepted event;
        /// Array.Copy throws if an event's arrays hold fewer.
        /// </summary>
        ushort[] m_arrCodeWordIndex = new ushort[InstallApp.Ranger.maxCodeWordIndex];
        uint[] m_arrCodeWordLocation = new uint[InstallApp.Ranger.maxCodeWordIndex];
        uint[] m_arrCodeWordHeight = new uint[InstallApp.Ranger.maxCodeWordIndex];
        int[] m_arrCodeWordYOffset = new int[InstallApp.Ranger.maxCodeWordIndex];
        /// <summary>
        /// Set by each Paint and read by MouseMove; before the first paint it is empty and both
        /// scales are 1, so pointer positions convert with those initial values until then.
        /// </summary>
        private Rectangle graphingRect = new Rectangle();
        /// <summary>
        /// Pixels per mil on each axis, recomputed from the graphing rectangle in every Paint.
        /// </summary>
        private double vertScaleMilliInchToPixel = 1;
        private double horzScaleMilliInchToPixel = 1;

        // Mouse tracking control variables for the user display.
        private bool m_bMouseTracking;
        /// <summary>
        /// Y offset under the pointer in mils, written by MouseMove and used by Paint to pick the
        /// bar reported in the status bar.
        /// </summary>
        private int m_nMouseYOffsetValueInMilliInch;

        // *** event handler declaration for the event we will be listening for.
        ZALDETIA.AV6010.InstallApp.Ranger.CodeWordDataRcvdEventHandler eventCodeWordHandler;

        /// <summary>
        /// Subscribes after InitializeComponent, so the radio buttons the handler reads already
        /// exist. The delegate is kept in eventCodeWordHandler so that Dispose can remove the same
        /// instance.
        /// </summary>
        public RangerDataDisplayForm(InstallApp.Ranger hRanger)
        {
            m_hRanger = hRanger;
            InitializeComponent();

            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);

            // Initial condition for the display.
            btnBothPG.Checked = true;

            // *** set up event handler to catch and cache the code word data
            eventCodeWordHandler = new InstallApp.Ranger.CodeWordDataRcvdEventHandler(CodeWordDataRcvdEventHandler);
            m_hRanger.CodeWordDataRcvdEvent += eventCodeWordHandler;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            // Unsubscribing stops the Ranger from holding a reference to this form and calling
            // into it after disposal; nulling the field makes a second Dispose skip this step.
            if (eventCodeWordHandler != null)
            {
                // *** disconnect the event handler
                m_hRanger.CodeWordDataRcvdEvent -= eventCodeWordHandler;
                eventCodeWordHandler = null;
            }

            base.Dispose(disposing);
        }


        /// <summary>
        /// The whole update happens inside the lock, so Paint never pairs a count from one event
        /// with arrays from another. An event whose source does not match the checked button leaves
        /// the previous data and the refresh flag untouched, so the graph keeps showing the last
        /// accepted set.
        /// </summary>
        private void CodeWordDataRcvdEventHandler(object sender, InstallApp.Ranger.CodeWordDataEventArgs arg)
        {
            lock (m_CodeWordDataLock)
            {
                m_uDOESource = arg.m_uDOESource;

                // Only display information for the selected PG

                if ((btnBothPG.Checked) ||
                    ((btnLeftPG.Checked) && (m_uDOESource == 0)) ||
                    ((btnRightPG.Checked) && (m_uDOESource != 0)))
                {
                    m_uNbrOfCodeWordsFound = arg.m_uNbrOfCodeWordsFound;
                    m_uCodeWordTachometerCount = arg.m_uTachometerCount;
                    Array.Copy(arg.m_arrCodeWordIndex, m_arrCodeWordIndex, InstallApp.Ranger.maxCodeWordIndex);
                    Array.Copy(arg.m_arrCodeWordHeight, m_arrCodeWordHeight, InstallApp.Ranger.maxCodeWordIndex);
                    Array.Copy(arg.m_arrCodeWordYOffset, m_arrCodeWordYOffset, InstallApp.Ranger.maxCodeWordIndex);
                    m_bCodeWordDisplayRefreshRequired = true;
                }
            }
        }

        /// <summary>
        /// The designer sets no Interval, so the WinForms default of 100 ms applies; nothing is
        /// redrawn until new data has arrived.
        /// </summary>
        private void OnDisplayTimerTick(object sender, EventArgs e)
        {

            if (m_bCodeWordDisplayRefreshRequired)
            {
                imageDataPictBox.Invalidate();
                this.Update();
            }
        }

        /// <summary>
        /// Redraws everything on each call: background, borders, green grid with inch labels and
        /// minor ticks, then one black bar per code word, and last the status bar readout while the
        /// pointer is over the box.
        /// </summary>
        private void imageDataPictBox_Paint(object sender, PaintEventArgs e)
        {
            // Redo entire graph frame and graphs...

            Graphics g = e.Graphics;
            Rectangle cbounds = imageDataPictBox.ClientRectangle;

            // Paint the background yellow. 
            Brush brush = new SolidBrush(Color.Yellow);
            g.FillRectangle(brush, cbounds);

            int x, y;

            uint horzNumberVertBarDivs = 10;
            uint horzNbrDivsForOneVertBar = 5;

            uint vertNumberHorzBarDivs = 8;
            uint vertNbrDivsForHorzBar = 5;

            // graphingRect keeps Y = 0, so graphingRect.Height is also the pixel row of the
            // graph's bottom edge and of zero height.
            graphingRect = cbounds;
            graphingRect.Width -= nVertScaleTextWidth;
            graphingRect.Height -= nHorzScaleTextWidth;
            graphingRect.X += nVertScaleTextWidth;

            // Example: a graphing area 550 pixels wide gives 550 / 50000 = 0.011 pixels per mil,
            // so a 5000 mil division is 55 pixels.
            vertScaleMilliInchToPixel = (double)(graphingRect.Height) / maxZHeightInMilliInch;
            horzScaleMilliInchToPixel = (double)(graphingRect.Width) / rangeYOffsetInMilliInch;

            // Get the axis origins relative to the picture window
            int xOrigin = 0;
            int yOrigin = 0;

            // Create black pen
            Pen blackPen = new Pen(Color.Black, 2f);
            blackPen.Width = 2;
            blackPen.Color = Color.Black;

            // Draw graphing area.
            g.DrawRectangle(blackPen, cbounds);
            g.DrawRectangle(blackPen, graphingRect);
            
            //Draw the horizontal scale.  
            string text = "Sample Text";
            Font f = new Font("Arial", 10);
            SolidBrush drawBrush = new SolidBrush(Color.Black);

            // Create a point for upper-left corner of drawing.
            PointF drawPoint = new PointF();


            // Draw the vertical lines
            blackPen.Width = 1;
            blackPen.Color = Color.Green;

            // Ten divisions of 5000 mils each; lines are drawn only at x = 1 to 9 because the
            // rectangle's sides bound the first and last division.
            double horzScaleDivDistancePixels = (double)rangeYOffsetInMilliInch / horzNumberVertBarDivs * horzScaleMilliInchToPixel;
            double horzBarSpacingPixels = horzScaleDivDistancePixels / horzNbrDivsForOneVertBar;


            for (x = 1; x < horzNumberVertBarDivs; x++)
            {
                int x2 = Convert.ToInt32(Math.Floor(x * horzScaleDivDistancePixels)) + graphingRect.X;

                g.DrawLine(blackPen, x2, 0, x2, graphingRect.Height);

                // Need to put text on this region

                text = Convert.ToString(Convert.ToInt32(Math.Floor(
                        (x * horzScaleDivDistancePixels / horzScaleMilliInchToPixel) - maxYOffsetInMilliInch) / 1000.0));

                // The label converts the line back to mils, subtracts 25000 and gives inches: -20
                // at x = 1, 0 at x = 5 and 20 at x = 9. It is centred using the font size times
                // half the character count as an approximate width.
                drawPoint.X = x2 - (f.Size * text.Length / 2);
                drawPoint.Y = graphingRect.Height + 7;
                g.DrawString(text, f, drawBrush, drawPoint);
            }

            // Four minor ticks between each pair of lines, 10 pixels tall, rising from the bottom
            // edge.
            for (x = 0; x < horzNumberVertBarDivs; x++)
            {
                for (y = 1; y < horzNbrDivsForOneVertBar; y++)
                {
                    int x2 = Convert.ToInt32(Math.Floor(x * horzScaleDivDistancePixels + y * horzBarSpacingPixels)) + graphingRect.X;
                    g.DrawLine(blackPen, x2, graphingRect.Height, x2, graphingRect.Height - 10);
                }
            }

            // Eight divisions of 5000 mils counted down from the top, so row y is labelled (40000
            // - y * 5000) / 1000: 35 inches at y = 1 down to 5 at y = 7.
            double vertScaleDivDistancePixels = (double)maxZHeightInMilliInch / vertNumberHorzBarDivs * vertScaleMilliInchToPixel;
            double vertBarSpacingPixels = vertScaleDivDistancePixels / vertNbrDivsForHorzBar;

            for (y = 1; y < vertNumberHorzBarDivs; y++)
            {
                int y2 = Convert.ToInt32(Math.Floor(y * vertScaleDivDistancePixels));
                g.DrawLine(blackPen, graphingRect.X, y2, graphingRect.Width + graphingRect.X, y2);

                // Need to put text on this region

                text = Convert.ToString(Convert.ToInt32(Math.Floor(
                    ((double)maxZHeightInMilliInch - (y * vertScaleDivDistancePixels / vertScaleMilliInchToPixel)) / 1000.0)));

                // Right-aligns the label against the graph's left edge by taking point size times
                // character count as its width, and centres it vertically on the line.
                drawPoint.X = graphingRect.X - f.SizeInPoints * text.Length;
                drawPoint.Y = y2 - f.Height / 2;
                g.DrawString(text, f, drawBrush, drawPoint);
            }

            // Minor ticks 10 pixels long along the left edge, four per division.
            for (x = 0; x < vertNumberHorzBarDivs; x++)
            {
                for (y = 1; y < vertNbrDivsForHorzBar; y++)
                {
                    int y2 = Convert.ToInt32(Math.Floor(x * vertScaleDivDistancePixels + y * vertBarSpacingPixels));
                    g.DrawLine(blackPen, graphingRect.X, y2, graphingRect.X + 10, y2);
                }
            }

            // Index of the bar matched to the pointer, or -1 when none is within range.
            int nLocatedCodeWordAtIndex = -1;

            blackPen.Width = 1;
            blackPen.Color = Color.Black;

            // Cleared before the lock is taken, so an event arriving during this paint sets it
            // again and the next tick repaints.
            m_bCodeWordDisplayRefreshRequired = false;

            lock(m_CodeWordDataLock)
            {
                // Draw the code word location.
                for (x = 0; x < m_uNbrOfCodeWordsFound; x++)
                {
                    // Example: at 0.011 pixels per mil, an offset of -5000 maps to (-5000 + 25000)
                    // * 0.011 = 220 pixels right of the graph's left edge. The bar rises from the
                    // bottom edge by height times the vertical scale.
                    int xOffset = Convert.ToInt32(Math.Floor((m_arrCodeWordYOffset[x] + maxYOffsetInMilliInch) * horzScaleMilliInchToPixel)) + graphingRect.X;
                    int nBarHeightInPixels = Convert.ToInt32(Math.Floor(m_arrCodeWordHeight[x] * vertScaleMilliInchToPixel));

                    g.DrawLine(blackPen, xOffset, graphingRect.Height, xOffset, graphingRect.Height - nBarHeightInPixels);

                    // If we are hovering the mouse, check for a code word whose Y offset value lies within a 
                    // quarter inch of our pointer. Being exact on the Y offset is not as important as the
                    // Z height, since we are displaying the Z height value where the x-axis locates that code word.

                    if (Math.Abs(m_arrCodeWordYOffset[x] - m_nMouseYOffsetValueInMilliInch) < 250)
                    {
                        // The loop does not stop here, so with several bars within 250 mils the
                        // last in array order is reported; MouseMove reports the first.
                        nLocatedCodeWordAtIndex = x;
                    }
                }
            }

            // The readout shows the raw stored offset and height values, not inches.
            if (m_bMouseTracking)
            {
                if (nLocatedCodeWordAtIndex != -1)
                {
                    toolStripYOffset.Text = "Y = " + m_arrCodeWordYOffset[nLocatedCodeWordAtIndex].ToString();
                    toolStripZHeight.Text = "Z = " + m_arrCodeWordHeight[nLocatedCodeWordAtIndex].ToString();
                }
                else
                {
                    toolStripYOffset.Text = "Y = Undefined";
                    toolStripZHeight.Text = "Z = Undefined";
                }
            }
        }

        /// <summary>
        /// Tracking is on only while the pointer is inside the picture box; MouseMove and Paint
        /// update the status bar only in that state.
        /// </summary>
        private void imageDataPictBox_MouseEnter(object sender, EventArgs e)
        {
            m_bMouseTracking = true;
            Cursor.Current = Cursors.Cross;
        }

        /// <summary>
        /// Resets the readout to dashes, which Paint then leaves alone because tracking is off.
        /// </summary>
        private void imageDataPictBox_MouseLeave(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.Default;
            m_bMouseTracking = false;
            toolStripYOffset.Text = "Y = -";
            toolStripZHeight.Text = "Z = -";
        }

        private void imageDataPictBox_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_bMouseTracking)
            {
                // Convert position to value and set the status bar to that mojo.
                m_nMouseYOffsetValueInMilliInch = Convert.ToInt32((e.Location.X - graphingRect.X) / horzScaleMilliInchToPixel - maxYOffsetInMilliInch);
                // The line above inverts Paint's bar mapping: with the graph starting at pixel 40
                // and 0.011 pixels per mil, pointer x = 315 gives 275 / 0.011 - 25000 = 0 mils.
                // The delta stays -1 unless a bar is found, which selects the Undefined readout.
                double lastYOffsetDelta = -1;

                // Stops at the first bar whose offset is within 250 mils of the pointer.
                for (int i = 0; i < m_uNbrOfCodeWordsFound; i++)
                {
                    // Similar code in the imageDataPictBox_Paint() needs to be coordinated so to prevent possible bugs.

                    if (Math.Abs(m_arrCodeWordYOffset[i] - m_nMouseYOffsetValueInMilliInch) < 250)
                    {
                        toolStripYOffset.Text = "Y = " + m_arrCodeWordYOffset[i].ToString();
                        toolStripZHeight.Text = "Z = " + m_arrCodeWordHeight[i].ToString();
                        lastYOffsetDelta = Math.Abs(m_arrCodeWordYOffset[i] - m_nMouseYOffsetValueInMilliInch);
                        break;
                    }
                }

                if (lastYOffsetDelta == -1)
                {
                    toolStripYOffset.Text = "Y = Undefined";
                    toolStripZHeight.Text = "Z = Undefined";
                }
            }
        }
    }
}
