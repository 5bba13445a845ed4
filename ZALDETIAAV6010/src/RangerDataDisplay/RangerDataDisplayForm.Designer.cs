namespace ZALDETIA.AV6010.RangerDataDisplay
{
    public partial class RangerDataDisplayForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.PictureBox imageDataPictBox;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel toolStripYOffset;
        private System.Windows.Forms.ToolStripStatusLabel toolStripZHeight;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Timer displayTimer;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton btnLeftPG;
        private System.Windows.Forms.RadioButton btnRightPG;
        private System.Windows.Forms.RadioButton btnBothPG;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.imageDataPictBox = new System.Windows.Forms.PictureBox();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripYOffset = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripZHeight = new System.Windows.Forms.ToolStripStatusLabel();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.displayTimer = new System.Windows.Forms.Timer(this.components);
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnLeftPG = new System.Windows.Forms.RadioButton();
            this.btnRightPG = new System.Windows.Forms.RadioButton();
            this.btnBothPG = new System.Windows.Forms.RadioButton();
            ((System.ComponentModel.ISupportInitialize)(this.imageDataPictBox)).BeginInit();
            this.statusStrip1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageDataPictBox
            // 
            this.imageDataPictBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.imageDataPictBox.Location = new System.Drawing.Point(85, 94);
            this.imageDataPictBox.Name = "imageDataPictBox";
            this.imageDataPictBox.Size = new System.Drawing.Size(591, 350);
            this.imageDataPictBox.TabIndex = 0;
            this.imageDataPictBox.TabStop = false;
            this.imageDataPictBox.MouseLeave += new System.EventHandler(this.imageDataPictBox_MouseLeave);
            this.imageDataPictBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.imageDataPictBox_MouseMove);
            this.imageDataPictBox.Paint += new System.Windows.Forms.PaintEventHandler(this.imageDataPictBox_Paint);
            this.imageDataPictBox.MouseEnter += new System.EventHandler(this.imageDataPictBox_MouseEnter);
            // 
            // statusStrip1
            // 
            this.statusStrip1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.statusStrip1.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripYOffset,
            this.toolStripZHeight});
            this.statusStrip1.Location = new System.Drawing.Point(0, 498);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(708, 22);
            this.statusStrip1.SizingGrip = false;
            this.statusStrip1.TabIndex = 1;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripYOffset
            // 
            this.toolStripYOffset.AutoSize = false;
            this.toolStripYOffset.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.toolStripYOffset.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
            this.toolStripYOffset.Name = "toolStripYOffset";
            this.toolStripYOffset.Size = new System.Drawing.Size(110, 17);
            this.toolStripYOffset.Text = "Y = ";
            // 
            // toolStripZHeight
            // 
            this.toolStripZHeight.AutoSize = false;
            this.toolStripZHeight.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.toolStripZHeight.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
            this.toolStripZHeight.Name = "toolStripZHeight";
            this.toolStripZHeight.Size = new System.Drawing.Size(110, 17);
            this.toolStripZHeight.Text = "Z = ";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(316, 463);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(128, 20);
            this.label2.TabIndex = 3;
            this.label2.Text = "Y Offset (inches)";
            // 
            // label3
            // 
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(12, 249);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(67, 41);
            this.label3.TabIndex = 4;
            this.label3.Text = "Height (inches)";
            // 
            // displayTimer
            //
            this.displayTimer.Enabled = true;
            this.displayTimer.Tick += new System.EventHandler(this.OnDisplayTimerTick);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnLeftPG);
            this.groupBox1.Controls.Add(this.btnRightPG);
            this.groupBox1.Controls.Add(this.btnBothPG);
            this.groupBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox1.Location = new System.Drawing.Point(85, 20);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(249, 59);
            this.groupBox1.TabIndex = 5;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Pattern Generator Select";
            // 
            // btnLeftPG
            // 
            this.btnLeftPG.AutoSize = true;
            this.btnLeftPG.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnLeftPG.Location = new System.Drawing.Point(30, 26);
            this.btnLeftPG.Name = "btnLeftPG";
            this.btnLeftPG.Size = new System.Drawing.Size(55, 24);
            this.btnLeftPG.TabIndex = 2;
            this.btnLeftPG.Text = "Left";
            this.btnLeftPG.UseVisualStyleBackColor = true;
            // 
            // btnRightPG
            // 
            this.btnRightPG.AutoSize = true;
            this.btnRightPG.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnRightPG.Location = new System.Drawing.Point(97, 26);
            this.btnRightPG.Name = "btnRightPG";
            this.btnRightPG.Size = new System.Drawing.Size(65, 24);
            this.btnRightPG.TabIndex = 1;
            this.btnRightPG.Text = "Right";
            this.btnRightPG.UseVisualStyleBackColor = true;
            // 
            // btnBothPG
            // 
            this.btnBothPG.AutoSize = true;
            this.btnBothPG.Checked = true;
            this.btnBothPG.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnBothPG.Location = new System.Drawing.Point(174, 26);
            this.btnBothPG.Name = "btnBothPG";
            this.btnBothPG.Size = new System.Drawing.Size(61, 24);
            this.btnBothPG.TabIndex = 0;
            this.btnBothPG.TabStop = true;
            this.btnBothPG.Text = "Both";
            this.btnBothPG.UseVisualStyleBackColor = true;
            // 
            // RangerDataDisplayForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(708, 520);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.imageDataPictBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RangerDataDisplayForm";
            this.Text = "Height Map -- RangeFinder ";
            ((System.ComponentModel.ISupportInitialize)(this.imageDataPictBox)).EndInit();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
