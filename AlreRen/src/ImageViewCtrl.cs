/*
 * Wraps an ImageDrawingSurface with a horizontal and a vertical scroll bar, and exposes its image,
 * zoom, pan and pixel-query members to ImageAnalyzerCtrl by plain forwarding. The surface's cursor
 * and zoom-window events are re-raised with this control as sender. Scrolling runs both ways. When
 * the surface raises UpdateScrollBars, the bars are sized and positioned from its origin, zoom and
 * image size. When the user moves a bar, both bar values are written back as the surface's origin,
 * and a guard flag keeps the first direction from triggering the second.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace AlreRen
{
    class ImageViewCtrl : UserControl
    {
        // Required designer variable.
        private System.ComponentModel.IContainer components = null;
        private ImageDrawingSurface imageDrawingSurface1;
        private System.Windows.Forms.HScrollBar hScrollBar1;
        private System.Windows.Forms.VScrollBar vScrollBar1;


        #region Initialization/Dispose
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion


        #region Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ImageViewCtrl));
            this.hScrollBar1 = new System.Windows.Forms.HScrollBar();
            this.vScrollBar1 = new System.Windows.Forms.VScrollBar();
            this.imageDrawingSurface1 = new ImageDrawingSurface();
            this.SuspendLayout();
            // 
            // hScrollBar1
            // 
            this.hScrollBar1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.hScrollBar1.Location = new System.Drawing.Point(1, 198);
            this.hScrollBar1.Name = "hScrollBar1";
            this.hScrollBar1.Size = new System.Drawing.Size(417, 17);
            this.hScrollBar1.TabIndex = 1;
            this.hScrollBar1.ValueChanged += new System.EventHandler(this.ScrollBar_ValueChanged);
            // 
            // vScrollBar1
            // 
            this.vScrollBar1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.vScrollBar1.Location = new System.Drawing.Point(418, 0);
            this.vScrollBar1.Name = "vScrollBar1";
            this.vScrollBar1.Size = new System.Drawing.Size(17, 198);
            this.vScrollBar1.TabIndex = 2;
            this.vScrollBar1.ValueChanged += new System.EventHandler(this.ScrollBar_ValueChanged);
            // 
            // imageDrawingSurface1
            // 
            this.imageDrawingSurface1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.imageDrawingSurface1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.imageDrawingSurface1.Location = new System.Drawing.Point(0, 0);
            this.imageDrawingSurface1.Name = "imageDrawingSurface1";
            this.imageDrawingSurface1.Origin = ((System.Drawing.PointF)(resources.GetObject("imageDrawingSurface1.Origin")));
            this.imageDrawingSurface1.PanMode = true;
            this.imageDrawingSurface1.Size = new System.Drawing.Size(417, 198);
            this.imageDrawingSurface1.TabIndex = 0;
            this.imageDrawingSurface1.ZoomFactor = 1F;
            this.imageDrawingSurface1.UpdateZoomWndSize += new ImageDrawingSurface.UpdateZoomWndSizeEventHandler(this.imageDrawingSurface1_UpdateZoomWndSize);
            this.imageDrawingSurface1.UpdateCursorPosition += new ImageDrawingSurface.UpdateCursorPositionInImageEventHandler(this.imageDrawingSurface1_UpdateCursorPosition);
            this.imageDrawingSurface1.UpdateScrollBars += new ImageDrawingSurface.UpdateScrollBarsEventHandler(this.imageDrawingSurface1_UpdateScrollBars);
            // 
            // ImageViewCtrl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.vScrollBar1);
            this.Controls.Add(this.hScrollBar1);
            this.Controls.Add(this.imageDrawingSurface1);
            this.Name = "ImageViewCtrl";
            this.Size = new System.Drawing.Size(435, 216);
            this.ResumeLayout(false);

        }
        #endregion


        /// <summary>
        /// Last value passed to EnableUserInterAction, kept so that method can return the previous
        /// state.
        /// </summary>
        bool m_bAllowUserActions = true;

        public ImageViewCtrl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The return code comes straight from the surface, and ImageAnalyzerCtrl hands it on to
        /// its own caller.
        /// </summary>
        public int SetImage(string strImageFilename)
        {
            return ( imageDrawingSurface1.SetImage(strImageFilename) );
        }

        public void ReleaseImage()
        {
            imageDrawingSurface1.ReleaseImage();
        }

        /// <summary>
        /// Like the other properties here, it holds no state of its own and reads and writes the
        /// surface directly.
        /// </summary>
        public float ZoomFactor 
        { 
            get { return (imageDrawingSurface1.ZoomFactor); }
            set { imageDrawingSurface1.ZoomFactor = value; }
        }

        public System.Drawing.PointF Origin
        {
            get { return (imageDrawingSurface1.Origin); }
            set { imageDrawingSurface1.Origin = value; }
        }

        // Updating cursor position in status bar
        public delegate void UpdateCursorPositionInImageEventHandler(object sender);
        /// <summary>
        /// The Description text is what the designer's property grid shows for the event;
        /// ImageAnalyzerCtrl subscribes to it in its InitializeComponent.
        /// </summary>
        [Description("Event raised when the cursor position status bar requires an update")]
        public event UpdateCursorPositionInImageEventHandler UpdateCursorPosition; 

        /// <summary>
        /// Point in image coordinates as tracked by the surface; ImageAnalyzerCtrl passes it to
        /// GetImageDataAtPoint while painting its status strip.
        /// </summary>
        public System.Drawing.Point CursorPositionInImage
        {
            get { return (imageDrawingSurface1.CursorPosInImage); } 
        }


        // Updating zoom window size in status bar
        public delegate void UpdateZoomWndSizeEventHandler(object sender);
        [Description("Event raised when the zoom window data in status bar requires an update")]
        public event UpdateZoomWndSizeEventHandler UpdateZoomWndSize; 


        public bool StretchToFit 
        { 
            get { return (imageDrawingSurface1.StretchToFit); }
            set { imageDrawingSurface1.StretchToFit = value; }
        }

        public bool PanMode
        { 
            get { return (imageDrawingSurface1.PanMode); }
            set { imageDrawingSurface1.PanMode = value; }
        }


        public void FitImageToScreen()
        {
            imageDrawingSurface1.FitImageToScreen();
        }

        public void ZoomIn()
        {
            imageDrawingSurface1.ZoomIn();
                
        }

        public void ZoomOut()
        {
            imageDrawingSurface1.ZoomOut();
        }



        /// <summary>
        /// True only while imageDrawingSurface1_UpdateScrollBars assigns bar values, so those
        /// programmatic changes do not come back through ScrollBar_ValueChanged as a new Origin.
        /// </summary>
        bool m_bSkipOriginUpdateInScrollBarValueChange = false;

        private void imageDrawingSurface1_UpdateScrollBars(object sender)
        {
            // Image can now change its view scale; need to update scroll bar

            System.Drawing.SizeF szImgSurfaceInPix = imageDrawingSurface1.Size;
            // Dividing the control size by the zoom gives the visible area in image pixels, e.g. a
            // 417 x 198 surface at zoom 2 shows 208.5 x 99 image pixels.
            szImgSurfaceInPix.Height /= imageDrawingSurface1.ZoomFactor;
            szImgSurfaceInPix.Width /= imageDrawingSurface1.ZoomFactor;
           
            System.Drawing.PointF ptOrigin;
            ptOrigin = imageDrawingSurface1.Origin;

            // Without this guard, each Value assignment below would set Origin to the rounded bar
            // values, and resetting a disabled bar to 0 would move the origin to 0.
            m_bSkipOriginUpdateInScrollBarValueChange = true;

            


            ptOrigin = new System.Drawing.PointF(ptOrigin.X, imageDrawingSurface1.Origin.Y);


            // ==================================
            // horizontal scroll-bar
            hScrollBar1.Maximum = Convert.ToInt32(imageDrawingSurface1.ImageSizeInPixel.Width);
            // Maximum is the image width and LargeChange the visible width, so the thumb size
            // reflects the visible share of the image; Convert.ToInt32 rounds ties to even, so
            // 208.5 becomes 208.
            hScrollBar1.LargeChange = Convert.ToInt32(szImgSurfaceInPix.Width);
            // The bar is turned off and reset when the whole width already fits on screen or the
            // image is stretched to fit, since there is then nothing to scroll.
            if ((szImgSurfaceInPix.Width > imageDrawingSurface1.ImageSizeInPixel.Width) || imageDrawingSurface1.StretchToFit)
            {
                hScrollBar1.Enabled = false;
                hScrollBar1.Value = 0;
            }
            else
            {
                hScrollBar1.Enabled = true;
                // Value follows the surface origin, so the thumb marks the current left edge in
                // image pixels.
                hScrollBar1.Value = Convert.ToInt32(ptOrigin.X);
            }
            // ==================================


            // ==================================
            // vertical scroll-bar
            vScrollBar1.Maximum = Convert.ToInt32(imageDrawingSurface1.ImageSizeInPixel.Height);
            // Same rules as the horizontal bar, applied to the height and to the origin's Y.
            vScrollBar1.LargeChange = Convert.ToInt32(szImgSurfaceInPix.Height);
            if ((szImgSurfaceInPix.Height > imageDrawingSurface1.ImageSizeInPixel.Height) || imageDrawingSurface1.StretchToFit)
            {
                vScrollBar1.Enabled = false;
                vScrollBar1.Value = 0;
            }
            else
            {
                vScrollBar1.Enabled = true;
                vScrollBar1.Value = Convert.ToInt32(ptOrigin.Y);
            }
            // ==================================

            m_bSkipOriginUpdateInScrollBarValueChange = false;
        }

        //  scroll-bar event handlers
        private void ScrollBar_ValueChanged(object sender, System.EventArgs e)
        {
            // Both bars share this handler, and each change sends both values, so moving one bar
            // leaves the other axis of the origin at its own bar's position.
            if (!m_bSkipOriginUpdateInScrollBarValueChange)
                imageDrawingSurface1.Origin = new System.Drawing.PointF(hScrollBar1.Value, vScrollBar1.Value);
        }

        // update status message for cursor position in Image
        private void imageDrawingSurface1_UpdateCursorPosition(object sender)
        {
            // this brings the event to the upper-level to be handled accordingly
            if (UpdateCursorPosition != null)
                UpdateCursorPosition(this);
        }

        public int GetImageDataAtPoint(System.Drawing.Point ptTarget,
                                        out UInt32 greyValueIntensity,					// Value of pixel at the sample point
                                        out UInt32 tachCount,							// Value of Tach Data associated with point
                                        out UInt32 DPI,								// Current Print DPI * 10 e.g. if 325 DPI return value is 3250
                                        out UInt32 focusDistInTenthsInch,				//	Current Lens Focus location e.g. if 30 inches focus return value is 300
                                        out UInt32 videoGain,
                                        out bool bImageValid							// Whether the image is vaild
                                    )
        {
            // Pure forwarding; ImageAnalyzerCtrl treats a return of 0 as data found at the point.
            return imageDrawingSurface1.GetImageDataAtPoint(ptTarget,
                                            out greyValueIntensity,	
                                            out tachCount,	
                                            out DPI,
                                            out focusDistInTenthsInch,
                                            out videoGain,
                                            out bImageValid
                                        );
        }

        public System.Drawing.Size ZoomWndSizeInImagePixels
        {
            get { return (imageDrawingSurface1.ZoomWndSizeInImagePixels); }
        }

        /// <summary>
        /// Forwarded the same way as the cursor event; ImageAnalyzerCtrl then shows the width and
        /// height on its status strip.
        /// </summary>
        private void imageDrawingSurface1_UpdateZoomWndSize(object sender)
        {
            // this brings the event to the upper-level to be handled accordingly
            if (UpdateZoomWndSize != null)
                UpdateZoomWndSize(this);
        }

        public bool EnableUserInterAction(bool bAllowUserActions)
        {
            // Returns the previous state, following the same pattern as
            // ImageAnalyzerCtrl.EnableUserInterAction, which calls this method.
            bool bRetOldState = m_bAllowUserActions;
            m_bAllowUserActions = bAllowUserActions;

            // The surface, and both scroll bars through their Enabled property, take the same
            // flag.
            imageDrawingSurface1.EnableUserInterAction(m_bAllowUserActions);
            hScrollBar1.Enabled = m_bAllowUserActions;
            vScrollBar1.Enabled = m_bAllowUserActions;

            return bRetOldState;
        }


        
    }
}
