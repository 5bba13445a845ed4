namespace ZALDETIA.AV6010.PhotoeyeInstallWizard
{
    partial class PhotoeyeInstallWizardForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private Gui.Wizard.Wizard wizard1;
        private Gui.Wizard.WizardPage PEStartWizPg;
        private Gui.Wizard.InfoPage infoPage1;
        private Gui.Wizard.WizardPage PEConfigureWizPg;
        private Gui.Wizard.Header hdrHotoeyeConfiguration;
        private Gui.Wizard.WizardPage PEFinishWizPg;
        private Gui.Wizard.InfoContainer infoContainer1;
        private System.Windows.Forms.PictureBox photoeyeLayoutPictBox;
        private System.Windows.Forms.Label lblPhotoeyeDebounceUnits;
        private System.Windows.Forms.TextBox txtPhotoeyeDebounce;
        private System.Windows.Forms.Label lblPhotoeyeDistanceUnits;
        private System.Windows.Forms.TextBox txtPhotoeyeDist;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton btnPEActiveHigh;
        private System.Windows.Forms.RadioButton btnPEActiveLow;
        private System.Windows.Forms.Label lblFinishPgInstructions;
        private System.Windows.Forms.Label lblPhotoeyeConfigInstr;
        private System.Windows.Forms.Label lblInfo;
        private System.Windows.Forms.ErrorProvider errorProviderPhotoeyeWiz;

        /// <summary>
        /// Initializes the component.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PhotoeyeInstallWizardForm));
            this.wizard1 = new Gui.Wizard.Wizard();
            this.PEConfigureWizPg = new Gui.Wizard.WizardPage();
            this.lblInfo = new System.Windows.Forms.Label();
            this.lblPhotoeyeConfigInstr = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnPEActiveHigh = new System.Windows.Forms.RadioButton();
            this.btnPEActiveLow = new System.Windows.Forms.RadioButton();
            this.lblPhotoeyeDebounceUnits = new System.Windows.Forms.Label();
            this.txtPhotoeyeDebounce = new System.Windows.Forms.TextBox();
            this.lblPhotoeyeDistanceUnits = new System.Windows.Forms.Label();
            this.txtPhotoeyeDist = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.photoeyeLayoutPictBox = new System.Windows.Forms.PictureBox();
            this.hdrHotoeyeConfiguration = new Gui.Wizard.Header();
            this.PEStartWizPg = new Gui.Wizard.WizardPage();
            this.infoPage1 = new Gui.Wizard.InfoPage();
            this.PEFinishWizPg = new Gui.Wizard.WizardPage();
            this.infoContainer1 = new Gui.Wizard.InfoContainer();
            this.lblFinishPgInstructions = new System.Windows.Forms.Label();
            this.errorProviderPhotoeyeWiz = new System.Windows.Forms.ErrorProvider(this.components);
            this.wizard1.SuspendLayout();
            this.PEConfigureWizPg.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.photoeyeLayoutPictBox)).BeginInit();
            this.PEStartWizPg.SuspendLayout();
            this.PEFinishWizPg.SuspendLayout();
            this.infoContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderPhotoeyeWiz)).BeginInit();
            this.SuspendLayout();
            // 
            // wizard1
            // 
            this.wizard1.Controls.Add(this.PEConfigureWizPg);
            this.wizard1.Controls.Add(this.PEStartWizPg);
            this.wizard1.Controls.Add(this.PEFinishWizPg);
            this.wizard1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wizard1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wizard1.Location = new System.Drawing.Point(0, 0);
            this.wizard1.Name = "wizard1";
            this.wizard1.Pages.AddRange(new Gui.Wizard.WizardPage[] {
            this.PEStartWizPg,
            this.PEConfigureWizPg,
            this.PEFinishWizPg});
            this.wizard1.Size = new System.Drawing.Size(871, 601);
            this.wizard1.TabIndex = 0;
            this.wizard1.CloseFromFinished += new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);
            this.wizard1.Load += new System.EventHandler(this.wizard1_Load);
            this.wizard1.CloseFromCancel += new System.ComponentModel.CancelEventHandler(this.wizard1_CloseFromCancel);
            // 
            // PEConfigureWizPg
            // 
            this.PEConfigureWizPg.Controls.Add(this.lblInfo);
            this.PEConfigureWizPg.Controls.Add(this.lblPhotoeyeConfigInstr);
            this.PEConfigureWizPg.Controls.Add(this.groupBox1);
            this.PEConfigureWizPg.Controls.Add(this.lblPhotoeyeDebounceUnits);
            this.PEConfigureWizPg.Controls.Add(this.txtPhotoeyeDebounce);
            this.PEConfigureWizPg.Controls.Add(this.lblPhotoeyeDistanceUnits);
            this.PEConfigureWizPg.Controls.Add(this.txtPhotoeyeDist);
            this.PEConfigureWizPg.Controls.Add(this.label6);
            this.PEConfigureWizPg.Controls.Add(this.label7);
            this.PEConfigureWizPg.Controls.Add(this.photoeyeLayoutPictBox);
            this.PEConfigureWizPg.Controls.Add(this.hdrHotoeyeConfiguration);
            this.PEConfigureWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PEConfigureWizPg.IsFinishPage = false;
            this.PEConfigureWizPg.Location = new System.Drawing.Point(0, 0);
            this.PEConfigureWizPg.Name = "PEConfigureWizPg";
            this.PEConfigureWizPg.Size = new System.Drawing.Size(871, 553);
            this.PEConfigureWizPg.TabIndex = 0;
            this.PEConfigureWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.PEConfigureWizPg_CloseFromNext);
            this.PEConfigureWizPg.ShowFromBack += new System.EventHandler(this.PEConfigureWizPg_ShowFromBack);
            this.PEConfigureWizPg.ShowFromNext += new System.EventHandler(this.PEConfigureWizPg_ShowFromNext);
            // 
            // lblInfo
            // 
            this.lblInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblInfo.Location = new System.Drawing.Point(498, 206);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(361, 319);
            this.lblInfo.TabIndex = 26;
            this.lblInfo.Text = "Info";
            // 
            // lblPhotoeyeConfigInstr
            // 
            this.lblPhotoeyeConfigInstr.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPhotoeyeConfigInstr.Location = new System.Drawing.Point(12, 73);
            this.lblPhotoeyeConfigInstr.Name = "lblPhotoeyeConfigInstr";
            this.lblPhotoeyeConfigInstr.Size = new System.Drawing.Size(847, 112);
            this.lblPhotoeyeConfigInstr.TabIndex = 25;
            this.lblPhotoeyeConfigInstr.Text = "Instructions: ";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnPEActiveHigh);
            this.groupBox1.Controls.Add(this.btnPEActiveLow);
            this.groupBox1.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox1.Location = new System.Drawing.Point(163, 477);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(239, 51);
            this.groupBox1.TabIndex = 24;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Photoeye Active Level";
            // 
            // btnPEActiveHigh
            // 
            this.btnPEActiveHigh.AutoSize = true;
            this.btnPEActiveHigh.Location = new System.Drawing.Point(149, 22);
            this.btnPEActiveHigh.Name = "btnPEActiveHigh";
            this.btnPEActiveHigh.Size = new System.Drawing.Size(60, 23);
            this.btnPEActiveHigh.TabIndex = 1;
            this.btnPEActiveHigh.TabStop = true;
            this.btnPEActiveHigh.Text = "High";
            this.btnPEActiveHigh.UseVisualStyleBackColor = true;
            // 
            // btnPEActiveLow
            // 
            this.btnPEActiveLow.AutoSize = true;
            this.btnPEActiveLow.Location = new System.Drawing.Point(51, 22);
            this.btnPEActiveLow.Name = "btnPEActiveLow";
            this.btnPEActiveLow.Size = new System.Drawing.Size(56, 23);
            this.btnPEActiveLow.TabIndex = 0;
            this.btnPEActiveLow.TabStop = true;
            this.btnPEActiveLow.Text = "Low";
            this.btnPEActiveLow.UseVisualStyleBackColor = true;
            // 
            // lblPhotoeyeDebounceUnits
            // 
            this.lblPhotoeyeDebounceUnits.AutoSize = true;
            this.lblPhotoeyeDebounceUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPhotoeyeDebounceUnits.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblPhotoeyeDebounceUnits.Location = new System.Drawing.Point(411, 436);
            this.lblPhotoeyeDebounceUnits.Name = "lblPhotoeyeDebounceUnits";
            this.lblPhotoeyeDebounceUnits.Size = new System.Drawing.Size(43, 19);
            this.lblPhotoeyeDebounceUnits.TabIndex = 23;
            this.lblPhotoeyeDebounceUnits.Text = "units";
            this.lblPhotoeyeDebounceUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPhotoeyeDebounce
            // 
            this.txtPhotoeyeDebounce.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtPhotoeyeDebounce.Location = new System.Drawing.Point(332, 432);
            this.txtPhotoeyeDebounce.Name = "txtPhotoeyeDebounce";
            this.txtPhotoeyeDebounce.Size = new System.Drawing.Size(70, 27);
            this.txtPhotoeyeDebounce.TabIndex = 19;
            this.txtPhotoeyeDebounce.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtPhotoeyeDebounce.TextChanged += new System.EventHandler(this.txtPhotoeyeDebounce_TextChanged);
            // 
            // lblPhotoeyeDistanceUnits
            // 
            this.lblPhotoeyeDistanceUnits.AutoSize = true;
            this.lblPhotoeyeDistanceUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPhotoeyeDistanceUnits.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblPhotoeyeDistanceUnits.Location = new System.Drawing.Point(411, 393);
            this.lblPhotoeyeDistanceUnits.Name = "lblPhotoeyeDistanceUnits";
            this.lblPhotoeyeDistanceUnits.Size = new System.Drawing.Size(43, 19);
            this.lblPhotoeyeDistanceUnits.TabIndex = 22;
            this.lblPhotoeyeDistanceUnits.Text = "units";
            this.lblPhotoeyeDistanceUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPhotoeyeDist
            // 
            this.txtPhotoeyeDist.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtPhotoeyeDist.Location = new System.Drawing.Point(332, 389);
            this.txtPhotoeyeDist.Name = "txtPhotoeyeDist";
            this.txtPhotoeyeDist.Size = new System.Drawing.Size(70, 27);
            this.txtPhotoeyeDist.TabIndex = 18;
            this.txtPhotoeyeDist.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtPhotoeyeDist.TextChanged += new System.EventHandler(this.txtPhotoeyeDist_TextChanged);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label6.Location = new System.Drawing.Point(113, 436);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(213, 19);
            this.label6.TabIndex = 21;
            this.label6.Text = "Photoeye Debounce Distance\r\n";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label7.Location = new System.Drawing.Point(49, 393);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(277, 19);
            this.label7.TabIndex = 20;
            this.label7.Text = "D: Photoeye to Focus Source Distance";
            // 
            // photoeyeLayoutPictBox
            // 
            this.photoeyeLayoutPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.photoeyeLayoutPictBox.Location = new System.Drawing.Point(12, 206);
            this.photoeyeLayoutPictBox.Name = "photoeyeLayoutPictBox";
            this.photoeyeLayoutPictBox.Size = new System.Drawing.Size(460, 161);
            this.photoeyeLayoutPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.photoeyeLayoutPictBox.TabIndex = 2;
            this.photoeyeLayoutPictBox.TabStop = false;
            // 
            // hdrHotoeyeConfiguration
            // 
            this.hdrHotoeyeConfiguration.BackColor = System.Drawing.SystemColors.Control;
            this.hdrHotoeyeConfiguration.CausesValidation = false;
            this.hdrHotoeyeConfiguration.Description = "Configure the Photoeye as the package detection / trigger source for the tunnel.";
            this.hdrHotoeyeConfiguration.Dock = System.Windows.Forms.DockStyle.Top;
            this.hdrHotoeyeConfiguration.Image = ((System.Drawing.Image)(resources.GetObject("hdrHotoeyeConfiguration.Image")));
            this.hdrHotoeyeConfiguration.Location = new System.Drawing.Point(0, 0);
            this.hdrHotoeyeConfiguration.Name = "hdrHotoeyeConfiguration";
            this.hdrHotoeyeConfiguration.Size = new System.Drawing.Size(871, 64);
            this.hdrHotoeyeConfiguration.TabIndex = 0;
            this.hdrHotoeyeConfiguration.Title = "Photoeye Configuration";
            // 
            // PEStartWizPg
            // 
            this.PEStartWizPg.Controls.Add(this.infoPage1);
            this.PEStartWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PEStartWizPg.IsFinishPage = false;
            this.PEStartWizPg.Location = new System.Drawing.Point(0, 0);
            this.PEStartWizPg.Name = "PEStartWizPg";
            this.PEStartWizPg.Size = new System.Drawing.Size(871, 553);
            this.PEStartWizPg.TabIndex = 1;
            // 
            // infoPage1
            // 
            this.infoPage1.BackColor = System.Drawing.Color.White;
            this.infoPage1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPage1.Image = ((System.Drawing.Image)(resources.GetObject("infoPage1.Image")));
            this.infoPage1.Location = new System.Drawing.Point(0, 0);
            this.infoPage1.Name = "infoPage1";
            this.infoPage1.PageText = "This wizard enables you to set the Photoeye\'s position and configuration in the T" +
                "unnel";
            this.infoPage1.PageTitle = "Welcome to the Photoeye Install Wizard";
            this.infoPage1.Size = new System.Drawing.Size(871, 553);
            this.infoPage1.TabIndex = 0;
            // 
            // PEFinishWizPg
            // 
            this.PEFinishWizPg.Controls.Add(this.infoContainer1);
            this.PEFinishWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PEFinishWizPg.IsFinishPage = true;
            this.PEFinishWizPg.Location = new System.Drawing.Point(0, 0);
            this.PEFinishWizPg.Name = "PEFinishWizPg";
            this.PEFinishWizPg.Size = new System.Drawing.Size(871, 553);
            this.PEFinishWizPg.TabIndex = 3;
            this.PEFinishWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.PEFinishWizPg_CloseFromNext);
            this.PEFinishWizPg.ShowFromNext += new System.EventHandler(this.PEFinishWizPg_ShowFromNext);
            // 
            // infoContainer1
            // 
            this.infoContainer1.BackColor = System.Drawing.Color.White;
            this.infoContainer1.Controls.Add(this.lblFinishPgInstructions);
            this.infoContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoContainer1.Image = ((System.Drawing.Image)(resources.GetObject("infoContainer1.Image")));
            this.infoContainer1.Location = new System.Drawing.Point(0, 0);
            this.infoContainer1.Name = "infoContainer1";
            this.infoContainer1.PageTitle = "Completing the Photoeye Configuration Wizard";
            this.infoContainer1.Size = new System.Drawing.Size(871, 553);
            this.infoContainer1.TabIndex = 0;
            // 
            // lblFinishPgInstructions
            // 
            this.lblFinishPgInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFinishPgInstructions.Location = new System.Drawing.Point(170, 60);
            this.lblFinishPgInstructions.Name = "lblFinishPgInstructions";
            this.lblFinishPgInstructions.Size = new System.Drawing.Size(671, 326);
            this.lblFinishPgInstructions.TabIndex = 9;
            this.lblFinishPgInstructions.Text = "Instructions: ";
            // 
            // errorProviderPhotoeyeWiz
            // 
            this.errorProviderPhotoeyeWiz.ContainerControl = this;
            // 
            // PhotoeyeInstallWizardForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(871, 601);
            this.Controls.Add(this.wizard1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.Name = "PhotoeyeInstallWizardForm";
            this.Text = "Photoeye Install Wizard";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.PhotoeyeInstallWizard_FormClosed);
            this.wizard1.ResumeLayout(false);
            this.PEConfigureWizPg.ResumeLayout(false);
            this.PEConfigureWizPg.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.photoeyeLayoutPictBox)).EndInit();
            this.PEStartWizPg.ResumeLayout(false);
            this.PEFinishWizPg.ResumeLayout(false);
            this.infoContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderPhotoeyeWiz)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
