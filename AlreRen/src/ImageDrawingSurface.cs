using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace AlreRen
{   
    internal partial class ImageDrawingSurface : UserControl
    {
        #region data members

        private System.Drawing.Bitmap m_UserImage = null;
        private System.Drawing.SizeF m_ImageSize = new SizeF();
        private System.Drawing.PointF m_ImageOrigin = new PointF();

        /// <summary>
        /// Flag indicating whether the mouse is currently captured by the surface.
        /// </summary>
        private bool m_bMouseCaptured = false;

        /// <summary>
        /// Pan mode is enabled by default when the surface is instantiated.
        /// I.e. the user can pan around by clicking & dragging the mouse.
        /// </summary>
        private bool m_bPanModeIsEnabled = true;

        /// <summary>
        /// The rectangle representing the actual image display dimensions.
        /// </summary>
        private System.Drawing.RectangleF m_rcDisplayRect = new RectangleF();

        /// <summary>
        /// The size of the zoomed image in display coordinates.
        /// </summary>
        private System.Drawing.SizeF m_ImageZoomedSize = new SizeF();

        /// <summary>
        /// The size of the image that will actually be displayed on the surface.
        /// </summary>
        private System.Drawing.SizeF m_ImageViewSize = new SizeF();

        /// <summary>
        /// The position of the mouse cursor within the image holder(location of mouse).
        /// </summary>
        private System.Drawing.Point m_ptCursorPosInImage = new Point(0, 0);

        /// <summary>
        /// Current zoom window size in image pixels.
        /// </summary>
        private Size m_ZoomWndSizeInImagePixels = new Size(0, 0);

        /// <summary>
        /// The current zoom factor.
        /// </summary>
        private float m_dZoomFactor = 1.0f;

        /// <summary>
        /// Flag indicating whether existing image will be stretched to fit region if it is changed.
        /// By default, the image is stretched to fit display area.
        /// </summary>
        private bool m_bStretchImageToFitDisplay = true;

        /// <summary>
        /// Position of the mouse cursor when the mouse was captured.
        /// </summary>
        private System.Drawing.Point m_MouseCapturePoint = new Point();

        /// <summary>
        /// Position of the mouse cursor when zoom window is dragged.
        /// </summary>
        private System.Drawing.Point m_MouseZoomWndPoint = new Point();

        private bool m_bAllowUserActions = true;

        #endregion

        #region Events

        /// <summary>
        /// Raised from OnPaint after every draw of an image.
        /// </summary>
        public delegate void UpdateScrollBarsEventHandler(object sender);
        [Description("Event raised when the scroll bars require an update")]
        public event UpdateScrollBarsEventHandler UpdateScrollBars;

        /// <summary>
        /// Raised on mouse moves without a drag; handlers read CursorPosInImage.
        /// </summary>
        public delegate void UpdateCursorPositionInImageEventHandler(object sender);
        [Description("Event raised when the cursor position in status bar requires an update")]
        public event UpdateCursorPositionInImageEventHandler UpdateCursorPosition;

        /// <summary>
        /// Raised while a zoom window is dragged; handlers read ZoomWndSizeInImagePixels.
        /// </summary>
        public delegate void UpdateZoomWndSizeEventHandler(object sender);
        [Description("Event raised when the zoom window data in status bar requires an update")]
        public event UpdateZoomWndSizeEventHandler UpdateZoomWndSize;

        #endregion

        #region methods

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ImageDrawingSurface()
        {
            InitializeComponent();
            // Repainting on resize and painting only in WM_PAINT with double buffering keep the
            // background clear in OnPaint from flickering.
            SetStyle(
                  ControlStyles.ResizeRedraw |
                  ControlStyles.AllPaintingInWmPaint |
                  ControlStyles.DoubleBuffer
                    , true);
        }

        public bool PanMode
        {
            get { return (m_bPanModeIsEnabled); }
            set { m_bPanModeIsEnabled = value; }
        }

        /// <summary>
        /// Clamps each coordinate to the range 0 through the full image size. The pan handler
        /// applies the tighter bound that uses the view size before calling here.
        /// </summary>
        private PointF ValidateOriginPt(PointF newOriginPt)
        {
            System.Drawing.PointF correctOrigin = new PointF(
                newOriginPt.X,
                newOriginPt.Y);

            if (correctOrigin.X < 0)
            {
                correctOrigin.X = 0;
            }

            if (correctOrigin.Y < 0)
            {
                correctOrigin.Y = 0;
            }

            if (correctOrigin.X > m_ImageSize.Width)
            {
                correctOrigin.X = m_ImageSize.Width;
            }

            if (correctOrigin.Y > m_ImageSize.Height)
            {
                correctOrigin.Y = m_ImageSize.Height;
            }
            return (correctOrigin);
        }

        private void SetOriginWithoutRePaint(PointF newOriginPt)
        {
            m_ImageOrigin = ValidateOriginPt(newOriginPt);
        }

        /// <summary>
        /// Sets the origin(the position of the upper left corner of the view rectangle).
        /// Origin is expressed in current zoom window coordinates.
        /// </summary>
        public PointF Origin
        {
            get { return (m_ImageOrigin); }
            set
            {
                //
                // Origin based on display coordinates.
                //
                m_ImageOrigin = ValidateOriginPt(value);
                Invalidate();
            }
        }

        /// <summary>
        /// Allow the user to set new "source" image of any size.
        /// New image will be clipped if it is to big to be displayed on the surface.
        /// </summary>
        /// <param name="strImageFilename">the filename of the image </param>
        /// <returns> 0 if successfull or error code. </returns>
        public int SetImage(string strImageFilename)
        {
            // Return codes: 0 on success, -30 for a missing file, -20 for bad image data and -10
            // for any other exception. Each failure also shows a message box.
            int retVal = 0;

            string strErrMsg = String.Empty;
            try
            {
                if (null != m_UserImage)
                {
                    m_UserImage.Dispose();
                    m_UserImage = null;
                }

                // Image.FromFile raises OutOfMemoryException for invalid or unsupported image
                // data, hence the -20 case below. If loading throws, the previous image is already
                // disposed and the field stays null.
                // GetFullPath maps a path written with backslashes under Mono's IO mapping;
                // Image.FromFile alone does not.
                m_UserImage = (Bitmap)(System.Drawing.Image.FromFile(System.IO.Path.GetFullPath(strImageFilename)));

                //
                // Initialize the new image display parameters.
                // Origin is set to upper left.
                //
                m_ImageSize = new SizeF(m_UserImage.Width, m_UserImage.Height);
                // Sizes and origin are reset to the whole image, while zoom factor and stretch
                // mode keep their current values.
                m_ImageViewSize = m_ImageSize;
                m_ImageZoomedSize = m_ImageSize;
                m_ImageOrigin = new PointF(0, 0);

                // Converting to 32bpp premultiplied ARGB gives the 4-byte pixel layout that
                // GetImageDataAtPoint reads. If the clone runs out of memory, the image keeps its
                // original format.
                if (m_UserImage.PixelFormat != PixelFormat.Format32bppPArgb)
                {
                    Rectangle bit32Rect = new System.Drawing.Rectangle(0, 0, m_UserImage.Width, m_UserImage.Height);
                    try
                    {
                        Bitmap loadedImage = m_UserImage;
                        m_UserImage = m_UserImage.Clone(bit32Rect, System.Drawing.Imaging.PixelFormat.Format32bppPArgb);
                        loadedImage.Dispose();
                    }
                    catch (System.OutOfMemoryException)
                    {
                        MessageBox.Show("Ignore Out of Memory Excpetion in Clone Bitmap.");
                    }
                }

                Invalidate();
            }
            catch (System.IO.FileNotFoundException)
            {
                strErrMsg = String.Format("Error: Could not find or open the file '{0}'.  Check that file exists.", strImageFilename);
                MessageBox.Show(strErrMsg);
                retVal = -30;
            }
            catch (System.OutOfMemoryException)
            {
                strErrMsg = String.Format("Error: Invalid or unsupported image data format detected in file '{0}'.", strImageFilename);
                MessageBox.Show(strErrMsg);
                retVal = -20;
            }
            catch(System.Exception ex)
            {
                strErrMsg = String.Format("Exception caught: '{0}'.", ex.ToString());
                MessageBox.Show(strErrMsg);
                retVal = -10;
            }

            return (retVal);
        }
        /// <summary>
        /// After release the image size keeps its last values. Painting then draws only the
        /// background, and GetImageDataAtPoint returns -1.
        /// </summary>
        public void ReleaseImage()
        {
            if (m_UserImage != null)
            {
                m_UserImage.Dispose();
                m_UserImage = null;
            }
        }
        public SizeF ImageSizeInPixel
        {
            get { return m_ImageSize; }
        }

        public Point CursorPosInImage
        {
            get { return (m_ptCursorPosInImage); }
        }

        public Size ZoomWndSizeInImagePixels
        {
            get { return (m_ZoomWndSizeInImagePixels); }
        }

        /// <summary>
        /// Please note that zooming may be clipped, i.e. the resulting zoom factor
        /// is restricted to the allowed range.
        /// <remarks>
        /// <para>
        /// For large images, zoom is centered around the center of the current view. Zoom operation is "clipped",
        /// i.e. it will always fit the current image.
        /// </para>
        /// <para>
        /// Starting zoom factor is always 1.0f. "Zoom out" limit and "zoom in" limit are set in
        /// desimal ratio of 0.9 and 1.1, respectively.
        /// </para>
        /// <para>
        /// Zooming is adjusted to always fit current display.
        /// </para>
        /// </remarks>
        /// </summary>
        public void ZoomIn()
        {
            ZoomImage(false);
        }
        /// <summary>
        /// Invokes ZoomImage()
        /// </summary>
        public void ZoomOut()
        {
            ZoomImage(true);
        }


        /// <summary>
        /// This method "tries" to zoom in/out in 0.9 desimal ratio, but it maybe clipped.
        /// See this.ZoomFactor and this.Origin for resulting values.
        /// </summary>
        /// <param name="bZoomOut">True zooms out, false zooms in.</param>
        private void ZoomImage(bool bZoomOut)
        {
            // View size and center are in image pixels. With an 800-pixel-wide display, zoom 2 and
            // origin X 100, the view is 400 pixels wide and centred at X 300.
            System.Drawing.SizeF OriginalImageViewSize = new SizeF(
                                                        m_rcDisplayRect.Width / m_dZoomFactor,
                                                        m_rcDisplayRect.Height / m_dZoomFactor);
            System.Drawing.PointF OriginalImageViewCenter = new PointF(
                                                                Origin.X + OriginalImageViewSize.Width / 2,
                                                                Origin.Y + OriginalImageViewSize.Height / 2);

            // In stretch mode the zoom is first replaced by the larger display-to-image ratio and
            // the view is centred on the image. An 800x600 display and a 1600x800 image give
            // max(0.5, 0.75) = 0.75. The field is set directly, so stretch mode stays on until the
            // ZoomFactor setter below clears it.
            if (StretchToFit)
            {
                m_dZoomFactor = ValidateZoomFactor(Math.Max(m_rcDisplayRect.Width / m_ImageSize.Width, m_rcDisplayRect.Height / m_ImageSize.Height));
                OriginalImageViewCenter.X = m_ImageSize.Width / 2;
                OriginalImageViewCenter.Y = m_ImageSize.Height / 2;
                OriginalImageViewSize.Width = m_rcDisplayRect.Width / m_dZoomFactor;
                OriginalImageViewSize.Height = m_rcDisplayRect.Height / m_dZoomFactor;
            }

            // A view wider or taller than the image is centred on the image middle along that
            // axis.
            if (OriginalImageViewSize.Width > m_ImageSize.Width)
            {
                OriginalImageViewCenter.X = m_ImageSize.Width / 2;
            }
            if (OriginalImageViewSize.Height > m_ImageSize.Height)
            {
                OriginalImageViewCenter.Y = m_ImageSize.Height / 2;
            }

            // True multiplies the zoom factor by 0.9 (ZoomOut) and false by 1.1 (ZoomIn).
            // ValidateZoomFactor later holds the result between 0.05 and 32.
            float newZoomFactor = ZoomFactor * (float)(bZoomOut ? 0.9 : 1.1);
            // Keeps the old view center at the middle of the display at the new zoom.
            PointF newOrigin = new PointF(
                                OriginalImageViewCenter.X - m_rcDisplayRect.Width / newZoomFactor / 2,
                                OriginalImageViewCenter.Y - m_rcDisplayRect.Height / newZoomFactor / 2);

            // When the new view is wider than the image, it starts at the left edge instead.
            if (m_rcDisplayRect.Width / newZoomFactor > m_ImageSize.Width)
            {
                newOrigin.X = 0;
            }

            if (m_rcDisplayRect.Height / newZoomFactor > m_ImageSize.Height)
            {
                newOrigin.Y = 0;
            }

            // The origin is stored before the zoom changes, so the single repaint from the
            // ZoomFactor setter uses both new values. Setting the Origin property here would
            // repaint once with the old zoom.
            SetOriginWithoutRePaint(newOrigin);
            ZoomFactor = newZoomFactor;
        }
        private float ValidateZoomFactor(float newZoomFactor)
        {
            float correctZoom = newZoomFactor;
            // NaN passes through unchanged because both comparisons are false, while infinity is
            // clamped to 32.
            if (correctZoom < 0.05)
            {
                correctZoom = (float)0.05;
            }

            if (correctZoom > 32)
            {
                correctZoom = 32;
            }

            return (correctZoom);
        }
        /// <summary>
        /// Sets the new zoom factor value.
        /// </summary>
        /// <remarks>
        /// <para>
        /// This property sets this.m_bStretchImageToFitDisplay to false.
        /// </para>
        /// <para>
        /// Zoom factor is restricted between the range of 0.05 to 32.
        /// </para>
        /// </remarks>
        public float ZoomFactor
        {
            get { return (m_dZoomFactor); }

            set
            {
                // Setting the zoom always turns stretch mode off.
                m_dZoomFactor = ValidateZoomFactor(value);

                m_bStretchImageToFitDisplay = false;

                if (m_UserImage != null)
                {
                    // View size is the number of image pixels that fill the display, and zoomed
                    // size is the image size on screen. An 800x600 display at zoom 2 shows 400x300
                    // image pixels, and a 1000x500 image becomes 2000x1000. Without an image, only
                    // the factor is stored.
                    m_ImageViewSize.Width = m_rcDisplayRect.Width / m_dZoomFactor;
                    m_ImageViewSize.Height = m_rcDisplayRect.Height / m_dZoomFactor;
                    m_ImageZoomedSize.Width = m_ImageSize.Width * m_dZoomFactor;
                    m_ImageZoomedSize.Height = m_ImageSize.Height * m_dZoomFactor;
                    Invalidate();
                }
            }
        }

        public void FitImageToScreen()
        {
            if (m_UserImage != null)
            {
                // The smaller ratio fits the whole image: a 1600x800 image on an 800x600 display
                // gets min(0.5, 0.75) = 0.5.
                ZoomFactor = Math.Min(m_rcDisplayRect.Width / m_ImageSize.Width, m_rcDisplayRect.Height / m_ImageSize.Height);
                Origin = new PointF(0, 0);
            }
        }
        private void ComputeImageDisplayParameters()
        {
            // Turning stretch off does not recompute the view size, which keeps its last value
            // until the zoom factor is set.
            if (StretchToFit)
            {
                m_ImageViewSize = m_ImageSize;
                m_ImageOrigin = new Point(0, 0);
            }
        }

        [Description("Stretch the image in width and height to fit control's drawing area"),
        DefaultValue(false)]
        public bool StretchToFit
        {
            get
            {
                return (m_bStretchImageToFitDisplay);
            }
            set
            {
                m_bStretchImageToFitDisplay = value;
                ComputeImageDisplayParameters();
                Invalidate();
            }
        }


        #region Overriden function(s)

        /// <summary>
        /// Overriden OnResize method.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnResize(EventArgs e)
        {
            // The display rectangle tracks the client area, but the view size in image pixels is
            // only recomputed on the next zoom change.
            m_rcDisplayRect = ClientRectangle;
            Invalidate();
            base.OnResize(e);
        }

        /// <summary>
        /// The pain event handler.
        /// </summary>
        /// <remarks>
        /// Please note: this code is not optimized.
        /// </remarks>
        /// <param name="e">e </param>
        protected override void
        OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            Graphics gfx = e.Graphics;

            //
            // Clear background no matter what:
            gfx.Clear(BackColor);

            if (null != m_UserImage)
            {
                //
                // This method will only draw raster images, such as bitmaps.
                // Thus, this method will not work with images that have a format of Emf, Wmf, or Icon.
                // If the image format is unknown, this method will throw an ArgumentException exception.
                //
                // Initialize display properties:
                gfx.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Half;
                // Together with the half-pixel offset, nearest-neighbour sampling keeps each image
                // pixel a sharp square at high zoom.
                gfx.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None;
                gfx.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor;

                // Stretch mode maps the whole image onto the display and does not keep the aspect
                // ratio.
                if (m_bStretchImageToFitDisplay)
                {
                    //
                    // "Stretched to fit" display mode.
                    //
                    System.Drawing.RectangleF sourceRect = new RectangleF(
                                                            new PointF(0, 0),
                                                            m_ImageSize);
                    gfx.DrawImage(m_UserImage,
                                    m_rcDisplayRect,
                                    sourceRect,
                                    System.Drawing.GraphicsUnit.Pixel);
                }
                else
                {
                    //
                    // "Actual size" display mode.
                    //
                    System.Drawing.RectangleF sourceRect = new RectangleF(
                                                                m_ImageOrigin.X,
                                                                m_ImageOrigin.Y,
                                                                m_ImageViewSize.Width,
                                                                m_ImageViewSize.Height);

                    // Origin and view size select the source region in image pixels, which is
                    // scaled onto the whole display.
                    gfx.DrawImage(m_UserImage,
                                    m_rcDisplayRect,
                                    sourceRect,
                                    System.Drawing.GraphicsUnit.Pixel);
                }

                //
                // Fire the informational event.
                //
                if (null != UpdateScrollBars)
                {
                    // Raised on every paint while an image is loaded, so a handler that
                    // invalidates the control causes repeated paints.
                    UpdateScrollBars(this);
                }

                // The zoom rectangle is drawn in display coordinates, and only during a drag in
                // zoom-window mode.
                if (m_bMouseCaptured && (!m_bPanModeIsEnabled))
                {
                    using (Pen blue = new Pen(Color.Blue, 2))
                    {
                        SizeF size = new SizeF(
                                        m_MouseZoomWndPoint.X - m_MouseCapturePoint.X,
                                        m_MouseZoomWndPoint.Y - m_MouseCapturePoint.Y);

                        gfx.DrawRectangle(
                                    blue,
                                    m_MouseCapturePoint.X,
                                    m_MouseCapturePoint.Y,
                                    size.Width,
                                    size.Height);
                    }
                }
            }

            base.OnPaint(e);
        }

        #endregion

        #region Event Handlers
        private void ImageDrawingSurface_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (false == m_bAllowUserActions)
            {
                return;
            }

            // Any mouse button starts a drag, and the zoom window size restarts at zero.
            m_bMouseCaptured = true;

            m_MouseCapturePoint = e.Location;
            m_MouseZoomWndPoint = m_MouseCapturePoint;

            m_ZoomWndSizeInImagePixels.Width = m_ZoomWndSizeInImagePixels.Height = 0;

            // Maps a display point to an image pixel as location / zoom + origin, truncated. At
            // zoom 2 and origin (100, 50), the point (30, 40) maps to (115, 70).
            m_ptCursorPosInImage.X = (int)((float)e.Location.X / ZoomFactor + Origin.X);
            m_ptCursorPosInImage.Y = (int)((float)e.Location.Y / ZoomFactor + Origin.Y);
        }

        private void ImageDrawingSurface_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (false == m_bAllowUserActions)
            {
                return;
            }

            m_ptCursorPosInImage.X = (int)((float)e.Location.X / ZoomFactor + Origin.X);
            m_ptCursorPosInImage.Y = (int)((float)e.Location.Y / ZoomFactor + Origin.Y);

            if (m_bMouseCaptured)
            {
                if (m_bPanModeIsEnabled)
                {
                    //
                    // Pan mode.
                    //
                    // Display movement divided by zoom gives image pixels. Subtracting it from the
                    // origin makes the image follow the cursor.
                    SizeF dragInImagePixels = new SizeF(
                                                    (e.Location.X - m_MouseCapturePoint.X) / ZoomFactor,
                                                    (e.Location.Y - m_MouseCapturePoint.Y) / ZoomFactor);
                    PointF newOrigin = PointF.Subtract(Origin, dragInImagePixels);

                    // Clamps to 0 first and then to image size minus view size. When the view is
                    // larger than the image, the second clamp gives a negative origin, which the
                    // Origin setter raises back to 0.
                    if (newOrigin.X < 0)
                        newOrigin.X = 0;

                    if (newOrigin.Y < 0)
                        newOrigin.Y = 0;

                    if ((newOrigin.X + m_ImageViewSize.Width) > m_ImageSize.Width)
                    {
                        newOrigin.X = m_ImageSize.Width - m_ImageViewSize.Width;
                    }

                    if ((newOrigin.Y + m_ImageViewSize.Height) > m_ImageSize.Height)
                    {
                        newOrigin.Y = m_ImageSize.Height - m_ImageViewSize.Height;
                    }

                    Origin = newOrigin;

                    // Moving the reference point makes each move event apply only the distance
                    // since the previous one.
                    m_MouseCapturePoint = e.Location;
                }
                else
                {
                    //
                    // Zoom window "drag" mode.
                    // Do not allow zoom window to be dragged outside client area.
                    //
                    if (m_rcDisplayRect.Contains(e.Location))
                    {
                        m_MouseZoomWndPoint = e.Location;
                        // Truncated to whole image pixels: a 150-pixel drag at zoom 2 reports 75.
                        m_ZoomWndSizeInImagePixels.Width = (int)Math.Abs((m_MouseZoomWndPoint.X - m_MouseCapturePoint.X) / ZoomFactor);
                        m_ZoomWndSizeInImagePixels.Height = (int)Math.Abs((m_MouseZoomWndPoint.Y - m_MouseCapturePoint.Y) / ZoomFactor);

                        if (null != UpdateZoomWndSize)
                        {
                            UpdateZoomWndSize(this);
                        }
                        Invalidate();
                    }
                }
            }
            else
            {
                // The cursor position event fires only while no drag is in progress.
                if (null != UpdateCursorPosition)
                {
                    UpdateCursorPosition(this);
                }
            }
        }

        private void ImageDrawingSurface_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (false == m_bAllowUserActions)
            {
                return;
            }

            m_ptCursorPosInImage.X = (int)((float)e.Location.X / ZoomFactor + Origin.X);
            m_ptCursorPosInImage.Y = (int)((float)e.Location.Y / ZoomFactor + Origin.Y);
        }

        /// <summary>
        /// Applies the drag rectangle when the control loses mouse capture, which WinForms does on
        /// button release. The captured flag is cleared here rather than in MouseUp.
        /// </summary>
        private void ImageDrawingSurface_MouseCaptureChanged(object sender, System.EventArgs e)
        {
            if (false == m_bAllowUserActions)
            {
                return;
            }

            if (false == m_bPanModeIsEnabled)
            {
                SizeF sizeInDisplayUnits = new SizeF(
                                        m_MouseZoomWndPoint.X - m_MouseCapturePoint.X,
                                        m_MouseZoomWndPoint.Y - m_MouseCapturePoint.Y);

                // Only drags of more than 5 display pixels both rightward and downward zoom.
                // Shorter drags and drags up or left leave the view unchanged.
                if (sizeInDisplayUnits.Width > 5 && sizeInDisplayUnits.Height > 5)
                {
                    System.Drawing.RectangleF newViewRectangle = new RectangleF(m_MouseCapturePoint.X, m_MouseCapturePoint.Y, sizeInDisplayUnits.Width, sizeInDisplayUnits.Height);

                    // Both drag corners are converted to image pixels with the current zoom and
                    // origin.
                    PointF pt1 = new PointF(Origin.X + newViewRectangle.Left / ZoomFactor, Origin.Y + newViewRectangle.Top / ZoomFactor);
                    PointF pt2 = new PointF(Origin.X + m_MouseZoomWndPoint.X / ZoomFactor, Origin.Y + m_MouseZoomWndPoint.Y / ZoomFactor);
                    PointF newCenter = new PointF((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2);

                    // The smaller ratio keeps the whole selection visible. An 800x600 display at
                    // zoom 1 with a 200x100 selection gives min(4, 6) = 4.
                    float newZoom = ValidateZoomFactor(System.Math.Min(
                                (m_rcDisplayRect.Width / Math.Abs(pt2.X - pt1.X))
                            , (m_rcDisplayRect.Height / Math.Abs(pt2.Y - pt1.Y))
                            ));

                    PointF newOrigin = new PointF(
                            newCenter.X - m_rcDisplayRect.Width / newZoom / 2,
                            newCenter.Y - m_rcDisplayRect.Height / newZoom / 2);

                    // Same order as in ZoomImage: origin first, then the zoom setter, which
                    // repaints.
                    SetOriginWithoutRePaint(newOrigin);
                    ZoomFactor = newZoom;
                }
            }
            m_bMouseCaptured = false;
        }

        /// <summary>
        /// Reads the status values from fixed pixel columns of row ptTarget.Y, whatever ptTarget.X
        /// is; only the grey value comes from column X. Returns 0 on success and -1 when no image
        /// is loaded or the point lies outside it, and then every out value stays zero or false.
        /// The row must be at least 16 pixels wide, since columns up to 15 are read.
        /// </summary>
        public int GetImageDataAtPoint(
                                    Point ptTarget,
                                    out uint greyValueIntensity,
                                    out uint tachCount,
                                    out uint DPI,
                                    out uint focusDistInTenthsInch,
                                    out uint videoGain,
                                    out bool bImageValid) // hold time is the rest of image status.
        {
            int retVal = -1;

            greyValueIntensity = 0;
            tachCount = 0;
            DPI = 0;
            focusDistInTenthsInch = 0;
            videoGain = 0;
            bImageValid = false;

            //
            // Only generate status if there is a valid image and the point is within the image!
            //
            if (null != m_UserImage)
            {
                if (ptTarget.X >= 0 && ptTarget.X < ImageSizeInPixel.Width)
                {

                    if (ptTarget.Y >= 0 && ptTarget.Y < ImageSizeInPixel.Height)
                    {
                        //
                        // Obtain image pixel buffer address:
                        //
                        BitmapData bitmapData = m_UserImage.LockBits(new Rectangle(0, 0, m_UserImage.Width, m_UserImage.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppPArgb);

                        int pixelSize = 4;
                        // Rows are addressed by Stride, which can exceed Width * 4. Each read
                        // takes the first byte of a 4-byte pixel, which is the blue channel in
                        // Format32bppPArgb memory order.
                        int offset = ptTarget.Y * bitmapData.Stride;

                        // Two-byte values put the more significant byte in the higher column: 0x01
                        // in column 13 and 0x2C in column 12 give 0x012C, or 300.
                        DPI = (uint)(Marshal.ReadByte(bitmapData.Scan0, offset + 13 * pixelSize));
                        DPI = DPI << 8;
                        DPI += (uint)(Marshal.ReadByte(bitmapData.Scan0, offset + 12 * pixelSize));

                        // Four bytes, most significant in column 5 and least in column 2: bytes
                        // 0x00, 0x01, 0x00, 0x10 from columns 5 down to 2 give 0x00010010, or
                        // 65552.
                        tachCount = (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 5 * pixelSize);
                        tachCount = tachCount << 8;
                        tachCount += (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 4 * pixelSize);
                        tachCount = tachCount << 8;
                        tachCount += (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 3 * pixelSize);
                        tachCount = tachCount << 8;
                        tachCount += (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 2 * pixelSize);

                        uint statusFlags = (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 7 * pixelSize);
                        statusFlags <<= 8;
                        statusFlags += (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 6 * pixelSize);

                        // Validity is bit 1 (value 2) of the 16-bit flag word built from columns 7
                        // and 6.
                        bImageValid = ((statusFlags & 0x2) > 0);

                        focusDistInTenthsInch = (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 11 * pixelSize);
                        focusDistInTenthsInch = focusDistInTenthsInch << 8;
                        focusDistInTenthsInch += (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 10 * pixelSize);

                        videoGain = (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 15 * pixelSize);
                        videoGain = videoGain << 8;
                        videoGain += (uint)Marshal.ReadByte(bitmapData.Scan0, offset + 14 * pixelSize);

                        greyValueIntensity = (uint)Marshal.ReadByte(bitmapData.Scan0, offset + ptTarget.X * pixelSize);

                        // The bitmap has to be unlocked before it can be drawn or locked again.
                        m_UserImage.UnlockBits(bitmapData);

                        retVal = 0;
                    }
                }
            }
            return (retVal);
        }

        /// <summary>
        /// Returns the previous setting so a caller can restore it. While disabled, the mouse
        /// handlers skip cursor tracking, panning and zoom-window dragging.
        /// </summary>
        public bool EnableUserInterAction(bool bAllowUserActions)
        {
            bool bPreviousState = m_bAllowUserActions;
            m_bAllowUserActions = bAllowUserActions;

            return (bPreviousState);
        }

        private void ImageDrawingSurface_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // A left double-click zooms in, and any other button zooms out.
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                ZoomIn();
            }
            else
            {
                ZoomOut();
            }
        }

        #endregion

        #endregion
    }
}
