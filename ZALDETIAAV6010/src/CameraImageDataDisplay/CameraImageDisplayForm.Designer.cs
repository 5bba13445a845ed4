namespace ZALDETIA.AV6010.CameraImageDataDisplay
{
    partial class CameraImageDisplayForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripPixelNbr = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripGreyLevel = new System.Windows.Forms.ToolStripStatusLabel();
            this.imageDisplayTimer = new System.Windows.Forms.Timer(this.components);
            this.imageDataPictBox = new System.Windows.Forms.PictureBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.btnFullView = new System.Windows.Forms.Button();
            this.m_ctlIlluminationTimer = new System.Windows.Forms.Timer(this.components);
            this.statusStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imageDataPictBox)).BeginInit();
            this.SuspendLayout();
            // 
            // statusStrip1
            // 
            this.statusStrip1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripPixelNbr,
            this.toolStripGreyLevel});
            this.statusStrip1.Location = new System.Drawing.Point(0, 419);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(632, 22);
            this.statusStrip1.SizingGrip = false;
            this.statusStrip1.TabIndex = 0;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripPixelNbr
            // 
            this.toolStripPixelNbr.AutoSize = false;
            this.toolStripPixelNbr.BorderSides = ((System.Windows.Forms.ToolStripStatusLabelBorderSides)((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left | System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom)));
            this.toolStripPixelNbr.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
            this.toolStripPixelNbr.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.toolStripPixelNbr.Name = "toolStripPixelNbr";
            this.toolStripPixelNbr.Size = new System.Drawing.Size(110, 17);
            this.toolStripPixelNbr.Text = "Pixel #";
            // 
            // toolStripGreyLevel
            // 
            this.toolStripGreyLevel.AutoSize = false;
            this.toolStripGreyLevel.BorderSides = ((System.Windows.Forms.ToolStripStatusLabelBorderSides)((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left | System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom)));
            this.toolStripGreyLevel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
            this.toolStripGreyLevel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.toolStripGreyLevel.Name = "toolStripGreyLevel";
            this.toolStripGreyLevel.Size = new System.Drawing.Size(110, 17);
            this.toolStripGreyLevel.Text = "Intensity = ";
            // 
            // imageDisplayTimer
            // 
            this.imageDisplayTimer.Enabled = true;
            this.imageDisplayTimer.Interval = 25;
            this.imageDisplayTimer.Tick += new System.EventHandler(this.imageDisplayTimer_Tick);
            // 
            // imageDataPictBox
            // 
            this.imageDataPictBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.imageDataPictBox.Location = new System.Drawing.Point(77, 34);
            this.imageDataPictBox.Name = "imageDataPictBox";
            this.imageDataPictBox.Size = new System.Drawing.Size(545, 305);
            this.imageDataPictBox.TabIndex = 1;
            this.imageDataPictBox.TabStop = false;
            this.imageDataPictBox.MouseLeave += new System.EventHandler(this.imageDataPictBox_MouseLeave);
            this.imageDataPictBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imageDataPictBox_MouseDown);
            this.imageDataPictBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.imageDataPictBox_MouseMove);
            this.imageDataPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.imageDataPictBox_Paint);
            this.imageDataPictBox.MouseClick += new System.Windows.Forms.MouseEventHandler(this.imageDataPictBox_MouseClick);
            this.imageDataPictBox.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imageDataPictBox_MouseUp);
            this.imageDataPictBox.MouseEnter += new System.EventHandler(this.imageDataPictBox_MouseEnter);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(9, 176);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(33, 20);
            this.label1.TabIndex = 2;
            this.label1.Text = "GV";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(299, 359);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(101, 20);
            this.label2.TabIndex = 3;
            this.label2.Text = "Pixel Number";
            // 
            // btnFullView
            // 
            this.btnFullView.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnFullView.Location = new System.Drawing.Point(525, 359);
            this.btnFullView.Name = "btnFullView";
            this.btnFullView.Size = new System.Drawing.Size(97, 47);
            this.btnFullView.TabIndex = 4;
            this.btnFullView.Text = "Restore Full View";
            this.btnFullView.UseVisualStyleBackColor = true;
            this.btnFullView.Visible = false;
            this.btnFullView.Click += new System.EventHandler(this.btnFullView_Click);
            // 
            // m_ctlIlluminationTimer
            // 
            this.m_ctlIlluminationTimer.Enabled = true;
            this.m_ctlIlluminationTimer.Interval = 7000;
            this.m_ctlIlluminationTimer.Tick += new System.EventHandler(this.m_ctlIlluminationTimer_Tick);
            // 
            // CameraImageDisplayForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(632, 441);
            this.Controls.Add(this.btnFullView);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.imageDataPictBox);
            this.Controls.Add(this.statusStrip1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CameraImageDisplayForm";
            this.Text = "Name Camera Image Display";
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imageDataPictBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.Timer imageDisplayTimer;
        private System.Windows.Forms.ToolStripStatusLabel toolStripPixelNbr;
        private System.Windows.Forms.ToolStripStatusLabel toolStripGreyLevel;
        private System.Windows.Forms.PictureBox imageDataPictBox;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button btnFullView;
        private System.Windows.Forms.Timer m_ctlIlluminationTimer;



    }
}
