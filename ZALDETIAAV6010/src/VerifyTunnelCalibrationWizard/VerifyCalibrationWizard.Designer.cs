using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AlreRen;
using ZALDETIA.AV6010.TunnelDataCapture;
using ZALDETIA.AV6010.InstallApp;

namespace ZALDETIA.AV6010.VerifyTunnelCalibrationWizard
{
    public partial class VerifyCalibrationWizard : System.Windows.Forms.Form
    {
        #region Visual Studio designer generated code


        private System.ComponentModel.IContainer components;
        private Gui.Wizard.Wizard wizard1;
        private Gui.Wizard.WizardPage FinishWizPg;
        private Gui.Wizard.WizardPage DisplayImagesWizPg;
        private Gui.Wizard.WizardPage CaptureImagesWizPg;
        private Gui.Wizard.WizardPage TriggerWizPg;
        private Gui.Wizard.WizardPage StartWizPg;
        private Gui.Wizard.InfoPage infoPage1;
        private Gui.Wizard.InfoContainer infoContainer1;
        private Gui.Wizard.Header triggerPgHeader;
        private Label lblTestPkgInstruction;
        private ProgressBar captureProgressBar;
        private Gui.Wizard.Header captureImageHeader;
        private Label lblCaptureImageStatus;
        private Button btnResume;
        private Button btnPause;
        private ImageAnalyzerCtrl ctlImageDisplay;
        private Gui.Wizard.Header displayImagesHeader;
        private Timer m_ctlImageDisplayTimer;
        private ErrorProvider errorProvider1;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(VerifyCalibrationWizard));
            this.wizard1 = new Gui.Wizard.Wizard();
            this.DisplayImagesWizPg = new Gui.Wizard.WizardPage();
            this.btnResume = new System.Windows.Forms.Button();
            this.btnPause = new System.Windows.Forms.Button();
            this.ctlImageDisplay = new AlreRen.ImageAnalyzerCtrl();
            this.displayImagesHeader = new Gui.Wizard.Header();
            this.CaptureImagesWizPg = new Gui.Wizard.WizardPage();
            this.captureProgressBar = new System.Windows.Forms.ProgressBar();
            this.captureImageHeader = new Gui.Wizard.Header();
            this.lblCaptureImageStatus = new System.Windows.Forms.Label();
            this.TriggerWizPg = new Gui.Wizard.WizardPage();
            this.lblTestPkgInstruction = new System.Windows.Forms.Label();
            this.triggerPgHeader = new Gui.Wizard.Header();
            this.StartWizPg = new Gui.Wizard.WizardPage();
            this.infoPage1 = new Gui.Wizard.InfoPage();
            this.FinishWizPg = new Gui.Wizard.WizardPage();
            this.infoContainer1 = new Gui.Wizard.InfoContainer();
            this.m_ctlImageDisplayTimer = new System.Windows.Forms.Timer(this.components);
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.wizard1.SuspendLayout();
            this.DisplayImagesWizPg.SuspendLayout();
            this.CaptureImagesWizPg.SuspendLayout();
            this.TriggerWizPg.SuspendLayout();
            this.StartWizPg.SuspendLayout();
            this.FinishWizPg.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // wizard1
            // 
            this.wizard1.Controls.Add(this.DisplayImagesWizPg);
            this.wizard1.Controls.Add(this.CaptureImagesWizPg);
            this.wizard1.Controls.Add(this.TriggerWizPg);
            this.wizard1.Controls.Add(this.StartWizPg);
            this.wizard1.Controls.Add(this.FinishWizPg);
            this.wizard1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wizard1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wizard1.Location = new System.Drawing.Point(0, 0);
            this.wizard1.Name = "wizard1";
            this.wizard1.Pages.AddRange(new Gui.Wizard.WizardPage[] {
            this.StartWizPg,
            this.TriggerWizPg,
            this.CaptureImagesWizPg,
            this.DisplayImagesWizPg,
            this.FinishWizPg});
            this.wizard1.Size = new System.Drawing.Size(790, 577);
            this.wizard1.TabIndex = 0;
            this.wizard1.Load += new System.EventHandler(this.wizard1_Load);
            // 
            // DisplayImagesWizPg
            // 
            this.DisplayImagesWizPg.Controls.Add(this.btnResume);
            this.DisplayImagesWizPg.Controls.Add(this.btnPause);
            this.DisplayImagesWizPg.Controls.Add(this.ctlImageDisplay);
            this.DisplayImagesWizPg.Controls.Add(this.displayImagesHeader);
            this.DisplayImagesWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DisplayImagesWizPg.IsFinishPage = false;
            this.DisplayImagesWizPg.Location = new System.Drawing.Point(0, 0);
            this.DisplayImagesWizPg.Name = "DisplayImagesWizPg";
            this.DisplayImagesWizPg.Size = new System.Drawing.Size(790, 529);
            this.DisplayImagesWizPg.TabIndex = 3;
            this.DisplayImagesWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.DisplayImagesWizPg_CloseFromNext);
            this.DisplayImagesWizPg.ShowFromNext += new System.EventHandler(this.DisplayImagesWizPg_ShowFromNext);
            this.DisplayImagesWizPg.ShowFromBack += new EventHandler(this.DisplayImagesWizPg_ShowFromBack);
            this.DisplayImagesWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.DisplayImagesWizPg_CloseFromBack);
            // 
            // btnResume
            // 
            this.btnResume.Location = new System.Drawing.Point(634, 319);
            this.btnResume.Name = "btnResume";
            this.btnResume.Size = new System.Drawing.Size(100, 55);
            this.btnResume.TabIndex = 3;
            this.btnResume.Text = "Resume";
            this.btnResume.UseVisualStyleBackColor = true;
            this.btnResume.Click += new System.EventHandler(this.btnResume_Click);
            // 
            // btnPause
            // 
            this.btnPause.Location = new System.Drawing.Point(634, 219);
            this.btnPause.Name = "btnPause";
            this.btnPause.Size = new System.Drawing.Size(100, 55);
            this.btnPause.TabIndex = 2;
            this.btnPause.Text = "Pause";
            this.btnPause.UseVisualStyleBackColor = true;
            this.btnPause.Click += new System.EventHandler(this.btnPause_Click);
            // 
            // ctlImageDisplay
            // 
            this.ctlImageDisplay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ctlImageDisplay.Location = new System.Drawing.Point(12, 68);
            this.ctlImageDisplay.Name = "ctlImageDisplay";
            this.ctlImageDisplay.Size = new System.Drawing.Size(573, 455);
            this.ctlImageDisplay.TabIndex = 1;
            // 
            // displayImagesHeader
            // 
            this.displayImagesHeader.BackColor = System.Drawing.SystemColors.Control;
            this.displayImagesHeader.CausesValidation = false;
            this.displayImagesHeader.Description = "";
            this.displayImagesHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.displayImagesHeader.Image = ((System.Drawing.Image)(resources.GetObject("displayImagesHeader.Image")));
            this.displayImagesHeader.Location = new System.Drawing.Point(0, 0);
            this.displayImagesHeader.Name = "displayImagesHeader";
            this.displayImagesHeader.Size = new System.Drawing.Size(790, 64);
            this.displayImagesHeader.TabIndex = 0;
            this.displayImagesHeader.Title = "Test Package Image Display";
            // 
            // CaptureImagesWizPg
            // 
            this.CaptureImagesWizPg.Controls.Add(this.captureProgressBar);
            this.CaptureImagesWizPg.Controls.Add(this.captureImageHeader);
            this.CaptureImagesWizPg.Controls.Add(this.lblCaptureImageStatus);
            this.CaptureImagesWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CaptureImagesWizPg.IsFinishPage = false;
            this.CaptureImagesWizPg.Location = new System.Drawing.Point(0, 0);
            this.CaptureImagesWizPg.Name = "CaptureImagesWizPg";
            this.CaptureImagesWizPg.Size = new System.Drawing.Size(790, 529);
            this.CaptureImagesWizPg.TabIndex = 2;
            this.CaptureImagesWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.CaptureImagesWizPg_CloseFromNext);
            this.CaptureImagesWizPg.ShowFromNext += new System.EventHandler(this.CaptureImagesWizPg_ShowFromNext);
            this.CaptureImagesWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.CaptureImagesWizPg_CloseFromBack);
            // 
            // captureProgressBar
            // 
            this.captureProgressBar.Location = new System.Drawing.Point(193, 289);
            this.captureProgressBar.Name = "captureProgressBar";
            this.captureProgressBar.Size = new System.Drawing.Size(404, 40);
            this.captureProgressBar.TabIndex = 2;
            // 
            // captureImageHeader
            // 
            this.captureImageHeader.BackColor = System.Drawing.SystemColors.Control;
            this.captureImageHeader.CausesValidation = false;
            this.captureImageHeader.Description = "";
            this.captureImageHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.captureImageHeader.Image = ((System.Drawing.Image)(resources.GetObject("captureImageHeader.Image")));
            this.captureImageHeader.Location = new System.Drawing.Point(0, 0);
            this.captureImageHeader.Name = "captureImageHeader";
            this.captureImageHeader.Size = new System.Drawing.Size(790, 64);
            this.captureImageHeader.TabIndex = 1;
            this.captureImageHeader.Title = "Test Package Image Capture";
            // 
            // lblCaptureImageStatus
            // 
            this.lblCaptureImageStatus.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCaptureImageStatus.Location = new System.Drawing.Point(12, 85);
            this.lblCaptureImageStatus.Name = "lblCaptureImageStatus";
            this.lblCaptureImageStatus.Size = new System.Drawing.Size(724, 148);
            this.lblCaptureImageStatus.TabIndex = 0;
            this.lblCaptureImageStatus.Text = "Status:";
            // 
            // TriggerWizPg
            // 
            this.TriggerWizPg.Controls.Add(this.lblTestPkgInstruction);
            this.TriggerWizPg.Controls.Add(this.triggerPgHeader);
            this.TriggerWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TriggerWizPg.IsFinishPage = false;
            this.TriggerWizPg.Location = new System.Drawing.Point(0, 0);
            this.TriggerWizPg.Name = "TriggerWizPg";
            this.TriggerWizPg.Size = new System.Drawing.Size(790, 529);
            this.TriggerWizPg.TabIndex = 1;
            // 
            // lblTestPkgInstruction
            // 
            this.lblTestPkgInstruction.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTestPkgInstruction.Location = new System.Drawing.Point(12, 85);
            this.lblTestPkgInstruction.Name = "lblTestPkgInstruction";
            this.lblTestPkgInstruction.Size = new System.Drawing.Size(704, 181);
            this.lblTestPkgInstruction.TabIndex = 1;
            this.lblTestPkgInstruction.Text = "Instructions";
            // 
            // triggerPgHeader
            // 
            this.triggerPgHeader.BackColor = System.Drawing.SystemColors.Control;
            this.triggerPgHeader.CausesValidation = false;
            this.triggerPgHeader.Description = "";
            this.triggerPgHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.triggerPgHeader.Image = ((System.Drawing.Image)(resources.GetObject("triggerPgHeader.Image")));
            this.triggerPgHeader.Location = new System.Drawing.Point(0, 0);
            this.triggerPgHeader.Name = "triggerPgHeader";
            this.triggerPgHeader.Size = new System.Drawing.Size(790, 64);
            this.triggerPgHeader.TabIndex = 0;
            this.triggerPgHeader.Title = "Test Package Trigger";
            // 
            // StartWizPg
            // 
            this.StartWizPg.Controls.Add(this.infoPage1);
            this.StartWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.StartWizPg.IsFinishPage = false;
            this.StartWizPg.Location = new System.Drawing.Point(0, 0);
            this.StartWizPg.Name = "StartWizPg";
            this.StartWizPg.Size = new System.Drawing.Size(790, 529);
            this.StartWizPg.TabIndex = 5;
            this.StartWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.StartWizPg_CloseFromNext);
            // 
            // infoPage1
            // 
            this.infoPage1.BackColor = System.Drawing.Color.White;
            this.infoPage1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPage1.Image = ((System.Drawing.Image)(resources.GetObject("infoPage1.Image")));
            this.infoPage1.Location = new System.Drawing.Point(0, 0);
            this.infoPage1.Name = "infoPage1";
            this.infoPage1.PageText = "This wizard enables you to check the calibration accuracy by inspecting images of" +
                " test packages.";
            this.infoPage1.PageTitle = "Welcome to the Verify Calibration Wizard";
            this.infoPage1.Size = new System.Drawing.Size(790, 529);
            this.infoPage1.TabIndex = 0;
            // 
            // FinishWizPg
            // 
            this.FinishWizPg.Controls.Add(this.infoContainer1);
            this.FinishWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FinishWizPg.IsFinishPage = true;
            this.FinishWizPg.Location = new System.Drawing.Point(0, 0);
            this.FinishWizPg.Name = "FinishWizPg";
            this.FinishWizPg.Size = new System.Drawing.Size(790, 529);
            this.FinishWizPg.TabIndex = 4;
            // 
            // infoContainer1
            // 
            this.infoContainer1.BackColor = System.Drawing.Color.White;
            this.infoContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoContainer1.Image = ((System.Drawing.Image)(resources.GetObject("infoContainer1.Image")));
            this.infoContainer1.Location = new System.Drawing.Point(0, 0);
            this.infoContainer1.Name = "infoContainer1";
            this.infoContainer1.PageTitle = "Calibration Verification Process Completed.";
            this.infoContainer1.Size = new System.Drawing.Size(790, 529);
            this.infoContainer1.TabIndex = 0;
            // 
            // m_ctlImageDisplayTimer
            // 
            this.m_ctlImageDisplayTimer.Interval = 2000;
            this.m_ctlImageDisplayTimer.Tick += new System.EventHandler(this.m_ctlImageDisplayTimer_Tick);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // VerifyCalibrationWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(790, 577);
            this.Controls.Add(this.wizard1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.Name = "VerifyCalibrationWizard";
            this.Text = "Verify Calibration Wizard";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.VerifyCalibrationWizard_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.VerifyCalibrationWizard_FormClosed);
            this.wizard1.ResumeLayout(false);
            this.DisplayImagesWizPg.ResumeLayout(false);
            this.CaptureImagesWizPg.ResumeLayout(false);
            this.TriggerWizPg.ResumeLayout(false);
            this.StartWizPg.ResumeLayout(false);
            this.FinishWizPg.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
