namespace AlreRen
{
    partial class ImageDrawingSurface
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // ImageDrawingSurface
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.DoubleBuffered = true;
            this.Name = "ImageDrawingSurface";
            this.Size = new System.Drawing.Size(200, 150);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ImageDrawingSurface_MouseDown);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.ImageDrawingSurface_MouseMove);
            this.MouseCaptureChanged += new System.EventHandler(this.ImageDrawingSurface_MouseCaptureChanged);
            this.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.ImageDrawingSurface_MouseDoubleClick);
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ImageDrawingSurface_MouseUp);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
