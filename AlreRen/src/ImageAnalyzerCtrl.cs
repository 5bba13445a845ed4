/*
 * Hosts an image view with zoom buttons, a choice between panning and a zoom window, and an
 * eight-slot status strip, and forwards its public image calls to the inner ImageViewCtrl. The
 * view's events do not write status text themselves. Their handlers only record which page to
 * show, cursor data or zoom window size, and invalidate the strip. The strip's Paint handler then
 * queries the view and fills the labels. A single flag, m_bAllowUserActions, gates the buttons,
 * the radio buttons, the view and the status updates. The Load handler sets it to false, so the
 * host must call EnableUserInterAction(true) before any user interaction works.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlreRen
{
    public class ImageAnalyzerCtrl : UserControl
    {
        // Required designer variable.
        private System.ComponentModel.IContainer components = null;
        #region UI attributes definitions
        private ImageViewCtrl imageViewCtrl1;
        private System.Windows.Forms.Button btnFitImage;
        private System.Windows.Forms.Button btnZoomOut;
        private System.Windows.Forms.Button btnZoomIn;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton radioBtnZoomWnd;
        private System.Windows.Forms.RadioButton radioBtnPanMode;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel txtXPixel;
        private System.Windows.Forms.ToolStripStatusLabel txtYPixel;
        private System.Windows.Forms.ToolStripStatusLabel txtPixelIntensity;
        private System.Windows.Forms.ToolStripStatusLabel txtTach;
        private System.Windows.Forms.ToolStripStatusLabel txtDPI;
        private System.Windows.Forms.ToolStripStatusLabel txtFocus;
        private System.Windows.Forms.ToolStripStatusLabel txtGain;
        private System.Windows.Forms.Label lblImageName;
        private System.Windows.Forms.ToolStripStatusLabel txtImageValid;
        #endregion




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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ImageAnalyzerCtrl));
            this.btnFitImage = new System.Windows.Forms.Button();
            this.btnZoomOut = new System.Windows.Forms.Button();
            this.btnZoomIn = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.radioBtnZoomWnd = new System.Windows.Forms.RadioButton();
            this.radioBtnPanMode = new System.Windows.Forms.RadioButton();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.txtXPixel = new System.Windows.Forms.ToolStripStatusLabel();
            this.txtYPixel = new System.Windows.Forms.ToolStripStatusLabel();
            this.txtPixelIntensity = new System.Windows.Forms.ToolStripStatusLabel();
            this.txtTach = new System.Windows.Forms.ToolStripStatusLabel();
            this.txtDPI = new System.Windows.Forms.ToolStripStatusLabel();
            this.txtFocus = new System.Windows.Forms.ToolStripStatusLabel();
            this.txtGain = new System.Windows.Forms.ToolStripStatusLabel();
            this.lblImageName = new System.Windows.Forms.Label();
            this.imageViewCtrl1 = new ImageViewCtrl();
            this.txtImageValid = new System.Windows.Forms.ToolStripStatusLabel();
            this.groupBox1.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnFitImage
            // 
            this.btnFitImage.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnFitImage.Location = new System.Drawing.Point(251, 377);
            this.btnFitImage.Name = "btnFitImage";
            this.btnFitImage.Size = new System.Drawing.Size(88, 35);
            this.btnFitImage.TabIndex = 9;
            this.btnFitImage.Text = "Full View";
            this.btnFitImage.UseVisualStyleBackColor = true;
            this.btnFitImage.Click += new System.EventHandler(this.btnFitImage_Click);
            // 
            // btnZoomOut
            // 
            this.btnZoomOut.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnZoomOut.Location = new System.Drawing.Point(455, 377);
            this.btnZoomOut.Name = "btnZoomOut";
            this.btnZoomOut.Size = new System.Drawing.Size(88, 35);
            this.btnZoomOut.TabIndex = 7;
            this.btnZoomOut.Text = "Zoom Out";
            this.btnZoomOut.UseVisualStyleBackColor = true;
            this.btnZoomOut.Click += new System.EventHandler(this.btnZoomOut_Click);
            // 
            // btnZoomIn
            // 
            this.btnZoomIn.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnZoomIn.Location = new System.Drawing.Point(353, 377);
            this.btnZoomIn.Name = "btnZoomIn";
            this.btnZoomIn.Size = new System.Drawing.Size(88, 35);
            this.btnZoomIn.TabIndex = 6;
            this.btnZoomIn.Text = "Zoom In";
            this.btnZoomIn.UseVisualStyleBackColor = true;
            this.btnZoomIn.Click += new System.EventHandler(this.btnZoomIn_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.radioBtnZoomWnd);
            this.groupBox1.Controls.Add(this.radioBtnPanMode);
            this.groupBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox1.Location = new System.Drawing.Point(13, 338);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(146, 74);
            this.groupBox1.TabIndex = 10;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Mouse Action";
            // 
            // radioBtnZoomWnd
            // 
            this.radioBtnZoomWnd.AutoSize = true;
            this.radioBtnZoomWnd.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioBtnZoomWnd.Location = new System.Drawing.Point(19, 45);
            this.radioBtnZoomWnd.Name = "radioBtnZoomWnd";
            this.radioBtnZoomWnd.Size = new System.Drawing.Size(112, 20);
            this.radioBtnZoomWnd.TabIndex = 1;
            this.radioBtnZoomWnd.Text = "Zoom Window";
            this.radioBtnZoomWnd.UseVisualStyleBackColor = true;
            this.radioBtnZoomWnd.CheckedChanged += new System.EventHandler(this.radioBtnZoomWnd_CheckedChanged);
            // 
            // radioBtnPanMode
            // 
            this.radioBtnPanMode.AutoSize = true;
            this.radioBtnPanMode.Checked = true;
            this.radioBtnPanMode.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioBtnPanMode.Location = new System.Drawing.Point(19, 21);
            this.radioBtnPanMode.Name = "radioBtnPanMode";
            this.radioBtnPanMode.Size = new System.Drawing.Size(91, 20);
            this.radioBtnPanMode.TabIndex = 0;
            this.radioBtnPanMode.TabStop = true;
            this.radioBtnPanMode.Text = "Pan Image";
            this.radioBtnPanMode.UseVisualStyleBackColor = true;
            this.radioBtnPanMode.CheckedChanged += new System.EventHandler(this.radioBtnPanMode_CheckedChanged);
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.txtXPixel,
            this.txtYPixel,
            this.txtPixelIntensity,
            this.txtTach,
            this.txtDPI,
            this.txtFocus,
            this.txtGain,
            this.txtImageValid});
            this.statusStrip1.Location = new System.Drawing.Point(0, 433);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(573, 22);
            this.statusStrip1.SizingGrip = false;
            this.statusStrip1.TabIndex = 11;
            this.statusStrip1.Text = "statusStrip1";
            this.statusStrip1.Paint += new System.Windows.Forms.PaintEventHandler(this.statusStrip1_Paint);
            // 
            // txtXPixel
            // 
            this.txtXPixel.Name = "txtXPixel";
            this.txtXPixel.Size = new System.Drawing.Size(21, 17);
            this.txtXPixel.Text = "X=";
            // 
            // txtYPixel
            // 
            this.txtYPixel.Name = "txtYPixel";
            this.txtYPixel.Size = new System.Drawing.Size(21, 17);
            this.txtYPixel.Text = "Y=";
            // 
            // txtPixelIntensity
            // 
            this.txtPixelIntensity.Name = "txtPixelIntensity";
            this.txtPixelIntensity.Size = new System.Drawing.Size(19, 17);
            this.txtPixelIntensity.Text = "I=";
            // 
            // txtTach
            // 
            this.txtTach.Name = "txtTach";
            this.txtTach.Size = new System.Drawing.Size(38, 17);
            this.txtTach.Text = "Tach=";
            // 
            // txtDPI
            // 
            this.txtDPI.Name = "txtDPI";
            this.txtDPI.Size = new System.Drawing.Size(32, 17);
            this.txtDPI.Text = "DPI=";
            // 
            // txtFocus
            // 
            this.txtFocus.Name = "txtFocus";
            this.txtFocus.Size = new System.Drawing.Size(43, 17);
            this.txtFocus.Text = "Focus=";
            // 
            // txtGain
            // 
            this.txtGain.Name = "txtGain";
            this.txtGain.Size = new System.Drawing.Size(36, 17);
            this.txtGain.Text = "Gain=";
            // 
            // lblImageName
            // 
            this.lblImageName.AutoSize = true;
            this.lblImageName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblImageName.Location = new System.Drawing.Point(251, 345);
            this.lblImageName.Name = "lblImageName";
            this.lblImageName.Size = new System.Drawing.Size(83, 16);
            this.lblImageName.TabIndex = 12;
            this.lblImageName.Text = "ImageName";
            // 
            // imageViewCtrl1
            // 
            this.imageViewCtrl1.Location = new System.Drawing.Point(3, 6);
            this.imageViewCtrl1.Name = "imageViewCtrl1";
            this.imageViewCtrl1.Origin = ((System.Drawing.PointF)(resources.GetObject("imageViewCtrl1.Origin")));
            this.imageViewCtrl1.PanMode = true;
            this.imageViewCtrl1.Size = new System.Drawing.Size(566, 303);
            this.imageViewCtrl1.StretchToFit = false;
            this.imageViewCtrl1.TabIndex = 0;
            this.imageViewCtrl1.ZoomFactor = 1F;
            this.imageViewCtrl1.UpdateZoomWndSize += new ImageViewCtrl.UpdateZoomWndSizeEventHandler(this.imageViewCtrl1_UpdateZoomWndSize);
            this.imageViewCtrl1.UpdateCursorPosition += new ImageViewCtrl.UpdateCursorPositionInImageEventHandler(this.imageViewCtrl1_UpdateCursorPosition);
            // 
            // txtImageValid
            // 
            this.txtImageValid.Name = "txtImageValid";
            this.txtImageValid.Size = new System.Drawing.Size(37, 17);
            this.txtImageValid.Text = "Valid=";
            // 
            // ImageAnalyzerCtrl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblImageName);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnFitImage);
            this.Controls.Add(this.btnZoomOut);
            this.Controls.Add(this.btnZoomIn);
            this.Controls.Add(this.imageViewCtrl1);
            this.Name = "ImageAnalyzerCtrl";
            this.Size = new System.Drawing.Size(573, 455);
            this.Load += new System.EventHandler(this.ImageAnalyzerCtrl_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion


        // members
        bool m_bCursorUpdateMode = true;        // status message update mode: cursor or zoom window
        /// <summary>
        /// Master switch read by the event and Paint handlers; while it is false they return at
        /// once, so the status strip keeps whatever text EnableUserInterAction left in it.
        /// </summary>
        bool m_bAllowUserActions = true;

        /// <summary>
        /// Builds the child controls with everything enabled; the Load handler disables them later.
        /// </summary>
        public ImageAnalyzerCtrl()
        {
            InitializeComponent();
        }


        #region Public interface
        // image display
        public int SetImage(string strFilename)
        {
            // A null or empty name returns -1 without touching the view or the file name label.
            int nRetVal = -1;

            // load new image
            if (!string.IsNullOrEmpty(strFilename))
            {
                // The view's return code is passed back unchanged, and the label and display
                // settings below are updated whatever that code is.
                nRetVal = imageViewCtrl1.SetImage(strFilename);

                // update filename display
                lblImageName.Text = "Filename: " + System.IO.Path.GetFileName(strFilename);

                // After every load the image is stretched to the view, which makes ImageViewCtrl
                // disable both scroll bars when it next updates them.
                imageViewCtrl1.StretchToFit = true;

                // reset mouse sensitivity settings: Pan = true
                this.radioBtnPanMode.Checked = imageViewCtrl1.PanMode;   // Pan mode;
            }

            return nRetVal;
        }

        // image display
        public void ReleaseImage()
        {
            // Forwards to the view; the file name label keeps its last text.
            imageViewCtrl1.ReleaseImage();
        }

        /// <summary>
        /// To Enable or Disable user actions:
        ///         false: no actions available on UI
        ///         true: user actions are available
        /// This is useful when platform is busy and not like to be bothered by user interactions
        /// </summary>
        public bool EnableUserInterAction(bool bAllowUserActions)
        {
            // The previous state is returned so a caller can disable interaction for a busy period
            // and later restore exactly what was there, e.g. bool old =
            // EnableUserInterAction(false); then EnableUserInterAction(old).
            bool bRetOldState = m_bAllowUserActions;
            m_bAllowUserActions = bAllowUserActions;

            // The view with its scroll bars, and every button and radio button here, all follow
            // the same flag.
            imageViewCtrl1.EnableUserInterAction(m_bAllowUserActions);
            btnZoomIn.Enabled = m_bAllowUserActions;
            btnFitImage.Enabled = m_bAllowUserActions;
            btnZoomOut.Enabled = m_bAllowUserActions;
            radioBtnPanMode.Enabled = m_bAllowUserActions;
            radioBtnZoomWnd.Enabled = m_bAllowUserActions;
            if (!m_bAllowUserActions)
            {
                // While disabled, the Paint handler returns before writing anything, so the eight
                // slots are blanked here rather than leaving old pixel values on screen; indices 0
                // to 7 follow the AddRange order X, Y, I, Tach, DPI, Focus, Gain, Valid.
                statusStrip1.Items[0].Text = "";
                statusStrip1.Items[1].Text = "";
                statusStrip1.Items[2].Text = "";
                statusStrip1.Items[3].Text = "";
                statusStrip1.Items[4].Text = "";
                statusStrip1.Items[5].Text = "";
                statusStrip1.Items[6].Text = "";
                statusStrip1.Items[7].Text = "";
            }

            return bRetOldState;
        }


        public void FitImageToScreen()
        {
            imageViewCtrl1.FitImageToScreen();
        }
        #endregion


        #region UI event handler and supporting functions
        private void ImageAnalyzerCtrl_Load(object sender, EventArgs e)
        {
            // Every control is disabled once loaded; the host has to call
            // EnableUserInterAction(true), typically after SetImage, before the user can pan, zoom
            // or see status values.
            EnableUserInterAction( false);      // by default the UI controls are disabled
        }

        // user intereaction buttons
        private void btnZoomIn_Click(object sender, EventArgs e)
        {
            imageViewCtrl1.ZoomIn();
        }

        private void btnFitImage_Click(object sender, EventArgs e)
        {
            imageViewCtrl1.FitImageToScreen();
        }

        private void btnZoomOut_Click(object sender, EventArgs e)
        {
            imageViewCtrl1.ZoomOut();
        }

        // handle pan/zoom selection radio buttons
        private void radioBtnPanMode_CheckedChanged(object sender, EventArgs e)
        {
            // Both radio buttons sit in the same group box, so switching mode unchecks one and
            // checks the other, and both CheckedChanged handlers run.
            imageViewCtrl1.PanMode = radioBtnPanMode.Checked;
        }

        private void radioBtnZoomWnd_CheckedChanged(object sender, EventArgs e)
        {
            // This reads the pan button, not its own, so both handlers write the same value no
            // matter which of the two events arrives last.
            imageViewCtrl1.PanMode = radioBtnPanMode.Checked;
        }


        // event handler for updating the statusbar.
        // The values will be updated with corresponding user interactions on the image,
        // how ever there are two separate status bar pages: 1 display cursor position, 2 display zoom window stats.
        // Set flag and call Invalidate() 
        private void imageViewCtrl1_UpdateCursorPosition(object sender)
        {
            // Ignored while interaction is disabled, so the blank strip set by
            // EnableUserInterAction is kept.
            if (!m_bAllowUserActions)
                return;

            // Only the page choice is stored here; the text itself is built in statusStrip1_Paint
            // when the invalidated strip repaints.
            m_bCursorUpdateMode = true;
            statusStrip1.Invalidate();
        }

        // event handler for updating the statusbar
        private void imageViewCtrl1_UpdateZoomWndSize(object sender)
        {
            if (!m_bAllowUserActions)
                return;

            // Switches the strip to the zoom window page, which shows width and height instead of
            // pixel data.
            m_bCursorUpdateMode = false;
            statusStrip1.Invalidate();
        }

        #endregion



        // handling statusbar display with call back for user-driven event.
        private void statusStrip1_Paint(object sender, PaintEventArgs e)
        {
            if (!m_bAllowUserActions)
                return;

            // The page is chosen by whichever view event arrived most recently.
            if (m_bCursorUpdateMode)
            {
                // check to see if the cursor is within the image to get pixel values
                // update status bar message
                UInt32 greyValueIntensity;					// Value of pixel at the sample point
                UInt32 tachCount;							// Value of Tach Data associated with point
                UInt32 DPI;								// Current Print DPI * 10 e.g. if 325 DPI return value is 3250
                UInt32 focusDistInTenthsInch;			//	Current Lens Focus location e.g. if 30 inches focus return value is 300
                UInt32 videoGain;
                bool bImageValid;						// Whether the image is vaild
                // A return of 0 means data was read at the cursor point; any other value is shown
                // as the cursor being outside the image.
                if (0 == imageViewCtrl1.GetImageDataAtPoint(imageViewCtrl1.CursorPositionInImage,
                                                            out greyValueIntensity,					// Value of pixel at the sample point
                                                            out tachCount,							// Value of Tach Data associated with point
                                                            out DPI,								// Current Print DPI * 10 e.g. if 325 DPI return value is 3250
                                                            out focusDistInTenthsInch,			//	Current Lens Focus location e.g. if 30 inches focus return value is 300
                                                            out videoGain,
                                                            out bImageValid)
                   )
                {
                    this.statusStrip1.Items[0].Text = "X=" + imageViewCtrl1.CursorPositionInImage.X.ToString();
                    this.statusStrip1.Items[1].Text = "Y=" + imageViewCtrl1.CursorPositionInImage.Y.ToString();
                    this.statusStrip1.Items[2].Text = "I=" + greyValueIntensity.ToString();
                    this.statusStrip1.Items[3].Text = "Tach=" + tachCount.ToString();
                    // DPI arrives multiplied by ten; dividing by 10.0 and formatting with ###.#
                    // turns 3250 into 325 and 3255 into 325.5.
                    this.statusStrip1.Items[4].Text = "DPI=" + (DPI / 10.0).ToString("###.#");
                    // Focus is shown as received, in tenths of an inch, so 30 inches appears as
                    // 300.
                    this.statusStrip1.Items[5].Text = "Focus=" + focusDistInTenthsInch.ToString();
                    this.statusStrip1.Items[6].Text = "Gain=" + videoGain.ToString();
                    this.statusStrip1.Items[7].Text = "";
                }
                else
                {
                    // cursor is outside of image
                    this.statusStrip1.Items[0].Text = "Cursor is outside of image.";
                    // Only slot 0 carries the message; the rest are cleared so values from the
                    // previous position do not stay visible.
                    this.statusStrip1.Items[1].Text = "";
                    this.statusStrip1.Items[2].Text = "";
                    this.statusStrip1.Items[3].Text = "";
                    this.statusStrip1.Items[4].Text = "";
                    this.statusStrip1.Items[5].Text = "";
                    this.statusStrip1.Items[6].Text = "";
                    this.statusStrip1.Items[7].Text = "";
                }
            }
            else
            {
                // show zoom window size in image pixels
                this.statusStrip1.Items[0].Text = "W=" + imageViewCtrl1.ZoomWndSizeInImagePixels.Width.ToString();
                // The zoom window page uses only the first two slots and clears the other six.
                this.statusStrip1.Items[1].Text = "H=" + imageViewCtrl1.ZoomWndSizeInImagePixels.Height.ToString();
                this.statusStrip1.Items[2].Text = "";
                this.statusStrip1.Items[3].Text = "";
                this.statusStrip1.Items[4].Text = "";
                this.statusStrip1.Items[5].Text = "";
                this.statusStrip1.Items[6].Text = "";
                this.statusStrip1.Items[7].Text = "";
            }
        }


    }
}
