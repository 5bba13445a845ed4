namespace ZALDETIA.AV6010.InstallApp
{
    partial class AutoCalCameraSummaryCtrl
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
            this.lblCameraName = new System.Windows.Forms.Label();
            this.lblPoseTitle = new System.Windows.Forms.Label();
            this.lblPose = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblCameraName
            // 
            this.lblCameraName.AutoSize = true;
            this.lblCameraName.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCameraName.Location = new System.Drawing.Point(16, 16);
            this.lblCameraName.Name = "lblCameraName";
            this.lblCameraName.Size = new System.Drawing.Size(120, 19);
            this.lblCameraName.TabIndex = 0;
            this.lblCameraName.Text = "Camera";
            // 
            // lblPoseTitle
            // 
            this.lblPoseTitle.AutoSize = true;
            this.lblPoseTitle.Location = new System.Drawing.Point(16, 52);
            this.lblPoseTitle.Name = "lblPoseTitle";
            this.lblPoseTitle.Size = new System.Drawing.Size(100, 19);
            this.lblPoseTitle.TabIndex = 1;
            this.lblPoseTitle.Text = "Camera pose:";
            // 
            // lblPose
            // 
            this.lblPose.AutoSize = true;
            this.lblPose.Location = new System.Drawing.Point(40, 80);
            this.lblPose.Name = "lblPose";
            this.lblPose.Size = new System.Drawing.Size(200, 120);
            this.lblPose.TabIndex = 2;
            // 
            // AutoCalCameraSummaryCtrl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 19F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblPose);
            this.Controls.Add(this.lblPoseTitle);
            this.Controls.Add(this.lblCameraName);
            this.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Name = "AutoCalCameraSummaryCtrl";
            this.Size = new System.Drawing.Size(720, 413);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblCameraName;
        private System.Windows.Forms.Label lblPoseTitle;
        private System.Windows.Forms.Label lblPose;
    }
}
