 using ZALDETIA.AV6010.InstallApp;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.AV6010.PackageDimensioningWizard {
    /// <summary>
    /// Helper windows form, within the wizard, to assist in the package dimensioning system calibration.
    /// </summary>
    public class DimensioningCalibrationWizard : System.Windows.Forms.Form {
        // Timeout for waiting on the package dimension message from the tunnel.
        private const double m_dRcvPkgDimMsgTimeoutInMSec = 60000d;

        // Maximum allowed change of the DPI and LPI scale factors.
        private const double m_dScaleFactorMaxRatioChange = 0.2;

        private System.ComponentModel.IContainer components = null;
        private Gui.Wizard.Wizard wizard1;
        private Gui.Wizard.WizardPage StartWizPg;
        private Gui.Wizard.InfoPage infoPage1;
        private Gui.Wizard.WizardPage Box1SizeWizPg;
        private Gui.Wizard.Header box1SizeHeader;
        private System.Windows.Forms.Label lblBox1SizeInstructions;
        private System.Windows.Forms.TextBox txtCalibBox1Length;
        private System.Windows.Forms.GroupBox box1SizeGroupBox;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtCalibBox1Height;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtCalibBox1Width;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ErrorProvider errorProvider1;
        private Gui.Wizard.WizardPage Box1MeasurementWizPg;
        private Gui.Wizard.Header box1MeasurementHeader;
        private System.Windows.Forms.Label lblBox1MeasureInstructions;
        private Gui.Wizard.WizardPage Box2SizeWizPg;
        private Gui.Wizard.WizardPage Box2MeasurementWizPg;
        private System.Windows.Forms.Label lblBox1MeasureStatus;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ProgressBar box1MeasureProgressBar;
        private System.Windows.Forms.GroupBox box2SizeGroupBox;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtCalibBox2Height;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtCalibBox2Width;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtCalibBox2Length;
        private System.Windows.Forms.Label lblBox2SizeInstructions;
        private Gui.Wizard.Header box2SizeHeader;
        private System.Windows.Forms.Label lblBox2MeasureStatus;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.ProgressBar box2MeasureProgressBar;
        private Gui.Wizard.Header box2MeasurementHeader;
        private System.Windows.Forms.Label lblBox2MeasureInstructions;
        private Gui.Wizard.WizardPage SummaryWizPg;
        private Gui.Wizard.WizardPage FinishWizPg;
        private Gui.Wizard.Header calibSummaryHeader;
        private Gui.Wizard.InfoContainer infoContainer1;
        private System.Windows.Forms.Label lblFinishPgInstructions;
        private System.Windows.Forms.Label lblSummaryInfo;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DimensioningCalibrationWizard));
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.wizard1 = new Gui.Wizard.Wizard();
            this.Box1SizeWizPg = new Gui.Wizard.WizardPage();
            this.box1SizeGroupBox = new System.Windows.Forms.GroupBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtCalibBox1Height = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtCalibBox1Width = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtCalibBox1Length = new System.Windows.Forms.TextBox();
            this.lblBox1SizeInstructions = new System.Windows.Forms.Label();
            this.box1SizeHeader = new Gui.Wizard.Header();
            this.StartWizPg = new Gui.Wizard.WizardPage();
            this.infoPage1 = new Gui.Wizard.InfoPage();
            this.FinishWizPg = new Gui.Wizard.WizardPage();
            this.infoContainer1 = new Gui.Wizard.InfoContainer();
            this.lblFinishPgInstructions = new System.Windows.Forms.Label();
            this.SummaryWizPg = new Gui.Wizard.WizardPage();
            this.lblSummaryInfo = new System.Windows.Forms.Label();
            this.calibSummaryHeader = new Gui.Wizard.Header();
            this.Box2MeasurementWizPg = new Gui.Wizard.WizardPage();
            this.lblBox2MeasureStatus = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.box2MeasureProgressBar = new System.Windows.Forms.ProgressBar();
            this.box2MeasurementHeader = new Gui.Wizard.Header();
            this.lblBox2MeasureInstructions = new System.Windows.Forms.Label();
            this.Box2SizeWizPg = new Gui.Wizard.WizardPage();
            this.box2SizeGroupBox = new System.Windows.Forms.GroupBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtCalibBox2Height = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtCalibBox2Width = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.txtCalibBox2Length = new System.Windows.Forms.TextBox();
            this.lblBox2SizeInstructions = new System.Windows.Forms.Label();
            this.box2SizeHeader = new Gui.Wizard.Header();
            this.Box1MeasurementWizPg = new Gui.Wizard.WizardPage();
            this.lblBox1MeasureStatus = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.box1MeasureProgressBar = new System.Windows.Forms.ProgressBar();
            this.box1MeasurementHeader = new Gui.Wizard.Header();
            this.lblBox1MeasureInstructions = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.wizard1.SuspendLayout();
            this.Box1SizeWizPg.SuspendLayout();
            this.box1SizeGroupBox.SuspendLayout();
            this.StartWizPg.SuspendLayout();
            this.FinishWizPg.SuspendLayout();
            this.infoContainer1.SuspendLayout();
            this.SummaryWizPg.SuspendLayout();
            this.Box2MeasurementWizPg.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.Box2SizeWizPg.SuspendLayout();
            this.box2SizeGroupBox.SuspendLayout();
            this.Box1MeasurementWizPg.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // wizard1
            // 
            this.wizard1.Controls.Add(this.FinishWizPg);
            this.wizard1.Controls.Add(this.SummaryWizPg);
            this.wizard1.Controls.Add(this.Box2MeasurementWizPg);
            this.wizard1.Controls.Add(this.Box2SizeWizPg);
            this.wizard1.Controls.Add(this.Box1MeasurementWizPg);
            this.wizard1.Controls.Add(this.Box1SizeWizPg);
            this.wizard1.Controls.Add(this.StartWizPg);
            this.wizard1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wizard1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wizard1.Location = new System.Drawing.Point(0, 0);
            this.wizard1.Name = "wizard1";
            this.wizard1.Pages.AddRange(new Gui.Wizard.WizardPage[] {
            this.StartWizPg,
            this.Box1SizeWizPg,
            this.Box1MeasurementWizPg,
            this.Box2SizeWizPg,
            this.Box2MeasurementWizPg,
            this.SummaryWizPg,
            this.FinishWizPg});
            this.wizard1.Size = new System.Drawing.Size(790, 577);
            this.wizard1.TabIndex = 0;
            this.wizard1.Load += new System.EventHandler(this.wizard1_Load);
            // 
            // Box1SizeWizPg
            // 
            this.Box1SizeWizPg.Controls.Add(this.box1SizeGroupBox);
            this.Box1SizeWizPg.Controls.Add(this.lblBox1SizeInstructions);
            this.Box1SizeWizPg.Controls.Add(this.box1SizeHeader);
            this.Box1SizeWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Box1SizeWizPg.IsFinishPage = false;
            this.Box1SizeWizPg.Location = new System.Drawing.Point(0, 0);
            this.Box1SizeWizPg.Name = "Box1SizeWizPg";
            this.Box1SizeWizPg.Size = new System.Drawing.Size(790, 529);
            this.Box1SizeWizPg.TabIndex = 2;
            this.Box1SizeWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.Box1SizeWizPg_CloseFromNext);
            this.Box1SizeWizPg.ShowFromNext += new System.EventHandler(this.Box1SizeWizPg_ShowFromNext);
            // 
            // box1SizeGroupBox
            // 
            this.box1SizeGroupBox.Controls.Add(this.label3);
            this.box1SizeGroupBox.Controls.Add(this.txtCalibBox1Height);
            this.box1SizeGroupBox.Controls.Add(this.label2);
            this.box1SizeGroupBox.Controls.Add(this.txtCalibBox1Width);
            this.box1SizeGroupBox.Controls.Add(this.label1);
            this.box1SizeGroupBox.Controls.Add(this.txtCalibBox1Length);
            this.box1SizeGroupBox.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.box1SizeGroupBox.Location = new System.Drawing.Point(12, 295);
            this.box1SizeGroupBox.Name = "box1SizeGroupBox";
            this.box1SizeGroupBox.Size = new System.Drawing.Size(468, 113);
            this.box1SizeGroupBox.TabIndex = 11;
            this.box1SizeGroupBox.TabStop = false;
            this.box1SizeGroupBox.Text = "Calibration Box Size (units)";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(343, 38);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(55, 19);
            this.label3.TabIndex = 14;
            this.label3.Text = "Height";
            // 
            // txtCalibBox1Height
            // 
            this.txtCalibBox1Height.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox1Height.Location = new System.Drawing.Point(320, 62);
            this.txtCalibBox1Height.Name = "txtCalibBox1Height";
            this.txtCalibBox1Height.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox1Height.TabIndex = 13;
            this.txtCalibBox1Height.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(197, 38);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(50, 19);
            this.label2.TabIndex = 12;
            this.label2.Text = "Width";
            // 
            // txtCalibBox1Width
            // 
            this.txtCalibBox1Width.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox1Width.Location = new System.Drawing.Point(172, 62);
            this.txtCalibBox1Width.Name = "txtCalibBox1Width";
            this.txtCalibBox1Width.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox1Width.TabIndex = 11;
            this.txtCalibBox1Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(46, 38);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(57, 19);
            this.label1.TabIndex = 10;
            this.label1.Text = "Length";
            // 
            // txtCalibBox1Length
            // 
            this.txtCalibBox1Length.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox1Length.Location = new System.Drawing.Point(24, 62);
            this.txtCalibBox1Length.Name = "txtCalibBox1Length";
            this.txtCalibBox1Length.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox1Length.TabIndex = 9;
            this.txtCalibBox1Length.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblBox1SizeInstructions
            // 
            this.lblBox1SizeInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBox1SizeInstructions.Location = new System.Drawing.Point(12, 85);
            this.lblBox1SizeInstructions.Name = "lblBox1SizeInstructions";
            this.lblBox1SizeInstructions.Size = new System.Drawing.Size(704, 181);
            this.lblBox1SizeInstructions.TabIndex = 1;
            this.lblBox1SizeInstructions.Text = "Instructions";
            // 
            // box1SizeHeader
            // 
            this.box1SizeHeader.BackColor = System.Drawing.SystemColors.Control;
            this.box1SizeHeader.CausesValidation = false;
            this.box1SizeHeader.Description = "";
            this.box1SizeHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.box1SizeHeader.Image = ((System.Drawing.Image)(resources.GetObject("box1SizeHeader.Image")));
            this.box1SizeHeader.Location = new System.Drawing.Point(0, 0);
            this.box1SizeHeader.Name = "box1SizeHeader";
            this.box1SizeHeader.Size = new System.Drawing.Size(790, 64);
            this.box1SizeHeader.TabIndex = 0;
            this.box1SizeHeader.Title = "Precision Calibration Box #1 Size";
            // 
            // StartWizPg
            // 
            this.StartWizPg.Controls.Add(this.infoPage1);
            this.StartWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.StartWizPg.IsFinishPage = false;
            this.StartWizPg.Location = new System.Drawing.Point(0, 0);
            this.StartWizPg.Name = "StartWizPg";
            this.StartWizPg.Size = new System.Drawing.Size(790, 529);
            this.StartWizPg.TabIndex = 1;
            // 
            // infoPage1
            // 
            this.infoPage1.BackColor = System.Drawing.Color.White;
            this.infoPage1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPage1.Image = ((System.Drawing.Image)(resources.GetObject("infoPage1.Image")));
            this.infoPage1.Location = new System.Drawing.Point(0, 0);
            this.infoPage1.Name = "infoPage1";
            this.infoPage1.PageText = "This wizard enables you to setup your system for accurate dimensioning using preci" +
    "sion calibration boxes.";
            this.infoPage1.PageTitle = "Welcome to the Package Dimensioning Calibration Wizard";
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
            this.FinishWizPg.TabIndex = 7;
            this.FinishWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.FinishWizPg_CloseFromNext);
            // 
            // infoContainer1
            // 
            this.infoContainer1.BackColor = System.Drawing.Color.White;
            this.infoContainer1.Controls.Add(this.lblFinishPgInstructions);
            this.infoContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoContainer1.Image = ((System.Drawing.Image)(resources.GetObject("infoContainer1.Image")));
            this.infoContainer1.Location = new System.Drawing.Point(0, 0);
            this.infoContainer1.Name = "infoContainer1";
            this.infoContainer1.PageTitle = "Completing the Package Dimensioning Calibration Wizard.";
            this.infoContainer1.Size = new System.Drawing.Size(790, 529);
            this.infoContainer1.TabIndex = 0;
            // 
            // lblFinishPgInstructions
            // 
            this.lblFinishPgInstructions.AutoSize = true;
            this.lblFinishPgInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFinishPgInstructions.Location = new System.Drawing.Point(172, 73);
            this.lblFinishPgInstructions.Name = "lblFinishPgInstructions";
            this.lblFinishPgInstructions.Size = new System.Drawing.Size(92, 19);
            this.lblFinishPgInstructions.TabIndex = 8;
            this.lblFinishPgInstructions.Text = "Instructions";
            // 
            // SummaryWizPg
            // 
            this.SummaryWizPg.Controls.Add(this.lblSummaryInfo);
            this.SummaryWizPg.Controls.Add(this.calibSummaryHeader);
            this.SummaryWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SummaryWizPg.IsFinishPage = false;
            this.SummaryWizPg.Location = new System.Drawing.Point(0, 0);
            this.SummaryWizPg.Name = "SummaryWizPg";
            this.SummaryWizPg.Size = new System.Drawing.Size(790, 529);
            this.SummaryWizPg.TabIndex = 6;
            this.SummaryWizPg.ShowFromNext += new System.EventHandler(this.SummaryWizPg_ShowFromNext);
            // 
            // lblSummaryInfo
            // 
            this.lblSummaryInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSummaryInfo.Location = new System.Drawing.Point(13, 82);
            this.lblSummaryInfo.Name = "lblSummaryInfo";
            this.lblSummaryInfo.Size = new System.Drawing.Size(765, 321);
            this.lblSummaryInfo.TabIndex = 1;
            this.lblSummaryInfo.Text = "Summary Info";
            // 
            // calibSummaryHeader
            // 
            this.calibSummaryHeader.BackColor = System.Drawing.SystemColors.Control;
            this.calibSummaryHeader.CausesValidation = false;
            this.calibSummaryHeader.Description = "";
            this.calibSummaryHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.calibSummaryHeader.Image = ((System.Drawing.Image)(resources.GetObject("calibSummaryHeader.Image")));
            this.calibSummaryHeader.Location = new System.Drawing.Point(0, 0);
            this.calibSummaryHeader.Name = "calibSummaryHeader";
            this.calibSummaryHeader.Size = new System.Drawing.Size(790, 64);
            this.calibSummaryHeader.TabIndex = 0;
            this.calibSummaryHeader.Title = "Package Dimension Calibration Results Summary";
            // 
            // Box2MeasurementWizPg
            // 
            this.Box2MeasurementWizPg.Controls.Add(this.lblBox2MeasureStatus);
            this.Box2MeasurementWizPg.Controls.Add(this.groupBox2);
            this.Box2MeasurementWizPg.Controls.Add(this.box2MeasurementHeader);
            this.Box2MeasurementWizPg.Controls.Add(this.lblBox2MeasureInstructions);
            this.Box2MeasurementWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Box2MeasurementWizPg.IsFinishPage = false;
            this.Box2MeasurementWizPg.Location = new System.Drawing.Point(0, 0);
            this.Box2MeasurementWizPg.Name = "Box2MeasurementWizPg";
            this.Box2MeasurementWizPg.Size = new System.Drawing.Size(790, 529);
            this.Box2MeasurementWizPg.TabIndex = 5;
            this.Box2MeasurementWizPg.ShowFromBack += new System.EventHandler(this.Box2MeasurementWizPg_ShowFromBack);
            this.Box2MeasurementWizPg.ShowFromNext += new System.EventHandler(this.Box2MeasurementWizPg_ShowFromNext);
            // 
            // lblBox2MeasureStatus
            // 
            this.lblBox2MeasureStatus.AutoSize = true;
            this.lblBox2MeasureStatus.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBox2MeasureStatus.Location = new System.Drawing.Point(16, 456);
            this.lblBox2MeasureStatus.Name = "lblBox2MeasureStatus";
            this.lblBox2MeasureStatus.Size = new System.Drawing.Size(376, 38);
            this.lblBox2MeasureStatus.TabIndex = 9;
            this.lblBox2MeasureStatus.Text = "Waiting to receive box dimensions from the Tunnel.\r\n\r\n";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.box2MeasureProgressBar);
            this.groupBox2.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox2.Location = new System.Drawing.Point(12, 290);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(704, 100);
            this.groupBox2.TabIndex = 8;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Dimension Measurement Progress";
            // 
            // box2MeasureProgressBar
            // 
            this.box2MeasureProgressBar.Location = new System.Drawing.Point(35, 33);
            this.box2MeasureProgressBar.Name = "box2MeasureProgressBar";
            this.box2MeasureProgressBar.Size = new System.Drawing.Size(631, 51);
            this.box2MeasureProgressBar.TabIndex = 0;
            // 
            // box2MeasurementHeader
            // 
            this.box2MeasurementHeader.BackColor = System.Drawing.SystemColors.Control;
            this.box2MeasurementHeader.CausesValidation = false;
            this.box2MeasurementHeader.Description = "AV6010 measures and reports dimensions of calibration box #2.";
            this.box2MeasurementHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.box2MeasurementHeader.Image = ((System.Drawing.Image)(resources.GetObject("box2MeasurementHeader.Image")));
            this.box2MeasurementHeader.Location = new System.Drawing.Point(0, 0);
            this.box2MeasurementHeader.Name = "box2MeasurementHeader";
            this.box2MeasurementHeader.Size = new System.Drawing.Size(790, 64);
            this.box2MeasurementHeader.TabIndex = 7;
            this.box2MeasurementHeader.Title = "Box #2 Measured Dimensions";
            // 
            // lblBox2MeasureInstructions
            // 
            this.lblBox2MeasureInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBox2MeasureInstructions.Location = new System.Drawing.Point(12, 85);
            this.lblBox2MeasureInstructions.Name = "lblBox2MeasureInstructions";
            this.lblBox2MeasureInstructions.Size = new System.Drawing.Size(704, 181);
            this.lblBox2MeasureInstructions.TabIndex = 6;
            this.lblBox2MeasureInstructions.Text = "Instructions";
            // 
            // Box2SizeWizPg
            // 
            this.Box2SizeWizPg.Controls.Add(this.box2SizeGroupBox);
            this.Box2SizeWizPg.Controls.Add(this.lblBox2SizeInstructions);
            this.Box2SizeWizPg.Controls.Add(this.box2SizeHeader);
            this.Box2SizeWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Box2SizeWizPg.IsFinishPage = false;
            this.Box2SizeWizPg.Location = new System.Drawing.Point(0, 0);
            this.Box2SizeWizPg.Name = "Box2SizeWizPg";
            this.Box2SizeWizPg.Size = new System.Drawing.Size(790, 529);
            this.Box2SizeWizPg.TabIndex = 4;
            this.Box2SizeWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.Box2SizeWizPg_CloseFromNext);
            this.Box2SizeWizPg.ShowFromNext += new System.EventHandler(this.Box2SizeWizPg_ShowFromNext);
            // 
            // box2SizeGroupBox
            // 
            this.box2SizeGroupBox.Controls.Add(this.label4);
            this.box2SizeGroupBox.Controls.Add(this.txtCalibBox2Height);
            this.box2SizeGroupBox.Controls.Add(this.label5);
            this.box2SizeGroupBox.Controls.Add(this.txtCalibBox2Width);
            this.box2SizeGroupBox.Controls.Add(this.label6);
            this.box2SizeGroupBox.Controls.Add(this.txtCalibBox2Length);
            this.box2SizeGroupBox.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.box2SizeGroupBox.Location = new System.Drawing.Point(12, 295);
            this.box2SizeGroupBox.Name = "box2SizeGroupBox";
            this.box2SizeGroupBox.Size = new System.Drawing.Size(468, 113);
            this.box2SizeGroupBox.TabIndex = 14;
            this.box2SizeGroupBox.TabStop = false;
            this.box2SizeGroupBox.Text = "Calibration Box Size (units)";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(343, 38);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(55, 19);
            this.label4.TabIndex = 14;
            this.label4.Text = "Height";
            // 
            // txtCalibBox2Height
            // 
            this.txtCalibBox2Height.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox2Height.Location = new System.Drawing.Point(320, 62);
            this.txtCalibBox2Height.Name = "txtCalibBox2Height";
            this.txtCalibBox2Height.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox2Height.TabIndex = 13;
            this.txtCalibBox2Height.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(197, 38);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(50, 19);
            this.label5.TabIndex = 12;
            this.label5.Text = "Width";
            // 
            // txtCalibBox2Width
            // 
            this.txtCalibBox2Width.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox2Width.Location = new System.Drawing.Point(172, 62);
            this.txtCalibBox2Width.Name = "txtCalibBox2Width";
            this.txtCalibBox2Width.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox2Width.TabIndex = 11;
            this.txtCalibBox2Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(46, 38);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(57, 19);
            this.label6.TabIndex = 10;
            this.label6.Text = "Length";
            // 
            // txtCalibBox2Length
            // 
            this.txtCalibBox2Length.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox2Length.Location = new System.Drawing.Point(24, 62);
            this.txtCalibBox2Length.Name = "txtCalibBox2Length";
            this.txtCalibBox2Length.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox2Length.TabIndex = 9;
            this.txtCalibBox2Length.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblBox2SizeInstructions
            // 
            this.lblBox2SizeInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBox2SizeInstructions.Location = new System.Drawing.Point(12, 85);
            this.lblBox2SizeInstructions.Name = "lblBox2SizeInstructions";
            this.lblBox2SizeInstructions.Size = new System.Drawing.Size(704, 181);
            this.lblBox2SizeInstructions.TabIndex = 13;
            this.lblBox2SizeInstructions.Text = "Instructions";
            // 
            // box2SizeHeader
            // 
            this.box2SizeHeader.BackColor = System.Drawing.SystemColors.Control;
            this.box2SizeHeader.CausesValidation = false;
            this.box2SizeHeader.Description = "";
            this.box2SizeHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.box2SizeHeader.Image = ((System.Drawing.Image)(resources.GetObject("box2SizeHeader.Image")));
            this.box2SizeHeader.Location = new System.Drawing.Point(0, 0);
            this.box2SizeHeader.Name = "box2SizeHeader";
            this.box2SizeHeader.Size = new System.Drawing.Size(790, 64);
            this.box2SizeHeader.TabIndex = 12;
            this.box2SizeHeader.Title = "Precision Calibration Box #2 Size";
            // 
            // Box1MeasurementWizPg
            // 
            this.Box1MeasurementWizPg.Controls.Add(this.lblBox1MeasureStatus);
            this.Box1MeasurementWizPg.Controls.Add(this.groupBox1);
            this.Box1MeasurementWizPg.Controls.Add(this.box1MeasurementHeader);
            this.Box1MeasurementWizPg.Controls.Add(this.lblBox1MeasureInstructions);
            this.Box1MeasurementWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Box1MeasurementWizPg.IsFinishPage = false;
            this.Box1MeasurementWizPg.Location = new System.Drawing.Point(0, 0);
            this.Box1MeasurementWizPg.Name = "Box1MeasurementWizPg";
            this.Box1MeasurementWizPg.Size = new System.Drawing.Size(790, 529);
            this.Box1MeasurementWizPg.TabIndex = 3;
            this.Box1MeasurementWizPg.ShowFromBack += new System.EventHandler(this.Box1MeasurementWizPg_ShowFromBack);
            this.Box1MeasurementWizPg.ShowFromNext += new System.EventHandler(this.Box1MeasurementWizPg_ShowFromNext);
            // 
            // lblBox1MeasureStatus
            // 
            this.lblBox1MeasureStatus.AutoSize = true;
            this.lblBox1MeasureStatus.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBox1MeasureStatus.Location = new System.Drawing.Point(16, 456);
            this.lblBox1MeasureStatus.Name = "lblBox1MeasureStatus";
            this.lblBox1MeasureStatus.Size = new System.Drawing.Size(376, 38);
            this.lblBox1MeasureStatus.TabIndex = 5;
            this.lblBox1MeasureStatus.Text = "Waiting to receive box dimensions from the Tunnel.\r\n\r\n";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.box1MeasureProgressBar);
            this.groupBox1.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox1.Location = new System.Drawing.Point(12, 290);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(704, 100);
            this.groupBox1.TabIndex = 4;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Dimension Measurement Progress";
            // 
            // box1MeasureProgressBar
            // 
            this.box1MeasureProgressBar.Location = new System.Drawing.Point(35, 33);
            this.box1MeasureProgressBar.Name = "box1MeasureProgressBar";
            this.box1MeasureProgressBar.Size = new System.Drawing.Size(631, 51);
            this.box1MeasureProgressBar.TabIndex = 0;
            // 
            // box1MeasurementHeader
            // 
            this.box1MeasurementHeader.BackColor = System.Drawing.SystemColors.Control;
            this.box1MeasurementHeader.CausesValidation = false;
            this.box1MeasurementHeader.Description = "AV6010 measures and reports dimensions of calibration box #1.";
            this.box1MeasurementHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.box1MeasurementHeader.Image = ((System.Drawing.Image)(resources.GetObject("box1MeasurementHeader.Image")));
            this.box1MeasurementHeader.Location = new System.Drawing.Point(0, 0);
            this.box1MeasurementHeader.Name = "box1MeasurementHeader";
            this.box1MeasurementHeader.Size = new System.Drawing.Size(790, 64);
            this.box1MeasurementHeader.TabIndex = 3;
            this.box1MeasurementHeader.Title = "Box #1 Measured Dimensions";
            // 
            // lblBox1MeasureInstructions
            // 
            this.lblBox1MeasureInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBox1MeasureInstructions.Location = new System.Drawing.Point(12, 85);
            this.lblBox1MeasureInstructions.Name = "lblBox1MeasureInstructions";
            this.lblBox1MeasureInstructions.Size = new System.Drawing.Size(704, 181);
            this.lblBox1MeasureInstructions.TabIndex = 2;
            this.lblBox1MeasureInstructions.Text = "Instructions";
            // 
            // DimensioningCalibrationWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(790, 577);
            this.Controls.Add(this.wizard1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MinimizeBox = false;
            this.Name = "DimensioningCalibrationWizard";
            this.Text = "Package Dimensioning Calibration Wizard";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.DimensioningCalibrationWizard_FormClosed);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DimensioningCalibrationWizard_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.wizard1.ResumeLayout(false);
            this.Box1SizeWizPg.ResumeLayout(false);
            this.box1SizeGroupBox.ResumeLayout(false);
            this.box1SizeGroupBox.PerformLayout();
            this.StartWizPg.ResumeLayout(false);
            this.FinishWizPg.ResumeLayout(false);
            this.infoContainer1.ResumeLayout(false);
            this.infoContainer1.PerformLayout();
            this.SummaryWizPg.ResumeLayout(false);
            this.Box2MeasurementWizPg.ResumeLayout(false);
            this.Box2MeasurementWizPg.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.Box2SizeWizPg.ResumeLayout(false);
            this.box2SizeGroupBox.ResumeLayout(false);
            this.box2SizeGroupBox.PerformLayout();
            this.Box1MeasurementWizPg.ResumeLayout(false);
            this.Box1MeasurementWizPg.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }



        //Delegate for the .NET style closing event with argument to provide additional information to downstream event observers.
        public delegate void WizardClosedEventHandler(object sender, WizardFormClosedEventArgs e);
        public event WizardClosedEventHandler WizardClosed;

        private AV6010Install m_hMainForm  = null;
        private Tunnel        m_hTunnel    = null;

        private AV6010Install MainForm {
            get {
                return m_hMainForm;
            }
        }

        // Specifies the units of the user input dimensions: English or SI. This is established at construct time.
        private string        m_strUnitsText = "inches";

        /// <summary>
        /// Class constructor.
        /// </summary>
        /// <param name="hMainForm">A reference to AV6010install main form.</param>
        /// <param name="hTunnel">A reference to the current AV6010 tunnel object instantiated by the main form.</param>
        public DimensioningCalibrationWizard(AV6010Install hMainForm, Tunnel hTunnel) {
            m_hMainForm = hMainForm;
            m_hTunnel = hTunnel;

            InitializeComponent();

            // wizard cancel method
            this.wizard1.CloseFromCancel += new System.ComponentModel.CancelEventHandler(wizard1_CloseFromCancel);

            // wizard finished method
            this.wizard1.CloseFromFinished += new Gui.Wizard.Wizard.FinishedEventHandler(wizard1_CloseFromFinished);

            // Assign the current system correction factors which are used initialize the input fields.
            this.m_OriginalSystemCorrectionFactors.DPIFactor = m_hTunnel.getConveyor.DimensioningDPIScaleFactor;
            this.m_OriginalSystemCorrectionFactors.LPIFactor = m_hTunnel.getConveyor.TachometerScaleFactor;
            this.m_OriginalSystemCorrectionFactors.RangerZPose = this.ConvertSystemUnitsToDimUnits(m_hTunnel.getRanger.getDevicePose().m_dZ);
            this.m_WizComputedCorrectionFactors = this.m_OriginalSystemCorrectionFactors;

            /// Provide some plausible range limits for user data entry.
            this.m_MaximumBoxUserDimensions.LengthInUserUnits = 72;
            this.m_MaximumBoxUserDimensions.WidthInUserUnits = 36;
            this.m_MaximumBoxUserDimensions.HeightInUserUnits = 36;
            this.m_MinimumBoxUserDimensions.LengthInUserUnits = 1;
            this.m_MinimumBoxUserDimensions.WidthInUserUnits = 1;
            this.m_MinimumBoxUserDimensions.HeightInUserUnits = 0.5;

            // Convert the range limits to metric if target dimensioning system is metric.
            if (!m_hTunnel.getConveyor.IsDimensioningModeInches) {
                this.m_MaximumBoxUserDimensions.LengthInUserUnits *= 2.54;
                this.m_MaximumBoxUserDimensions.WidthInUserUnits *= 2.54;
                this.m_MaximumBoxUserDimensions.HeightInUserUnits *= 2.54;
                this.m_MinimumBoxUserDimensions.LengthInUserUnits *= 2.54;
                this.m_MinimumBoxUserDimensions.WidthInUserUnits *= 2.54;
                this.m_MinimumBoxUserDimensions.HeightInUserUnits *= 2.54;
            }

            // Provide some plausible initial values for the user provided package dimensions.
            // Dimensions are in either English (inches) or SI (cm) units.
            this.m_Box1UserDimensions.LengthInUserUnits = 10;
            this.m_Box1UserDimensions.WidthInUserUnits = 8;
            this.m_Box1UserDimensions.HeightInUserUnits = 3;
            this.m_Box2UserDimensions.LengthInUserUnits = 24;
            this.m_Box2UserDimensions.WidthInUserUnits = 12;
            this.m_Box2UserDimensions.HeightInUserUnits = 16;

            // Convert the initial(default) package dimensions to metric if target dimensioning system is metric.
            if (!m_hTunnel.getConveyor.IsDimensioningModeInches) {
                this.m_Box1UserDimensions.LengthInUserUnits *= 2.54;
                this.m_Box1UserDimensions.WidthInUserUnits *= 2.54;
                this.m_Box1UserDimensions.HeightInUserUnits *= 2.54;
                this.m_Box2UserDimensions.LengthInUserUnits *= 2.54;
                this.m_Box2UserDimensions.WidthInUserUnits *= 2.54;
                this.m_Box2UserDimensions.HeightInUserUnits *= 2.54;
            }

            // convert the max change of ranger initial pose from English/metric dim outputs to SI.
            m_dRangerZFactorMaxChangeInUserUnits = m_dScaleFactorMaxRatioChange * 
                (m_hTunnel.getConveyor.IsDimensioningModeInches ? 1.0 : 2.54);

            // Set the text to be use in the wizard to reflect target dimensioning system units.
            m_strUnitsText = (m_hTunnel.getConveyor.IsDimensioningModeInches ? "inches" : "cm");

            this.box1SizeGroupBox.Text = "Calibration Box Size (" + m_strUnitsText + ")";
            this.box2SizeGroupBox.Text = "Calibration Box Size (" + m_strUnitsText + ")";

            // Setup information on the wizard display.
            lblBox1SizeInstructions.Text = "Instructions: ";
            lblBox1SizeInstructions.Text += Environment.NewLine;
            lblBox1SizeInstructions.Text += "1) Enter dimensions of calibration box #1.";
            lblBox1SizeInstructions.Text += Environment.NewLine;
            lblBox1SizeInstructions.Text += "2) Then select 'Next'.";

            lblBox1SizeInstructions.Text += Environment.NewLine;
            lblBox1SizeInstructions.Text += Environment.NewLine;
            lblBox1SizeInstructions.Text += "Notes: ";
            lblBox1SizeInstructions.Text += Environment.NewLine;
            lblBox1SizeInstructions.Text += "1) Length is the along the conveyor dimension.";
            lblBox1SizeInstructions.Text += Environment.NewLine;
            lblBox1SizeInstructions.Text += "2) Width is the across the conveyor dimension.";
            lblBox1SizeInstructions.Text += Environment.NewLine;
            lblBox1SizeInstructions.Text += "3) Length must always be greater than width.";

            lblBox1MeasureInstructions.Text = "Instructions: ";
            lblBox1MeasureInstructions.Text += Environment.NewLine;
            lblBox1MeasureInstructions.Text += "1) Turn on conveyor.";
            lblBox1MeasureInstructions.Text += Environment.NewLine;
            lblBox1MeasureInstructions.Text += "2) Place box on conveyor in proper orientation.";
            lblBox1MeasureInstructions.Text += Environment.NewLine;
            lblBox1MeasureInstructions.Text += "3) Wait for 'Package Dimension Message Received' message.";
            lblBox1MeasureInstructions.Text += Environment.NewLine;
            lblBox1MeasureInstructions.Text += Environment.NewLine;
            lblBox1MeasureInstructions.Text += "For best results place the box on conveyor to the right of center.";

            lblBox2SizeInstructions.Text = "Instructions: ";
            lblBox2SizeInstructions.Text += Environment.NewLine;
            lblBox2SizeInstructions.Text += "1) Enter dimensions of calibration box #2.";
            lblBox2SizeInstructions.Text += Environment.NewLine;
            lblBox2SizeInstructions.Text += "2) Then select 'Next'.";

            lblBox2SizeInstructions.Text += Environment.NewLine;
            lblBox2SizeInstructions.Text += Environment.NewLine;
            lblBox2SizeInstructions.Text += "Notes: ";
            lblBox2SizeInstructions.Text += Environment.NewLine;
            lblBox2SizeInstructions.Text += "1) Length is the along the conveyor dimension.";
            lblBox2SizeInstructions.Text += Environment.NewLine;
            lblBox2SizeInstructions.Text += "2) Width is the across the conveyor dimension.";
            lblBox2SizeInstructions.Text += Environment.NewLine;
            lblBox2SizeInstructions.Text += "3) Length must always be greater than width.";

            lblBox2MeasureInstructions.Text = "Instructions: ";
            lblBox2MeasureInstructions.Text += Environment.NewLine;
            lblBox2MeasureInstructions.Text += "1) Turn on conveyor.";
            lblBox2MeasureInstructions.Text += Environment.NewLine;
            lblBox2MeasureInstructions.Text += "2) Place box on conveyor in proper orientation.";
            lblBox2MeasureInstructions.Text += Environment.NewLine;
            lblBox2MeasureInstructions.Text += "3) Wait for 'Package Dimension Message Received' message.";
            lblBox2MeasureInstructions.Text += Environment.NewLine;
            lblBox2MeasureInstructions.Text += Environment.NewLine;
            lblBox2MeasureInstructions.Text += "For best results place the box on conveyor to the left of center.";

            this.infoPage1.PageText = "This wizard enables you to setup your system for accurate dimensioning using precision calibration boxes.";
            this.infoPage1.PageText += Environment.NewLine;
            this.infoPage1.PageText += "Two different boxes of precisely known size are required.";
            this.infoPage1.PageText += Environment.NewLine;
            this.infoPage1.PageText += "Each box must have a barcode that matches the ZALDETIA specifed format.";
            this.infoPage1.PageText += Environment.NewLine;
            this.infoPage1.PageText += "The long side of each box must be positioned along the direction of conveyor travel.";

            this.lblFinishPgInstructions.Text = "'Finish' button will save calibration results in Tunnel and update camera(s)." + Environment.NewLine + Environment.NewLine;
            this.lblFinishPgInstructions.Text += "'Cancel' button will discard dimension system calibration changes.";
        }

        /// <summary>
        ///  Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True when managed resources should be disposed.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }

            this.wizard1.CloseFromCancel -= new System.ComponentModel.CancelEventHandler(wizard1_CloseFromCancel);
            this.wizard1.CloseFromFinished -= new Gui.Wizard.Wizard.FinishedEventHandler(wizard1_CloseFromFinished);

            base.Dispose(disposing);
        }

        /// <summary>
        /// The wizard form Load-In event handler.
        /// </summary>
        private void wizard1_Load(object sender, System.EventArgs e) {
            // Show the main form center screen.
            CenterToScreen();
        }

        private bool m_bWizardClosedFromFinished = false;

        private void wizard1_CloseFromFinished(object sender, System.EventArgs e) {
            m_bWizardClosedFromFinished = true;
        }

        /// <summary>
        /// Event handler when user clicks the on the Cancel button for the wizard.
        /// </summary>
        private void wizard1_CloseFromCancel(object sender, System.ComponentModel.CancelEventArgs e) {
            Gui.Wizard.Wizard hWizard = sender as Gui.Wizard.Wizard;

            if ((hWizard != null) && (m_packageDimMsgListener != null) &&
                ((hWizard.Page == Box1MeasurementWizPg) || (hWizard.Page == Box2MeasurementWizPg)) ) {
                e.Cancel = true;
                m_packageDimMsgListener.CancelAsync(asyncOperationTaskID);
                return;
            }

            m_bWizardClosedFromFinished = false;
        }

        private void DimensioningCalibrationWizard_FormClosing(object sender, FormClosingEventArgs e) {
            Gui.Wizard.Wizard hWizard = this.wizard1;

            if ((hWizard != null) && (m_packageDimMsgListener != null) &&
                ((hWizard.Page == Box1MeasurementWizPg) || (hWizard.Page == Box2MeasurementWizPg))) {
                e.Cancel = true;
            }
        }

        private void DimensioningCalibrationWizard_FormClosed(object sender, FormClosedEventArgs e) {
            if (null != WizardClosed) {
                WizardFormClosedEventArgs eventArgs = new WizardFormClosedEventArgs();
                eventArgs.m_bWizardFinished = this.m_bWizardClosedFromFinished;
                WizardClosed(this, eventArgs);
            }
        }

        private double ConvertDimUnitsToSystemUnits(double dimensionSysValue) {
            double retVal = dimensionSysValue;
            if (this.m_hTunnel.getConveyor.IsDimensioningModeInches != this.m_hTunnel.UseEnglishUnits) {
                if (m_hTunnel.getConveyor.IsDimensioningModeInches) {
                    // dimensioning mode is english, but the tunnel is set metric.
                    retVal = (dimensionSysValue * 2.54);    // convert Dim inches to tunnel cm.
                }
                else {
                    // dimensioning mode is metric, but the tunnel is set english. 
                    retVal = (dimensionSysValue / 2.54);    // convert Dim cm to tunnel inches.
                }
            }

            return retVal;
        }

        private double ConvertSystemUnitsToDimUnits(double tunnelSystemValue) {
            double retVal = tunnelSystemValue;
            if (this.m_hTunnel.getConveyor.IsDimensioningModeInches != this.m_hTunnel.UseEnglishUnits) {
                if (m_hTunnel.getConveyor.IsDimensioningModeInches) {
                    // dimensioning mode is english, but the tunnel is set metric.
                    retVal = (tunnelSystemValue / 2.54);    // convert tunnel cm to Dim inches.
                }
                else {
                    // dimensioning mode is metric, but the tunnel is set english. 
                    retVal = (tunnelSystemValue * 2.54);    // convert tunnel inches to Dim cm.
                }
            }

            return retVal;
        }

        /// <summary>
        ///  Callback method for when the package dimension message has been received
        ///  or some error has occured, communications went down, or task terminated.
        /// </summary>
        /// <param name="sender">Sending object.</param>
        /// <param name="arg">Event completion status.</param>
        private void RcvPkgDimMsgCompleted(object sender, PkgDimResultsListener.PkgDimensionResultsListener.RcvPkgDimResultsMsgCompleteEventArgs arg) {
            if (arg.Cancelled || ( arg.Status != 0) ) {
                if (!this.m_packageDimMsgListener.RcvPkgDimResultsMsgSuccess) {
                    // There is a serious problem getting the results from the tunnel
                    // about the last run of dimensioning parameters computation.

                    string errMsg = "Error." +
                        "  Unable to receive package dimension result message." + Environment.NewLine
                        + Environment.NewLine;

                    string strMsg = string.Empty;
                    while (!this.m_packageDimMsgListener.RcvPkgDimResultsMsgSuccess) {
                        m_packageDimMsgListener.GetErrorStatus(out strMsg);
                        errMsg += strMsg;
                        errMsg += Environment.NewLine;
                    }

                    AV6010Install.AV6010_ErrorMessageBox(errMsg);
                }
                else if (arg.Status != 0) {     // timeout was reached.
                    AV6010Install.AV6010_ErrorMessageBox("Unable to receive package dimension result message." +
                        Environment.NewLine +
                        arg.CompletionMessage);
                }

                this.wizard1.Back();
                return;
            }

            // If reached this far, the package dimension message was successfully 
            // received from the Tunnel.

            if (wizard1.Page == Box1MeasurementWizPg) {
                // save this result
                m_Box1DimensionResults.LengthInUserUnits = m_packageDimMsgListener.m_PkgDimensionResults.m_dPkgLengthInUserUnits;
                m_Box1DimensionResults.WidthInUserUnits = m_packageDimMsgListener.m_PkgDimensionResults.m_dPkgWidthInUserUnits;
                m_Box1DimensionResults.HeightInUserUnits = m_packageDimMsgListener.m_PkgDimensionResults.m_dPkgHeightInUserUnits;
            }
            else {
                // save this result
                m_Box2DimensionResults.LengthInUserUnits = m_packageDimMsgListener.m_PkgDimensionResults.m_dPkgLengthInUserUnits;
                m_Box2DimensionResults.WidthInUserUnits = m_packageDimMsgListener.m_PkgDimensionResults.m_dPkgWidthInUserUnits;
                m_Box2DimensionResults.HeightInUserUnits = m_packageDimMsgListener.m_PkgDimensionResults.m_dPkgHeightInUserUnits;
            }

            // Go to next wizard page.
            wizard1.Next();
        }

        /// <summary>
        /// Callback to monitor progress of the package dimensioning message listener.
        /// </summary>
        /// <param name="arg">Progress message and updated progress value.</param>
        private void RcvPkgDimMsgProgressChange(PkgDimResultsListener.PkgDimensionResultsListener.PkgDimResultsMsgProgressEventArgs arg) {
            if (wizard1.Page == Box1MeasurementWizPg) {
                lblBox1MeasureStatus.Text = arg.ProgressMessage;
                int newProgressValue = arg.ProgressPercentage;
                if (newProgressValue > box1MeasureProgressBar.Maximum)
                {
                    newProgressValue = box1MeasureProgressBar.Maximum;
                }
                if (newProgressValue < box1MeasureProgressBar.Minimum)
                {
                    newProgressValue = box1MeasureProgressBar.Minimum;
                }
                box1MeasureProgressBar.Value = newProgressValue;
            }
            else if (wizard1.Page == Box2MeasurementWizPg) {
                lblBox2MeasureStatus.Text = arg.ProgressMessage;
                int newProgressValue = arg.ProgressPercentage;
                if (newProgressValue > box2MeasureProgressBar.Maximum)
                {
                    newProgressValue = box2MeasureProgressBar.Maximum;
                }
                if (newProgressValue < box2MeasureProgressBar.Minimum)
                {
                    newProgressValue = box2MeasureProgressBar.Minimum;
                }
                box2MeasureProgressBar.Value = newProgressValue;
            }
        }

        /// <summary>
        /// Setup and launch the async task handling waiting to receiving the package dimension message.
        /// </summary>
        /// <param name="currentPage">The wizard page currently shown.</param>
        private void SetupAsyncPkgDimensionListener(Gui.Wizard.WizardPage currentPage) {
            // disable the 'Next' and 'Back' buttons on the wizard.
            this.wizard1.NextEnabled = false;
            this.wizard1.BackEnabled = false;

            // set initial status message
            if (currentPage == Box1MeasurementWizPg) {
                lblBox1MeasureStatus.Text = "Preparing to receive package dimension message.";
                box1MeasureProgressBar.Value = 0;
            }
            else {
                lblBox2MeasureStatus.Text = "Preparing to receive package dimension message.";
                box2MeasureProgressBar.Value = 0;
            }

            // Allocate async task handler for the package dimension message.
            PkgDimResultsListener.PkgDimensionResultsListener.RcvPkgDimMsgInputParams inputParams =
                default(PkgDimResultsListener.PkgDimensionResultsListener.RcvPkgDimMsgInputParams);
            inputParams.m_hTunnel = m_hTunnel;
            inputParams.m_nReceiveMsgTimeoutInMSec = m_dRcvPkgDimMsgTimeoutInMSec;
            this.m_packageDimMsgListener = new PkgDimResultsListener.PkgDimensionResultsListener(inputParams);

            // Register for status update events from the listener.
            this.m_packageDimMsgListener.RcvPkgDimResultsMsgCompleted +=
                new PkgDimResultsListener.PkgDimensionResultsListener.RcvPkgDimResultsMsgCompletedEventHandler(this.RcvPkgDimMsgCompleted);

            this.m_packageDimMsgListener.PkgDimResultsMsgProgressChangeEvent +=
                new PkgDimResultsListener.PkgDimensionResultsListener.PkgDimResultsMsgProgressChangeEventHandler(this.RcvPkgDimMsgProgressChange);

            // Start task for waiting for package dimension results.
            asyncOperationTaskID = Guid.NewGuid();
            this.m_packageDimMsgListener.ReceivePkgDimResultsMsgAsync(asyncOperationTaskID);
        }

        private Guid asyncOperationTaskID;

        private PkgDimResultsListener.PkgDimensionResultsListener m_packageDimMsgListener
            = null;

        //
        // package dimension test data for calibration process.
        //
        private readonly double m_dRangerZFactorMaxChangeInUserUnits;   // max changes are setup at construct-time to be different for
                                                                        // english and metric dimensioning system.

        // PkgDimensions is used for both the measured results and the user entered data.
        private PkgDimensions m_Box1DimensionResults;    // Computed Box #1 package dimension results
        private PkgDimensions m_Box2DimensionResults;    // Computed Box #2 package dimension results
        private PkgDimensions m_Box1UserDimensions;      // User entered Box #1 package dimension results.
        private PkgDimensions m_Box2UserDimensions;      // User entered Box #2 package dimension results.
        private PkgDimensions m_MaximumBoxUserDimensions;
        private PkgDimensions m_MinimumBoxUserDimensions;

        // correction factors, pixel-to-distance DPI, encoder-to-distance LPI, and ranger offset height
        private DimensionSystemCorrectionFactors m_Box1CorrectionFactors;            // Box#1 correction factor
        private DimensionSystemCorrectionFactors m_Box2CorrectionFactors;            // Box#2 correction factor
        private readonly DimensionSystemCorrectionFactors m_OriginalSystemCorrectionFactors;  // Original system correction factors
        private DimensionSystemCorrectionFactors m_WizComputedCorrectionFactors;     // Wizard computed correction factor average of Box#1 and Box#2 correction factors

        /// <summary>
        /// Used to validate the user input box dimensional data, and update error provider 
        /// status if data input is invalid.
        /// </summary>
        /// <param name="txtBoxControl">Reference to the text box control being validated.</param>
        /// <param name="minVal">Allowable minimum input range.</param>
        /// <param name="maxVal">Allowable maximum input range.</param>
        /// <param name="boxSizeValue">Local variable for validated input value to be returned. 
        /// This value is only assigned if the data is in the valid input range and in proper numerical format.</param>
        /// <returns>True means validation error, otherwise ok and false return.</returns>
        private bool validateBoxSizeData(Control txtBoxControl, double minVal, double maxVal, ref double boxSizeValue) {
            bool bValidateErr = true;

            try {
                double inputValue = Convert.ToDouble(txtBoxControl.Text.Trim());
                if ((inputValue >= minVal) && (inputValue <= maxVal)) {
                    boxSizeValue = inputValue;   // return number if valid.
                    bValidateErr = false;
                }
                else {
                    errorProvider1.SetError(txtBoxControl, "Outside valid range.");
                }
            }
            catch {
                errorProvider1.SetError(txtBoxControl, "Invalid numerical format.");
            }

            return bValidateErr;
        }

        /// <summary>
        /// Computes the correction factors from the user entered and the measured box dimensions.
        /// </summary>
        /// <param name="userDimensions">User entered box dimensions.</param>
        /// <param name="measuredDimensions">Box dimensions measured by the tunnel.</param>
        /// <param name="correctionFactor">Computed correction factors.</param>
        /// <returns>Bit flags of out of tolerance factors: 0x1 DPI, 0x2 LPI, 0x4 height.</returns>
        private int ComputeDimensionScaleFactors(PkgDimensions userDimensions,
            PkgDimensions measuredDimensions,
            out DimensionSystemCorrectionFactors correctionFactor) {
            int nOutOfToleranceFlags = 0;

            correctionFactor = this.m_OriginalSystemCorrectionFactors;  // initialize to prevent compiler errors.

            try {
                correctionFactor.DPIFactor = this.m_OriginalSystemCorrectionFactors.DPIFactor +
                    (1 - userDimensions.WidthInUserUnits / measuredDimensions.WidthInUserUnits);

                correctionFactor.LPIFactor = this.m_OriginalSystemCorrectionFactors.LPIFactor +
                    (1 - userDimensions.LengthInUserUnits / measuredDimensions.LengthInUserUnits);

                correctionFactor.RangerZPose = this.m_OriginalSystemCorrectionFactors.RangerZPose +
                    (userDimensions.HeightInUserUnits - measuredDimensions.HeightInUserUnits);

                // status error returns if DPI, LPI, or ZOffset factors is out of expected range.
                nOutOfToleranceFlags |= (Math.Abs(correctionFactor.DPIFactor - this.m_OriginalSystemCorrectionFactors.DPIFactor)
                    > m_dScaleFactorMaxRatioChange) ? 0x1 : 0;
                nOutOfToleranceFlags |= (Math.Abs(correctionFactor.LPIFactor - this.m_OriginalSystemCorrectionFactors.LPIFactor)
                    > m_dScaleFactorMaxRatioChange) ? 0x2 : 0;
                nOutOfToleranceFlags |= (Math.Abs(correctionFactor.RangerZPose - this.m_OriginalSystemCorrectionFactors.RangerZPose)
                    > m_dRangerZFactorMaxChangeInUserUnits) ? 0x4 : 0;
            }
            catch {
                nOutOfToleranceFlags = 0x07;
            }
            
            return nOutOfToleranceFlags;
        }

        private string CreateScaleFactorsWarningMessage(int nFactorsStatus) {
            string strWarningMessage = string.Empty;
            if (nFactorsStatus != 0) {
                strWarningMessage = "  Warning. The following factors are out of tolerance: ";
                if ((nFactorsStatus & 0x01) == 0x01) {
                    strWarningMessage += "DPI";
                    if ((nFactorsStatus & 0x06) != 0) {
                        strWarningMessage += ", ";
                    }
                    else {
                        strWarningMessage += ".";
                    }
                }

                if ((nFactorsStatus & 0x02) == 0x02) {
                    strWarningMessage += "LPI";
                    if ((nFactorsStatus & 0x04) == 0x04) {
                        strWarningMessage += ", ";
                    }
                    else {
                        strWarningMessage += ".";
                    }
                }

                if ((nFactorsStatus & 0x04) == 0x04) {
                    strWarningMessage += "Height.";
                }
            }

            return strWarningMessage;
        }

        // Utility struct type used to pass a group of parameters that have interrelationship
        // as a pkgDimensions record. Fields are public to reduce the need for get/set methods.
        private struct PkgDimensions {
            public double LengthInUserUnits;
            public double WidthInUserUnits;
            public double HeightInUserUnits;

            public override string ToString() {
                return
                    string.Format(
                        "Dimensions: L={0:F2}, W={1:F2}, H={2:F2} ",
                        LengthInUserUnits, WidthInUserUnits, HeightInUserUnits);
            }
        }

        // Utility struct type used to pass a group of parameters that have interrelationship
        // as a set of correction output data fields. Fields are public to reduce the need for get/set methods.
        private struct DimensionSystemCorrectionFactors {
            public double DPIFactor;
            public double LPIFactor;
            public double RangerZPose;

            public override string ToString() {
                return
                    string.Format(
                        "Correction Factors: DPI={0:F4}, LPI={1:F4}, Height={2:F2} ",
                        DPIFactor, LPIFactor, RangerZPose);
            }
        }

        /// <summary>
        /// Event handler function for event fired when user exits with the 'Next' button on Box#1 Dimension Sizing page.
        /// </summary>
        private void Box1SizeWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e) {
            // First clear any preexisting error messages.
            errorProvider1.Clear();

            // Get the dimension of calibration box #1.
            bool bValidateErr = false;
            bValidateErr |= validateBoxSizeData(txtCalibBox1Length,
                m_MinimumBoxUserDimensions.LengthInUserUnits, m_MaximumBoxUserDimensions.LengthInUserUnits, ref m_Box1UserDimensions.LengthInUserUnits);
            bValidateErr |= validateBoxSizeData(txtCalibBox1Width,
                m_MinimumBoxUserDimensions.WidthInUserUnits, m_MaximumBoxUserDimensions.WidthInUserUnits, ref m_Box1UserDimensions.WidthInUserUnits);
            bValidateErr |= validateBoxSizeData(txtCalibBox1Height,
                m_MinimumBoxUserDimensions.HeightInUserUnits, m_MaximumBoxUserDimensions.HeightInUserUnits, ref m_Box1UserDimensions.HeightInUserUnits);

            // If there is an error on this page, stay on the current wizard page.
            if (bValidateErr == true) {
                e.Page = this.wizard1.Page;
            }
        }

        /// <summary>
        /// Event handler function for event fired to update user interface display when the page is shown 
        /// after user clicks on 'Next' button.
        /// </summary>
        private void Box1SizeWizPg_ShowFromNext(object sender, System.EventArgs e) {
            // Fill in the user data entry fields with the stored dimension values from dimensions #1 box.
            this.txtCalibBox1Length.Text = this.m_Box1UserDimensions.LengthInUserUnits.ToString("0.00");
            this.txtCalibBox1Width.Text = this.m_Box1UserDimensions.WidthInUserUnits.ToString("0.00");
            this.txtCalibBox1Height.Text = this.m_Box1UserDimensions.HeightInUserUnits.ToString("0.00");
        }

        private void Box1MeasurementWizPg_ShowFromNext(object sender, EventArgs e) {
            // Setup and start the async task handling package dimension message.
            SetupAsyncPkgDimensionListener(wizard1.Page);
        }

        private void Box1MeasurementWizPg_ShowFromBack(object sender, EventArgs e) {
            // cancel this page if user clicks on back button
            this.wizard1.Back();
        }

        private void Box2SizeWizPg_ShowFromNext(object sender, EventArgs e) {
            // Fill in the user data entry fields with the stored dimension values from dimensions #2 box.
            this.txtCalibBox2Length.Text = this.m_Box2UserDimensions.LengthInUserUnits.ToString("0.00");
            this.txtCalibBox2Width.Text = this.m_Box2UserDimensions.WidthInUserUnits.ToString("0.00");
            this.txtCalibBox2Height.Text = this.m_Box2UserDimensions.HeightInUserUnits.ToString("0.00");
        }

        private void Box2SizeWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e) {
            // First clear any pre-existing error messages.
            errorProvider1.Clear();

            // Get the dimension of calibration box #2.
            bool bValidateErr = false;
            bValidateErr |= validateBoxSizeData(txtCalibBox2Length,
                m_MinimumBoxUserDimensions.LengthInUserUnits, m_MaximumBoxUserDimensions.LengthInUserUnits, ref m_Box2UserDimensions.LengthInUserUnits);
            bValidateErr |= validateBoxSizeData(txtCalibBox2Width,
                m_MinimumBoxUserDimensions.WidthInUserUnits, m_MaximumBoxUserDimensions.WidthInUserUnits, ref m_Box2UserDimensions.WidthInUserUnits);
            bValidateErr |= validateBoxSizeData(txtCalibBox2Height,
                m_MinimumBoxUserDimensions.HeightInUserUnits, m_MaximumBoxUserDimensions.HeightInUserUnits, ref m_Box2UserDimensions.HeightInUserUnits);

            // If there is an error on this page, stay on the current wizard page.
            if (bValidateErr == true) {
                e.Page = this.wizard1.Page;
            }
        }

        private void Box2MeasurementWizPg_ShowFromBack(object sender, EventArgs e) {
            this.wizard1.Back();
        }

        private void Box2MeasurementWizPg_ShowFromNext(object sender, EventArgs e) {
            // Setup and start the async task handling package dimension message.           
            SetupAsyncPkgDimensionListener(wizard1.Page);
        }

        private void SummaryWizPg_ShowFromNext(object sender, EventArgs e) {
            string strSummaryInfoMessage = string.Empty;
            int nScaleFactorsStatus = 0;

            lblSummaryInfo.Text = "Summary Information: " + Environment.NewLine + Environment.NewLine;

            // Report the current (i.e. original) correction factors.
            strSummaryInfoMessage = "Current " + this.m_OriginalSystemCorrectionFactors.ToString() + m_strUnitsText;
            lblSummaryInfo.Text += strSummaryInfoMessage;
            lblSummaryInfo.Text += Environment.NewLine;
            lblSummaryInfo.Text += Environment.NewLine;

            //
            // Compute and report Box #1 dimension status and computed results and correction factors.
            //
            nScaleFactorsStatus = ComputeDimensionScaleFactors(m_Box1UserDimensions, m_Box1DimensionResults, out m_Box1CorrectionFactors);

            lblSummaryInfo.Text += "Box #1 Results:";
            lblSummaryInfo.Text += Environment.NewLine;

            strSummaryInfoMessage = "  Measured " + m_Box1DimensionResults.ToString() + m_strUnitsText;
            lblSummaryInfo.Text += strSummaryInfoMessage;
            lblSummaryInfo.Text += Environment.NewLine;

            strSummaryInfoMessage = "  Correction " + m_Box1CorrectionFactors.ToString() + m_strUnitsText;
            lblSummaryInfo.Text += strSummaryInfoMessage;
            if (nScaleFactorsStatus != 0) {
                lblSummaryInfo.Text += Environment.NewLine;
                lblSummaryInfo.Text += CreateScaleFactorsWarningMessage(nScaleFactorsStatus);
            }
            lblSummaryInfo.Text += Environment.NewLine;
            lblSummaryInfo.Text += Environment.NewLine;

            //
            // Compute and report Box #2 dimension status and computed results and correction factors.
            //
            nScaleFactorsStatus = ComputeDimensionScaleFactors(m_Box2UserDimensions, m_Box2DimensionResults, out m_Box2CorrectionFactors);

            lblSummaryInfo.Text += "Box #2 Results:";
            lblSummaryInfo.Text += Environment.NewLine;

            strSummaryInfoMessage = "  Measured " + m_Box2DimensionResults.ToString() + m_strUnitsText;
            lblSummaryInfo.Text += strSummaryInfoMessage;
            lblSummaryInfo.Text += Environment.NewLine;

            strSummaryInfoMessage = "  Correction " + m_Box2CorrectionFactors.ToString() + m_strUnitsText;
            lblSummaryInfo.Text += strSummaryInfoMessage;
            if (nScaleFactorsStatus != 0) {
                lblSummaryInfo.Text += Environment.NewLine;
                lblSummaryInfo.Text += CreateScaleFactorsWarningMessage(nScaleFactorsStatus);
            }
            lblSummaryInfo.Text += Environment.NewLine;
            lblSummaryInfo.Text += Environment.NewLine;

            //
            // Compute and report Average of Box #1 and Box #2 correction factors.
            //
            m_WizComputedCorrectionFactors.DPIFactor = (m_Box1CorrectionFactors.DPIFactor + m_Box2CorrectionFactors.DPIFactor) / 2;
            m_WizComputedCorrectionFactors.LPIFactor = (m_Box1CorrectionFactors.LPIFactor + m_Box2CorrectionFactors.LPIFactor) / 2;
            m_WizComputedCorrectionFactors.RangerZPose = (m_Box1CorrectionFactors.RangerZPose + m_Box2CorrectionFactors.RangerZPose) / 2;

            strSummaryInfoMessage = "Computed " + m_WizComputedCorrectionFactors.ToString() + m_strUnitsText;
            lblSummaryInfo.Text += strSummaryInfoMessage;
            lblSummaryInfo.Text += Environment.NewLine;
        }

        private void FinishWizPg_CloseFromNext(object sender, Gui.Wizard.PageEventArgs e) {
            // Apply wizard computed correction factors to the Tunnel system
            this.m_hTunnel.getConveyor.DimensioningDPIScaleFactor = m_WizComputedCorrectionFactors.DPIFactor;
            this.m_hTunnel.getConveyor.TachometerScaleFactor = m_WizComputedCorrectionFactors.LPIFactor;

            TunnelDevicePose tempPose = m_hTunnel.getRanger.getDevicePose();
            tempPose.m_dZ = this.ConvertDimUnitsToSystemUnits(m_WizComputedCorrectionFactors.RangerZPose);
            m_hTunnel.getRanger.updateDevicePose(tempPose);

            // Update status in Info page to show factors were assigned to tunnel system.        
            MainForm.addInfoMessage("Dimension system updated. " + m_WizComputedCorrectionFactors.ToString() + m_strUnitsText);

            // Store the computed results to tunnel memory
            Tunnel.SaveXMLParameterToTunnelCommand hCommand = new Tunnel.SaveXMLParameterToTunnelCommand(m_hTunnel);
            hCommand.Execute();
        }
    }
}
