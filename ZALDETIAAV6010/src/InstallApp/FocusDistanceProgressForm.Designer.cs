namespace ZALDETIA.AV6010.InstallApp
{
    partial class FocusDistanceProgressForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblTitle = new System.Windows.Forms.Label();
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.lblValues = new System.Windows.Forms.Label();
            this.imagePictBox = new System.Windows.Forms.PictureBox();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.imagePictBox)).BeginInit();
            this.SuspendLayout();
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.Location = new System.Drawing.Point(12, 12);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(300, 13);
            this.lblTitle.TabIndex = 0;
            this.lblTitle.Text = "Measuring the focus distance.  Please wait.";
            // 
            // progressBar
            // 
            this.progressBar.Location = new System.Drawing.Point(12, 34);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(608, 23);
            this.progressBar.TabIndex = 1;
            // 
            // lblValues
            // 
            this.lblValues.Location = new System.Drawing.Point(12, 66);
            this.lblValues.Name = "lblValues";
            this.lblValues.Size = new System.Drawing.Size(608, 20);
            this.lblValues.TabIndex = 2;
            // 
            // imagePictBox
            // 
            this.imagePictBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.imagePictBox.Location = new System.Drawing.Point(12, 92);
            this.imagePictBox.Name = "imagePictBox";
            this.imagePictBox.Size = new System.Drawing.Size(608, 160);
            this.imagePictBox.TabIndex = 3;
            this.imagePictBox.TabStop = false;
            this.imagePictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.imagePictBox_Paint);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(535, 264);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(85, 30);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // FocusDistanceProgressForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            // Text before ClientSize: with no control box a caption exists only once Text is set.
            this.Text = "Focus Distance Measurement";
            this.ClientSize = new System.Drawing.Size(632, 306);
            this.ControlBox = false;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.imagePictBox);
            this.Controls.Add(this.lblValues);
            this.Controls.Add(this.progressBar);
            this.Controls.Add(this.lblTitle);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "FocusDistanceProgressForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            ((System.ComponentModel.ISupportInitialize)(this.imagePictBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.Label lblValues;
        private System.Windows.Forms.PictureBox imagePictBox;
        private System.Windows.Forms.Button btnCancel;
    }
}
