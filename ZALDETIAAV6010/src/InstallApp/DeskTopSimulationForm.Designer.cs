namespace ZALDETIA.AV6010.InstallApp
{
    partial class DeskTopSimulationForm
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
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblInstructions = new System.Windows.Forms.Label();
            this.TextBox1 = new System.Windows.Forms.TextBox();
            this.lblTextBox1 = new System.Windows.Forms.Label();
            this.lblTextBox2 = new System.Windows.Forms.Label();
            this.TextBox2 = new System.Windows.Forms.TextBox();
            this.lblTextBox3 = new System.Windows.Forms.Label();
            this.TextBox3 = new System.Windows.Forms.TextBox();
            this.lblTextBox4 = new System.Windows.Forms.Label();
            this.TextBox4 = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(236, 286);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(97, 44);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(381, 286);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(97, 44);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // lblInstructions
            // 
            this.lblInstructions.AutoSize = true;
            this.lblInstructions.Location = new System.Drawing.Point(34, 37);
            this.lblInstructions.Name = "lblInstructions";
            this.lblInstructions.Size = new System.Drawing.Size(92, 20);
            this.lblInstructions.TabIndex = 2;
            this.lblInstructions.Text = "Instructions";
            // 
            // TextBox1
            // 
            this.TextBox1.Location = new System.Drawing.Point(34, 105);
            this.TextBox1.Name = "TextBox1";
            this.TextBox1.Size = new System.Drawing.Size(100, 26);
            this.TextBox1.TabIndex = 3;
            this.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblTextBox1
            // 
            this.lblTextBox1.AutoSize = true;
            this.lblTextBox1.Location = new System.Drawing.Point(158, 108);
            this.lblTextBox1.Name = "lblTextBox1";
            this.lblTextBox1.Size = new System.Drawing.Size(51, 20);
            this.lblTextBox1.TabIndex = 4;
            this.lblTextBox1.Text = "label1";
            // 
            // lblTextBox2
            // 
            this.lblTextBox2.AutoSize = true;
            this.lblTextBox2.Location = new System.Drawing.Point(158, 148);
            this.lblTextBox2.Name = "lblTextBox2";
            this.lblTextBox2.Size = new System.Drawing.Size(51, 20);
            this.lblTextBox2.TabIndex = 6;
            this.lblTextBox2.Text = "label1";
            // 
            // TextBox2
            // 
            this.TextBox2.Location = new System.Drawing.Point(34, 145);
            this.TextBox2.Name = "TextBox2";
            this.TextBox2.Size = new System.Drawing.Size(100, 26);
            this.TextBox2.TabIndex = 5;
            this.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblTextBox3
            // 
            this.lblTextBox3.AutoSize = true;
            this.lblTextBox3.Location = new System.Drawing.Point(158, 188);
            this.lblTextBox3.Name = "lblTextBox3";
            this.lblTextBox3.Size = new System.Drawing.Size(51, 20);
            this.lblTextBox3.TabIndex = 8;
            this.lblTextBox3.Text = "label1";
            // 
            // TextBox3
            // 
            this.TextBox3.Location = new System.Drawing.Point(34, 185);
            this.TextBox3.Name = "TextBox3";
            this.TextBox3.Size = new System.Drawing.Size(100, 26);
            this.TextBox3.TabIndex = 7;
            this.TextBox3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblTextBox4
            // 
            this.lblTextBox4.AutoSize = true;
            this.lblTextBox4.Location = new System.Drawing.Point(158, 228);
            this.lblTextBox4.Name = "lblTextBox4";
            this.lblTextBox4.Size = new System.Drawing.Size(51, 20);
            this.lblTextBox4.TabIndex = 10;
            this.lblTextBox4.Text = "label1";
            // 
            // TextBox4
            // 
            this.TextBox4.Location = new System.Drawing.Point(34, 225);
            this.TextBox4.Name = "TextBox4";
            this.TextBox4.Size = new System.Drawing.Size(100, 26);
            this.TextBox4.TabIndex = 9;
            this.TextBox4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // DeskTopSimulationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(714, 370);
            this.Controls.Add(this.lblTextBox4);
            this.Controls.Add(this.TextBox4);
            this.Controls.Add(this.lblTextBox3);
            this.Controls.Add(this.TextBox3);
            this.Controls.Add(this.lblTextBox2);
            this.Controls.Add(this.TextBox2);
            this.Controls.Add(this.lblTextBox1);
            this.Controls.Add(this.TextBox1);
            this.Controls.Add(this.lblInstructions);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.Name = "DeskTopSimulationForm";
            this.Text = "AV6010 DeskTop Simulation Form";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblInstructions;
        private System.Windows.Forms.TextBox TextBox1;
        private System.Windows.Forms.Label lblTextBox1;
        private System.Windows.Forms.Label lblTextBox2;
        private System.Windows.Forms.TextBox TextBox2;
        private System.Windows.Forms.Label lblTextBox3;
        private System.Windows.Forms.TextBox TextBox3;
        private System.Windows.Forms.Label lblTextBox4;
        private System.Windows.Forms.TextBox TextBox4;
    }
}
