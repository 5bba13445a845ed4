namespace ZALDETIA.AV6010.AutoCalibrateInstallWizard
{
    partial class AutoCalibrateWizard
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

            this.wizard1.CloseFromCancel -= new System.ComponentModel.CancelEventHandler(this.wizard1_CloseFromCancel);
            this.wizard1.CloseFromFinished -= new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);
            
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AutoCalibrateWizard));
            this.m_ctlImageDisplayTimer = new System.Windows.Forms.Timer(this.components);
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.m_ctlComputePoseTimer = new System.Windows.Forms.Timer(this.components);
            this.wizard1 = new Gui.Wizard.Wizard();
            this.AutoCalibSecondBoxPicturesWizPg = new Gui.Wizard.WizardPage();
            this.btnSecondBoxImagesPause = new System.Windows.Forms.Button();
            this.btnSecondBoxImagesPlay = new System.Windows.Forms.Button();
            this.ctlSecondBoxImageViewer = new AlreRen.ImageAnalyzerCtrl();
            this.secondBoxPicturesHeader = new Gui.Wizard.Header();
            this.secondBoxCaptureStatusWizPg = new Gui.Wizard.WizardPage();
            this.hdrTunnelDataSecondBoxCapturePg = new Gui.Wizard.Header();
            this.lblSecondBoxCaptureStatus = new System.Windows.Forms.Label();
            this.secondBoxCaptureProgressBar = new System.Windows.Forms.ProgressBar();
            this.SecondBoxWizPg = new Gui.Wizard.WizardPage();
            this.lblCalibBox2Units = new System.Windows.Forms.Label();
            this.txtCalibBox2Height = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.secondBoxHeader = new Gui.Wizard.Header();
            this.lblSecondBoxInstructions = new System.Windows.Forms.Label();
            this.AutoCalibFirstBoxPicturesWizPg = new Gui.Wizard.WizardPage();
            this.btnFirstBoxImagesPause = new System.Windows.Forms.Button();
            this.btnFirstBoxImagesPlay = new System.Windows.Forms.Button();
            this.ctlFirstBoxImageViewer = new AlreRen.ImageAnalyzerCtrl();
            this.firstBoxPicturesHeader = new Gui.Wizard.Header();
            this.boxCaptureStatusWizPg = new Gui.Wizard.WizardPage();
            this.hdrTunnelDataCaturePg = new Gui.Wizard.Header();
            this.captureProgressBar = new System.Windows.Forms.ProgressBar();
            this.lblStatus = new System.Windows.Forms.Label();
            this.FirstBoxWizPg = new Gui.Wizard.WizardPage();
            this.lblCalibBox1Units = new System.Windows.Forms.Label();
            this.txtCalibBox1Height = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.firstBoxHeader = new Gui.Wizard.Header();
            this.lblFirstBoxInstructions = new System.Windows.Forms.Label();
            this.AutoCalibStartWizPg = new Gui.Wizard.WizardPage();
            this.infoPage2 = new Gui.Wizard.InfoPage();
            this.AutoCalibSummaryWizPg = new Gui.Wizard.WizardPage();
            this.summaryTabCtrl = new System.Windows.Forms.TabControl();
            this.conveyorTabPage = new System.Windows.Forms.TabPage();
            this.summaryHeader = new Gui.Wizard.Header();
            this.AutoCalibFinishWizPg = new Gui.Wizard.WizardPage();
            this.infoContainer1 = new Gui.Wizard.InfoContainer();
            this.lblFinishPgInstructions = new System.Windows.Forms.Label();
            this.AutoCalibUserSummaryWizPg = new Gui.Wizard.WizardPage();
            this.userSummaryListView = new System.Windows.Forms.ListView();
            this.nameColHdr = new System.Windows.Forms.ColumnHeader();
            this.XOffsetColHdr = new System.Windows.Forms.ColumnHeader();
            this.zPoseColHdr = new System.Windows.Forms.ColumnHeader();
            this.readAngleColHdr = new System.Windows.Forms.ColumnHeader();
            this.lblTachResolution = new System.Windows.Forms.Label();
            this.lblAutoCalScore = new System.Windows.Forms.Label();
            this.userSummaryHeader = new Gui.Wizard.Header();
            this.lblPassStatus = new System.Windows.Forms.Label();
            this.computePoseWizPg = new Gui.Wizard.WizardPage();
            this.lblComputePoseInstructions = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.ctlProgressMsgRichTextBox = new System.Windows.Forms.RichTextBox();
            this.ctlProgressBar = new System.Windows.Forms.ProgressBar();
            this.computePoseHeader = new Gui.Wizard.Header();
            this.infoPage1 = new Gui.Wizard.InfoPage();
            this.lblPoseCalcFinished = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.wizard1.SuspendLayout();
            this.AutoCalibSecondBoxPicturesWizPg.SuspendLayout();
            this.secondBoxCaptureStatusWizPg.SuspendLayout();
            this.SecondBoxWizPg.SuspendLayout();
            this.AutoCalibFirstBoxPicturesWizPg.SuspendLayout();
            this.boxCaptureStatusWizPg.SuspendLayout();
            this.FirstBoxWizPg.SuspendLayout();
            this.AutoCalibStartWizPg.SuspendLayout();
            this.AutoCalibSummaryWizPg.SuspendLayout();
            this.summaryTabCtrl.SuspendLayout();
            this.AutoCalibFinishWizPg.SuspendLayout();
            this.infoContainer1.SuspendLayout();
            this.AutoCalibUserSummaryWizPg.SuspendLayout();
            this.computePoseWizPg.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_ctlImageDisplayTimer
            // 
            this.m_ctlImageDisplayTimer.Interval = 1500;
            this.m_ctlImageDisplayTimer.Tick += new System.EventHandler(this.m_ctlImageDisplayTimer_Tick);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;

            // 
            // m_ctlComputePoseTimer
            // 
            this.m_ctlComputePoseTimer.Interval = 5000;
            this.m_ctlComputePoseTimer.Tick += new System.EventHandler(this.m_ctlComputePoseTimer_Tick);
            
            // 
            // wizard1
            // 
            this.wizard1.Controls.Add(this.computePoseWizPg);
            this.wizard1.Controls.Add(this.AutoCalibSecondBoxPicturesWizPg);
            this.wizard1.Controls.Add(this.secondBoxCaptureStatusWizPg);
            this.wizard1.Controls.Add(this.SecondBoxWizPg);
            this.wizard1.Controls.Add(this.AutoCalibFirstBoxPicturesWizPg);
            this.wizard1.Controls.Add(this.boxCaptureStatusWizPg);
            this.wizard1.Controls.Add(this.FirstBoxWizPg);
            this.wizard1.Controls.Add(this.AutoCalibStartWizPg);
            this.wizard1.Controls.Add(this.AutoCalibSummaryWizPg);
            this.wizard1.Controls.Add(this.AutoCalibFinishWizPg);
            this.wizard1.Controls.Add(this.AutoCalibUserSummaryWizPg);
            this.wizard1.Controls.Add(this.infoPage1);
            this.wizard1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wizard1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wizard1.Location = new System.Drawing.Point(0, 0);
            this.wizard1.Name = "wizard1";
            this.wizard1.Pages.AddRange(new Gui.Wizard.WizardPage[] {
            this.AutoCalibStartWizPg,
            this.FirstBoxWizPg,
            this.boxCaptureStatusWizPg,
            this.AutoCalibFirstBoxPicturesWizPg,
            this.SecondBoxWizPg,
            this.secondBoxCaptureStatusWizPg,
            this.AutoCalibSecondBoxPicturesWizPg,
            this.computePoseWizPg,
            this.AutoCalibUserSummaryWizPg,
            this.AutoCalibFinishWizPg,
            this.AutoCalibSummaryWizPg});
            this.wizard1.Size = new System.Drawing.Size(894, 576);
            this.wizard1.TabIndex = 0;
            // 
            // AutoCalibSecondBoxPicturesWizPg
            // 
            this.AutoCalibSecondBoxPicturesWizPg.Controls.Add(this.btnSecondBoxImagesPause);
            this.AutoCalibSecondBoxPicturesWizPg.Controls.Add(this.btnSecondBoxImagesPlay);
            this.AutoCalibSecondBoxPicturesWizPg.Controls.Add(this.ctlSecondBoxImageViewer);
            this.AutoCalibSecondBoxPicturesWizPg.Controls.Add(this.secondBoxPicturesHeader);
            this.AutoCalibSecondBoxPicturesWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AutoCalibSecondBoxPicturesWizPg.IsFinishPage = false;
            this.AutoCalibSecondBoxPicturesWizPg.Location = new System.Drawing.Point(0, 0);
            this.AutoCalibSecondBoxPicturesWizPg.Name = "AutoCalibSecondBoxPicturesWizPg";
            this.AutoCalibSecondBoxPicturesWizPg.Size = new System.Drawing.Size(894, 528);
            this.AutoCalibSecondBoxPicturesWizPg.TabIndex = 8;
            this.AutoCalibSecondBoxPicturesWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.AutoCalibSecondBoxPicturesWizPg_CloseFromNext);
            this.AutoCalibSecondBoxPicturesWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.AutoCalibSecondBoxPicturesWizPg_CloseFromBack);
            this.AutoCalibSecondBoxPicturesWizPg.ShowFromBack += new System.EventHandler(this.AutoCalibSecondBoxPicturesWizPg_ShowFromBack);
            this.AutoCalibSecondBoxPicturesWizPg.ShowFromNext += new System.EventHandler(this.AutoCalibSecondBoxPicturesWizPg_ShowFromNext);
            // 
            // btnSecondBoxImagesPause
            // 
            this.btnSecondBoxImagesPause.Location = new System.Drawing.Point(628, 218);
            this.btnSecondBoxImagesPause.Name = "btnSecondBoxImagesPause";
            this.btnSecondBoxImagesPause.Size = new System.Drawing.Size(108, 55);
            this.btnSecondBoxImagesPause.TabIndex = 24;
            this.btnSecondBoxImagesPause.Text = "Pause";
            this.btnSecondBoxImagesPause.UseVisualStyleBackColor = true;
            this.btnSecondBoxImagesPause.Click += new System.EventHandler(this.btnSecondBoxImagesPause_Click);
            // 
            // btnSecondBoxImagesPlay
            // 
            this.btnSecondBoxImagesPlay.Location = new System.Drawing.Point(628, 311);
            this.btnSecondBoxImagesPlay.Name = "btnSecondBoxImagesPlay";
            this.btnSecondBoxImagesPlay.Size = new System.Drawing.Size(108, 55);
            this.btnSecondBoxImagesPlay.TabIndex = 23;
            this.btnSecondBoxImagesPlay.Text = "Resume";
            this.btnSecondBoxImagesPlay.UseVisualStyleBackColor = true;
            this.btnSecondBoxImagesPlay.Click += new System.EventHandler(this.btnSecondBoxImagesPlay_Click);
            // 
            // ctlSecondBoxImageViewer
            // 
            this.ctlSecondBoxImageViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ctlSecondBoxImageViewer.Location = new System.Drawing.Point(12, 67);
            this.ctlSecondBoxImageViewer.Name = "ctlSecondBoxImageViewer";
            this.ctlSecondBoxImageViewer.Size = new System.Drawing.Size(573, 455);
            this.ctlSecondBoxImageViewer.TabIndex = 21;
            // 
            // secondBoxPicturesHeader
            // 
            this.secondBoxPicturesHeader.BackColor = System.Drawing.SystemColors.Control;
            this.secondBoxPicturesHeader.CausesValidation = false;
            this.secondBoxPicturesHeader.Description = "This page displays thumbnail images of second calibration box";
            this.secondBoxPicturesHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.secondBoxPicturesHeader.Image = ((System.Drawing.Image)(resources.GetObject("secondBoxPicturesHeader.Image")));
            this.secondBoxPicturesHeader.Location = new System.Drawing.Point(0, 0);
            this.secondBoxPicturesHeader.Name = "secondBoxPicturesHeader";
            this.secondBoxPicturesHeader.Size = new System.Drawing.Size(894, 64);
            this.secondBoxPicturesHeader.TabIndex = 20;
            this.secondBoxPicturesHeader.Title = "Auto Calibration Second Box Images Summary";
            // 
            // secondBoxCaptureStatusWizPg
            // 
            this.secondBoxCaptureStatusWizPg.Controls.Add(this.hdrTunnelDataSecondBoxCapturePg);
            this.secondBoxCaptureStatusWizPg.Controls.Add(this.lblSecondBoxCaptureStatus);
            this.secondBoxCaptureStatusWizPg.Controls.Add(this.secondBoxCaptureProgressBar);
            this.secondBoxCaptureStatusWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.secondBoxCaptureStatusWizPg.IsFinishPage = false;
            this.secondBoxCaptureStatusWizPg.Location = new System.Drawing.Point(0, 0);
            this.secondBoxCaptureStatusWizPg.Name = "secondBoxCaptureStatusWizPg";
            this.secondBoxCaptureStatusWizPg.Size = new System.Drawing.Size(894, 528);
            this.secondBoxCaptureStatusWizPg.TabIndex = 10;
            this.secondBoxCaptureStatusWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.secondBoxCaptureStatusWizPg_CloseFromNext);
            this.secondBoxCaptureStatusWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.secondBoxCaptureStatusWizPg_CloseFromBack);
            this.secondBoxCaptureStatusWizPg.ShowFromNext += new System.EventHandler(this.secondBoxCaptureStatusWizPg_ShowFromNext);
            // 
            // hdrTunnelDataSecondBoxCapturePg
            // 
            this.hdrTunnelDataSecondBoxCapturePg.BackColor = System.Drawing.SystemColors.Control;
            this.hdrTunnelDataSecondBoxCapturePg.CausesValidation = false;
            this.hdrTunnelDataSecondBoxCapturePg.Description = "Data Capture Progress";
            this.hdrTunnelDataSecondBoxCapturePg.Dock = System.Windows.Forms.DockStyle.Top;
            this.hdrTunnelDataSecondBoxCapturePg.Image = ((System.Drawing.Image)(resources.GetObject("hdrTunnelDataSecondBoxCapturePg.Image")));
            this.hdrTunnelDataSecondBoxCapturePg.Location = new System.Drawing.Point(0, 0);
            this.hdrTunnelDataSecondBoxCapturePg.Name = "hdrTunnelDataSecondBoxCapturePg";
            this.hdrTunnelDataSecondBoxCapturePg.Size = new System.Drawing.Size(894, 64);
            this.hdrTunnelDataSecondBoxCapturePg.TabIndex = 5;
            this.hdrTunnelDataSecondBoxCapturePg.Title = "Second Calibration Box Tunnel Data Capture";
            // 
            // lblSecondBoxCaptureStatus
            // 
            this.lblSecondBoxCaptureStatus.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSecondBoxCaptureStatus.Location = new System.Drawing.Point(12, 85);
            this.lblSecondBoxCaptureStatus.Name = "lblSecondBoxCaptureStatus";
            this.lblSecondBoxCaptureStatus.Size = new System.Drawing.Size(870, 140);
            this.lblSecondBoxCaptureStatus.TabIndex = 3;
            this.lblSecondBoxCaptureStatus.Text = "Status: ";
            // 
            // secondBoxCaptureProgressBar
            // 
            this.secondBoxCaptureProgressBar.Location = new System.Drawing.Point(177, 285);
            this.secondBoxCaptureProgressBar.Name = "secondBoxCaptureProgressBar";
            this.secondBoxCaptureProgressBar.Size = new System.Drawing.Size(404, 48);
            this.secondBoxCaptureProgressBar.TabIndex = 2;
            // 
            // SecondBoxWizPg
            // 
            this.SecondBoxWizPg.Controls.Add(this.lblCalibBox2Units);
            this.SecondBoxWizPg.Controls.Add(this.txtCalibBox2Height);
            this.SecondBoxWizPg.Controls.Add(this.label3);
            this.SecondBoxWizPg.Controls.Add(this.secondBoxHeader);
            this.SecondBoxWizPg.Controls.Add(this.lblSecondBoxInstructions);
            this.SecondBoxWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SecondBoxWizPg.IsFinishPage = false;
            this.SecondBoxWizPg.Location = new System.Drawing.Point(0, 0);
            this.SecondBoxWizPg.Name = "SecondBoxWizPg";
            this.SecondBoxWizPg.Size = new System.Drawing.Size(894, 528);
            this.SecondBoxWizPg.TabIndex = 3;
            this.SecondBoxWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.SecondBoxWizPg_CloseFromNext);
            this.SecondBoxWizPg.ShowFromNext += new System.EventHandler(this.SecondBoxWizPg_ShowFromNext);
            // 
            // lblCalibBox2Units
            // 
            this.lblCalibBox2Units.AutoSize = true;
            this.lblCalibBox2Units.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCalibBox2Units.Location = new System.Drawing.Point(321, 315);
            this.lblCalibBox2Units.Name = "lblCalibBox2Units";
            this.lblCalibBox2Units.Size = new System.Drawing.Size(43, 19);
            this.lblCalibBox2Units.TabIndex = 10;
            this.lblCalibBox2Units.Text = "units";
            // 
            // txtCalibBox2Height
            // 
            this.txtCalibBox2Height.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox2Height.Location = new System.Drawing.Point(216, 311);
            this.txtCalibBox2Height.Name = "txtCalibBox2Height";
            this.txtCalibBox2Height.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox2Height.TabIndex = 9;
            this.txtCalibBox2Height.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(37, 315);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(167, 19);
            this.label3.TabIndex = 8;
            this.label3.Text = "Calibration Box Height";
            // 
            // secondBoxHeader
            // 
            this.secondBoxHeader.BackColor = System.Drawing.SystemColors.Control;
            this.secondBoxHeader.CausesValidation = false;
            this.secondBoxHeader.Description = "Description";
            this.secondBoxHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.secondBoxHeader.Image = ((System.Drawing.Image)(resources.GetObject("secondBoxHeader.Image")));
            this.secondBoxHeader.Location = new System.Drawing.Point(0, 0);
            this.secondBoxHeader.Name = "secondBoxHeader";
            this.secondBoxHeader.Size = new System.Drawing.Size(894, 64);
            this.secondBoxHeader.TabIndex = 5;
            this.secondBoxHeader.Title = "Second Box";
            // 
            // lblSecondBoxInstructions
            // 
            this.lblSecondBoxInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSecondBoxInstructions.Location = new System.Drawing.Point(37, 85);
            this.lblSecondBoxInstructions.Name = "lblSecondBoxInstructions";
            this.lblSecondBoxInstructions.Size = new System.Drawing.Size(622, 151);
            this.lblSecondBoxInstructions.TabIndex = 3;
            this.lblSecondBoxInstructions.Text = "Second Box Instructions";
            // 
            // AutoCalibFirstBoxPicturesWizPg
            // 
            this.AutoCalibFirstBoxPicturesWizPg.Controls.Add(this.btnFirstBoxImagesPause);
            this.AutoCalibFirstBoxPicturesWizPg.Controls.Add(this.btnFirstBoxImagesPlay);
            this.AutoCalibFirstBoxPicturesWizPg.Controls.Add(this.ctlFirstBoxImageViewer);
            this.AutoCalibFirstBoxPicturesWizPg.Controls.Add(this.firstBoxPicturesHeader);
            this.AutoCalibFirstBoxPicturesWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AutoCalibFirstBoxPicturesWizPg.IsFinishPage = false;
            this.AutoCalibFirstBoxPicturesWizPg.Location = new System.Drawing.Point(0, 0);
            this.AutoCalibFirstBoxPicturesWizPg.Name = "AutoCalibFirstBoxPicturesWizPg";
            this.AutoCalibFirstBoxPicturesWizPg.Size = new System.Drawing.Size(894, 528);
            this.AutoCalibFirstBoxPicturesWizPg.TabIndex = 7;
            this.AutoCalibFirstBoxPicturesWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.AutoCalibFirstBoxPicturesWizPg_CloseFromNext);
            this.AutoCalibFirstBoxPicturesWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.AutoCalibFirstBoxPicturesWizPg_CloseFromBack);
            this.AutoCalibFirstBoxPicturesWizPg.ShowFromBack += new System.EventHandler(this.AutoCalibFirstBoxPicturesWizPg_ShowFromBack);
            this.AutoCalibFirstBoxPicturesWizPg.ShowFromNext += new System.EventHandler(this.AutoCalibFirstBoxPicturesWizPg_ShowFromNext);
            // 
            // btnFirstBoxImagesPause
            // 
            this.btnFirstBoxImagesPause.Location = new System.Drawing.Point(628, 218);
            this.btnFirstBoxImagesPause.Name = "btnFirstBoxImagesPause";
            this.btnFirstBoxImagesPause.Size = new System.Drawing.Size(108, 55);
            this.btnFirstBoxImagesPause.TabIndex = 20;
            this.btnFirstBoxImagesPause.Text = "Pause";
            this.btnFirstBoxImagesPause.UseVisualStyleBackColor = true;
            this.btnFirstBoxImagesPause.Click += new System.EventHandler(this.btnFirstBoxImagesPause_Click);
            // 
            // btnFirstBoxImagesPlay
            // 
            this.btnFirstBoxImagesPlay.Location = new System.Drawing.Point(628, 311);
            this.btnFirstBoxImagesPlay.Name = "btnFirstBoxImagesPlay";
            this.btnFirstBoxImagesPlay.Size = new System.Drawing.Size(108, 55);
            this.btnFirstBoxImagesPlay.TabIndex = 19;
            this.btnFirstBoxImagesPlay.Text = "Resume";
            this.btnFirstBoxImagesPlay.UseVisualStyleBackColor = true;
            this.btnFirstBoxImagesPlay.Click += new System.EventHandler(this.btnFirstBoxImagesPlay_Click);
            // 
            // ctlFirstBoxImageViewer
            // 
            this.ctlFirstBoxImageViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ctlFirstBoxImageViewer.Location = new System.Drawing.Point(12, 67);
            this.ctlFirstBoxImageViewer.Name = "ctlFirstBoxImageViewer";
            this.ctlFirstBoxImageViewer.Size = new System.Drawing.Size(573, 455);
            this.ctlFirstBoxImageViewer.TabIndex = 18;
            // 
            // firstBoxPicturesHeader
            // 
            this.firstBoxPicturesHeader.BackColor = System.Drawing.SystemColors.Control;
            this.firstBoxPicturesHeader.CausesValidation = false;
            this.firstBoxPicturesHeader.Description = "This page displays thumbnail images of first calibration box";
            this.firstBoxPicturesHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.firstBoxPicturesHeader.Image = ((System.Drawing.Image)(resources.GetObject("firstBoxPicturesHeader.Image")));
            this.firstBoxPicturesHeader.Location = new System.Drawing.Point(0, 0);
            this.firstBoxPicturesHeader.Name = "firstBoxPicturesHeader";
            this.firstBoxPicturesHeader.Size = new System.Drawing.Size(894, 64);
            this.firstBoxPicturesHeader.TabIndex = 17;
            this.firstBoxPicturesHeader.Title = "Auto Calibration First Box Images Summary";
            // 
            // boxCaptureStatusWizPg
            // 
            this.boxCaptureStatusWizPg.Controls.Add(this.hdrTunnelDataCaturePg);
            this.boxCaptureStatusWizPg.Controls.Add(this.captureProgressBar);
            this.boxCaptureStatusWizPg.Controls.Add(this.lblStatus);
            this.boxCaptureStatusWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.boxCaptureStatusWizPg.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.boxCaptureStatusWizPg.IsFinishPage = false;
            this.boxCaptureStatusWizPg.Location = new System.Drawing.Point(0, 0);
            this.boxCaptureStatusWizPg.Name = "boxCaptureStatusWizPg";
            this.boxCaptureStatusWizPg.Size = new System.Drawing.Size(894, 528);
            this.boxCaptureStatusWizPg.TabIndex = 9;
            this.boxCaptureStatusWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.boxCaptureStatusWizPg_CloseFromNext);
            this.boxCaptureStatusWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.boxCaptureStatusWizPg_CloseFromBack);
            this.boxCaptureStatusWizPg.ShowFromNext += new System.EventHandler(this.boxCaptureStatusWizPg_ShowFromNext);
            // 
            // hdrTunnelDataCaturePg
            // 
            this.hdrTunnelDataCaturePg.BackColor = System.Drawing.SystemColors.Control;
            this.hdrTunnelDataCaturePg.CausesValidation = false;
            this.hdrTunnelDataCaturePg.Description = "Data Capture Progress";
            this.hdrTunnelDataCaturePg.Dock = System.Windows.Forms.DockStyle.Top;
            this.hdrTunnelDataCaturePg.Image = ((System.Drawing.Image)(resources.GetObject("hdrTunnelDataCaturePg.Image")));
            this.hdrTunnelDataCaturePg.Location = new System.Drawing.Point(0, 0);
            this.hdrTunnelDataCaturePg.Name = "hdrTunnelDataCaturePg";
            this.hdrTunnelDataCaturePg.Size = new System.Drawing.Size(894, 64);
            this.hdrTunnelDataCaturePg.TabIndex = 3;
            this.hdrTunnelDataCaturePg.Title = "First Calibration Box Tunnel Data Capture";
            // 
            // captureProgressBar
            // 
            this.captureProgressBar.Location = new System.Drawing.Point(177, 285);
            this.captureProgressBar.Name = "captureProgressBar";
            this.captureProgressBar.Size = new System.Drawing.Size(404, 48);
            this.captureProgressBar.TabIndex = 1;
            // 
            // lblStatus
            // 
            this.lblStatus.Location = new System.Drawing.Point(12, 85);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(870, 140);
            this.lblStatus.TabIndex = 0;
            this.lblStatus.Text = "Status: ";
            // 
            // FirstBoxWizPg
            // 
            this.FirstBoxWizPg.Controls.Add(this.lblCalibBox1Units);
            this.FirstBoxWizPg.Controls.Add(this.txtCalibBox1Height);
            this.FirstBoxWizPg.Controls.Add(this.label1);
            this.FirstBoxWizPg.Controls.Add(this.firstBoxHeader);
            this.FirstBoxWizPg.Controls.Add(this.lblFirstBoxInstructions);
            this.FirstBoxWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FirstBoxWizPg.IsFinishPage = false;
            this.FirstBoxWizPg.Location = new System.Drawing.Point(0, 0);
            this.FirstBoxWizPg.Name = "FirstBoxWizPg";
            this.FirstBoxWizPg.Size = new System.Drawing.Size(894, 528);
            this.FirstBoxWizPg.TabIndex = 2;
            this.FirstBoxWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.FirstBoxWizPg_CloseFromNext);
            this.FirstBoxWizPg.ShowFromNext += new System.EventHandler(this.FirstBoxWizPg_ShowFromNext);
            // 
            // lblCalibBox1Units
            // 
            this.lblCalibBox1Units.AutoSize = true;
            this.lblCalibBox1Units.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCalibBox1Units.Location = new System.Drawing.Point(325, 315);
            this.lblCalibBox1Units.Name = "lblCalibBox1Units";
            this.lblCalibBox1Units.Size = new System.Drawing.Size(43, 19);
            this.lblCalibBox1Units.TabIndex = 7;
            this.lblCalibBox1Units.Text = "units";
            // 
            // txtCalibBox1Height
            // 
            this.txtCalibBox1Height.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtCalibBox1Height.Location = new System.Drawing.Point(216, 311);
            this.txtCalibBox1Height.Name = "txtCalibBox1Height";
            this.txtCalibBox1Height.Size = new System.Drawing.Size(100, 27);
            this.txtCalibBox1Height.TabIndex = 5;
            this.txtCalibBox1Height.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(37, 315);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(167, 19);
            this.label1.TabIndex = 4;
            this.label1.Text = "Calibration Box Height";
            // 
            // firstBoxHeader
            // 
            this.firstBoxHeader.BackColor = System.Drawing.SystemColors.Control;
            this.firstBoxHeader.CausesValidation = false;
            this.firstBoxHeader.Description = "Description";
            this.firstBoxHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.firstBoxHeader.Image = ((System.Drawing.Image)(resources.GetObject("firstBoxHeader.Image")));
            this.firstBoxHeader.Location = new System.Drawing.Point(0, 0);
            this.firstBoxHeader.Name = "firstBoxHeader";
            this.firstBoxHeader.Size = new System.Drawing.Size(894, 64);
            this.firstBoxHeader.TabIndex = 3;
            this.firstBoxHeader.Title = "First Box";
            // 
            // lblFirstBoxInstructions
            // 
            this.lblFirstBoxInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFirstBoxInstructions.Location = new System.Drawing.Point(37, 85);
            this.lblFirstBoxInstructions.Name = "lblFirstBoxInstructions";
            this.lblFirstBoxInstructions.Size = new System.Drawing.Size(622, 151);
            this.lblFirstBoxInstructions.TabIndex = 2;
            this.lblFirstBoxInstructions.Text = "First Box Instructions";
            // 
            // AutoCalibStartWizPg
            // 
            this.AutoCalibStartWizPg.Controls.Add(this.infoPage2);
            this.AutoCalibStartWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AutoCalibStartWizPg.IsFinishPage = false;
            this.AutoCalibStartWizPg.Location = new System.Drawing.Point(0, 0);
            this.AutoCalibStartWizPg.Name = "AutoCalibStartWizPg";
            this.AutoCalibStartWizPg.Size = new System.Drawing.Size(894, 528);
            this.AutoCalibStartWizPg.TabIndex = 6;
            this.AutoCalibStartWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.AutoCalibStartWizPg_CloseFromNext);
            // 
            // infoPage2
            // 
            this.infoPage2.BackColor = System.Drawing.Color.White;
            this.infoPage2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPage2.Image = ((System.Drawing.Image)(resources.GetObject("infoPage2.Image")));
            this.infoPage2.Location = new System.Drawing.Point(0, 0);
            this.infoPage2.Name = "infoPage2";
            this.infoPage2.PageText = "This wizard enables you to determine the mounting position of all tunnel devices.";
            this.infoPage2.PageTitle = "Welcome to the Tunnel Auto Calibration Wizard";
            this.infoPage2.Size = new System.Drawing.Size(894, 528);
            this.infoPage2.TabIndex = 0;
            // 
            // AutoCalibSummaryWizPg
            // 
            this.AutoCalibSummaryWizPg.Controls.Add(this.summaryTabCtrl);
            this.AutoCalibSummaryWizPg.Controls.Add(this.summaryHeader);
            this.AutoCalibSummaryWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AutoCalibSummaryWizPg.IsFinishPage = false;
            this.AutoCalibSummaryWizPg.Location = new System.Drawing.Point(0, 0);
            this.AutoCalibSummaryWizPg.Name = "AutoCalibSummaryWizPg";
            this.AutoCalibSummaryWizPg.Size = new System.Drawing.Size(894, 528);
            this.AutoCalibSummaryWizPg.TabIndex = 4;
            // 
            // summaryTabCtrl
            // 
            this.summaryTabCtrl.Controls.Add(this.conveyorTabPage);
            this.summaryTabCtrl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.summaryTabCtrl.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.summaryTabCtrl.Location = new System.Drawing.Point(0, 64);
            this.summaryTabCtrl.Name = "summaryTabCtrl";
            this.summaryTabCtrl.SelectedIndex = 0;
            this.summaryTabCtrl.Size = new System.Drawing.Size(894, 464);
            this.summaryTabCtrl.TabIndex = 2;
            // 
            // conveyorTabPage
            // 
            this.conveyorTabPage.Location = new System.Drawing.Point(4, 28);
            this.conveyorTabPage.Name = "conveyorTabPage";
            this.conveyorTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.conveyorTabPage.Size = new System.Drawing.Size(886, 432);
            this.conveyorTabPage.TabIndex = 0;
            this.conveyorTabPage.Text = "Conveyor";
            this.conveyorTabPage.UseVisualStyleBackColor = true;
            // 
            // summaryHeader
            // 
            this.summaryHeader.BackColor = System.Drawing.SystemColors.Control;
            this.summaryHeader.CausesValidation = false;
            this.summaryHeader.Description = "Description";
            this.summaryHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.summaryHeader.Image = ((System.Drawing.Image)(resources.GetObject("summaryHeader.Image")));
            this.summaryHeader.Location = new System.Drawing.Point(0, 0);
            this.summaryHeader.Name = "summaryHeader";
            this.summaryHeader.Size = new System.Drawing.Size(894, 64);
            this.summaryHeader.TabIndex = 1;
            this.summaryHeader.Title = "Auto Calibration Summary";
            // 
            // AutoCalibFinishWizPg
            // 
            this.AutoCalibFinishWizPg.Controls.Add(this.infoContainer1);
            this.AutoCalibFinishWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AutoCalibFinishWizPg.IsFinishPage = true;
            this.AutoCalibFinishWizPg.Location = new System.Drawing.Point(0, 0);
            this.AutoCalibFinishWizPg.Name = "AutoCalibFinishWizPg";
            this.AutoCalibFinishWizPg.Size = new System.Drawing.Size(894, 528);
            this.AutoCalibFinishWizPg.TabIndex = 5;
            this.AutoCalibFinishWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.AutoCalibFinishWizPg_CloseFromNext);
            // 
            // infoContainer1
            // 
            this.infoContainer1.BackColor = System.Drawing.Color.White;
            this.infoContainer1.Controls.Add(this.lblFinishPgInstructions);
            this.infoContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoContainer1.Image = ((System.Drawing.Image)(resources.GetObject("infoContainer1.Image")));
            this.infoContainer1.Location = new System.Drawing.Point(0, 0);
            this.infoContainer1.Name = "infoContainer1";
            this.infoContainer1.PageTitle = "Completing the Auto Calibration Wizard";
            this.infoContainer1.Size = new System.Drawing.Size(894, 528);
            this.infoContainer1.TabIndex = 0;
            // 
            // lblFinishPgInstructions
            // 
            this.lblFinishPgInstructions.AutoSize = true;
            this.lblFinishPgInstructions.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFinishPgInstructions.Location = new System.Drawing.Point(170, 60);
            this.lblFinishPgInstructions.Name = "lblFinishPgInstructions";
            this.lblFinishPgInstructions.Size = new System.Drawing.Size(92, 19);
            this.lblFinishPgInstructions.TabIndex = 9;
            this.lblFinishPgInstructions.Text = "Instructions";
            // 
            // AutoCalibUserSummaryWizPg
            // 
            this.AutoCalibUserSummaryWizPg.Controls.Add(this.userSummaryListView);
            this.AutoCalibUserSummaryWizPg.Controls.Add(this.lblTachResolution);
            this.AutoCalibUserSummaryWizPg.Controls.Add(this.lblAutoCalScore);
            this.AutoCalibUserSummaryWizPg.Controls.Add(this.userSummaryHeader);
            this.AutoCalibUserSummaryWizPg.Controls.Add(this.lblPassStatus);
            this.AutoCalibUserSummaryWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AutoCalibUserSummaryWizPg.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AutoCalibUserSummaryWizPg.IsFinishPage = false;
            this.AutoCalibUserSummaryWizPg.Location = new System.Drawing.Point(0, 0);
            this.AutoCalibUserSummaryWizPg.Name = "AutoCalibUserSummaryWizPg";
            this.AutoCalibUserSummaryWizPg.Size = new System.Drawing.Size(894, 528);
            this.AutoCalibUserSummaryWizPg.TabIndex = 12;
            this.AutoCalibUserSummaryWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.AutoCalibUserSummaryWizPg_CloseFromNext);
            this.AutoCalibUserSummaryWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.AutoCalibUserSummaryWizPg_CloseFromBack);
            this.AutoCalibUserSummaryWizPg.ShowFromNext += new System.EventHandler(this.AutoCalibUserSummaryWizPg_ShowFromNext);
            // 
            // userSummaryListView
            // 
            this.userSummaryListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.nameColHdr,
            this.XOffsetColHdr,
            this.zPoseColHdr,
            this.readAngleColHdr});
            this.userSummaryListView.Location = new System.Drawing.Point(29, 237);
            this.userSummaryListView.Name = "userSummaryListView";
            this.userSummaryListView.Size = new System.Drawing.Size(637, 148);
            this.userSummaryListView.TabIndex = 4;
            this.userSummaryListView.UseCompatibleStateImageBehavior = false;
            this.userSummaryListView.View = System.Windows.Forms.View.Details;
            // 
            // nameColHdr
            // 
            this.nameColHdr.Text = "Name";
            this.nameColHdr.Width = 124;
            // 
            // XOffsetColHdr
            // 
            this.XOffsetColHdr.Text = "X Pose (inch)";
            this.XOffsetColHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.XOffsetColHdr.Width = 140;
            // 
            // zPoseColHdr
            // 
            this.zPoseColHdr.Text = "Z Pose (inch)";
            this.zPoseColHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.zPoseColHdr.Width = 159;
            // 
            // readAngleColHdr
            // 
            this.readAngleColHdr.Text = "Read Angle (degrees)";
            this.readAngleColHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.readAngleColHdr.Width = 188;
            // 
            // lblTachResolution
            // 
            this.lblTachResolution.AutoSize = true;
            this.lblTachResolution.Location = new System.Drawing.Point(29, 189);
            this.lblTachResolution.Name = "lblTachResolution";
            this.lblTachResolution.Size = new System.Drawing.Size(233, 19);
            this.lblTachResolution.TabIndex = 3;
            this.lblTachResolution.Text = "Tachometer Resolution: 19.854";
            // 
            // lblAutoCalScore
            // 
            this.lblAutoCalScore.AutoSize = true;
            this.lblAutoCalScore.Location = new System.Drawing.Point(29, 141);
            this.lblAutoCalScore.Name = "lblAutoCalScore";
            this.lblAutoCalScore.Size = new System.Drawing.Size(104, 19);
            this.lblAutoCalScore.TabIndex = 2;
            this.lblAutoCalScore.Text = "Score: 10234";
            // 
            // userSummaryHeader
            // 
            this.userSummaryHeader.BackColor = System.Drawing.SystemColors.Control;
            this.userSummaryHeader.CausesValidation = false;
            this.userSummaryHeader.Description = "Displays the results of two box auto calibration";
            this.userSummaryHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.userSummaryHeader.Image = ((System.Drawing.Image)(resources.GetObject("userSummaryHeader.Image")));
            this.userSummaryHeader.Location = new System.Drawing.Point(0, 0);
            this.userSummaryHeader.Name = "userSummaryHeader";
            this.userSummaryHeader.Size = new System.Drawing.Size(894, 64);
            this.userSummaryHeader.TabIndex = 1;
            this.userSummaryHeader.Title = "Auto Calibration Summary";
            // 
            // lblPassStatus
            // 
            this.lblPassStatus.AutoSize = true;
            this.lblPassStatus.Location = new System.Drawing.Point(29, 93);
            this.lblPassStatus.Name = "lblPassStatus";
            this.lblPassStatus.Size = new System.Drawing.Size(94, 19);
            this.lblPassStatus.TabIndex = 0;
            this.lblPassStatus.Text = "Status: Pass";
            // 
            // computePoseWizPg
            // 
            this.computePoseWizPg.Controls.Add(this.lblComputePoseInstructions);
            this.computePoseWizPg.Controls.Add(this.groupBox1);
            this.computePoseWizPg.Controls.Add(this.computePoseHeader);
            this.computePoseWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.computePoseWizPg.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.computePoseWizPg.IsFinishPage = false;
            this.computePoseWizPg.Location = new System.Drawing.Point(0, 0);
            this.computePoseWizPg.Name = "computePoseWizPg";
            this.computePoseWizPg.Size = new System.Drawing.Size(894, 528);
            this.computePoseWizPg.TabIndex = 13;
            this.computePoseWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.computePoseWizPg_CloseFromNext);
            this.computePoseWizPg.CloseFromBack += new Gui.Wizard.PageEventHandler(this.computePoseWizPg_CloseFromBack);
            this.computePoseWizPg.ShowFromBack += new System.EventHandler(this.computePoseWizPg_ShowFromBack);
            this.computePoseWizPg.ShowFromNext += new System.EventHandler(this.computePoseWizPg_ShowFromNext);
            // 
            // lblComputePoseInstructions
            // 
            this.lblComputePoseInstructions.AutoSize = true;
            this.lblComputePoseInstructions.Location = new System.Drawing.Point(19, 71);
            this.lblComputePoseInstructions.Name = "lblComputePoseInstructions";
            this.lblComputePoseInstructions.Size = new System.Drawing.Size(92, 19);
            this.lblComputePoseInstructions.TabIndex = 7;
            this.lblComputePoseInstructions.Text = "Instructions";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lblPoseCalcFinished);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.ctlProgressMsgRichTextBox);
            this.groupBox1.Controls.Add(this.ctlProgressBar);
            this.groupBox1.Location = new System.Drawing.Point(19, 160);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(856, 362);
            this.groupBox1.TabIndex = 6;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Compute Pose Information";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(24, 227);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(138, 19);
            this.label4.TabIndex = 7;
            this.label4.Text = "Progress Indicator";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(24, 37);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(123, 19);
            this.label2.TabIndex = 6;
            this.label2.Text = "Status Messages";
            // 
            // ctlProgressMsgRichTextBox
            // 
            this.ctlProgressMsgRichTextBox.BackColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.ctlProgressMsgRichTextBox.Location = new System.Drawing.Point(24, 63);
            this.ctlProgressMsgRichTextBox.Name = "ctlProgressMsgRichTextBox";
            this.ctlProgressMsgRichTextBox.ReadOnly = true;
            this.ctlProgressMsgRichTextBox.Size = new System.Drawing.Size(808, 134);
            this.ctlProgressMsgRichTextBox.TabIndex = 5;
            this.ctlProgressMsgRichTextBox.Text = "";
            // 
            // ctlProgressBar
            // 
            this.ctlProgressBar.Location = new System.Drawing.Point(24, 252);
            this.ctlProgressBar.Name = "ctlProgressBar";
            this.ctlProgressBar.Size = new System.Drawing.Size(808, 56);
            this.ctlProgressBar.TabIndex = 3;
            // 
            // computePoseHeader
            // 
            this.computePoseHeader.BackColor = System.Drawing.SystemColors.Control;
            this.computePoseHeader.CausesValidation = false;
            this.computePoseHeader.Description = "This page is used to compute the pose information for all of the cameras in the t" +
                "unnel.";
            this.computePoseHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.computePoseHeader.Image = ((System.Drawing.Image)(resources.GetObject("computePoseHeader.Image")));
            this.computePoseHeader.Location = new System.Drawing.Point(0, 0);
            this.computePoseHeader.Name = "computePoseHeader";
            this.computePoseHeader.Size = new System.Drawing.Size(894, 64);
            this.computePoseHeader.TabIndex = 0;
            this.computePoseHeader.Title = "Compute Camera Pose";
            // 
            // infoPage1
            // 
            this.infoPage1.BackColor = System.Drawing.Color.White;
            this.infoPage1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPage1.Image = ((System.Drawing.Image)(resources.GetObject("infoPage1.Image")));
            this.infoPage1.Location = new System.Drawing.Point(0, 0);
            this.infoPage1.Name = "infoPage1";
            this.infoPage1.PageText = "This wizard enables you to...";
            this.infoPage1.PageTitle = "Welcome to the / Completing the <Title> Wizard";
            this.infoPage1.Size = new System.Drawing.Size(894, 576);
            this.infoPage1.TabIndex = 1;
            // 
            // lblPoseCalcFinished
            // 
            this.lblPoseCalcFinished.AutoSize = true;
            this.lblPoseCalcFinished.Font = new System.Drawing.Font("Tahoma", 18F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPoseCalcFinished.ForeColor = System.Drawing.Color.DarkRed;
            this.lblPoseCalcFinished.Location = new System.Drawing.Point(226, 318);
            this.lblPoseCalcFinished.Name = "lblPoseCalcFinished";
            this.lblPoseCalcFinished.Size = new System.Drawing.Size(405, 29);
            this.lblPoseCalcFinished.TabIndex = 8;
            this.lblPoseCalcFinished.Text = "Camera Pose Calculations Completed";
            // 
            // AutoCalibrateWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(894, 576);
            this.Controls.Add(this.wizard1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.Name = "AutoCalibrateWizard";
            this.Text = "Tunnel Auto Calibrate Wizard";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.AutoCalibrateWizard_FormClosed);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AutoCalibrateWizard_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.wizard1.ResumeLayout(false);
            this.AutoCalibSecondBoxPicturesWizPg.ResumeLayout(false);
            this.secondBoxCaptureStatusWizPg.ResumeLayout(false);
            this.SecondBoxWizPg.ResumeLayout(false);
            this.SecondBoxWizPg.PerformLayout();
            this.AutoCalibFirstBoxPicturesWizPg.ResumeLayout(false);
            this.boxCaptureStatusWizPg.ResumeLayout(false);
            this.FirstBoxWizPg.ResumeLayout(false);
            this.FirstBoxWizPg.PerformLayout();
            this.AutoCalibStartWizPg.ResumeLayout(false);
            this.AutoCalibSummaryWizPg.ResumeLayout(false);
            this.summaryTabCtrl.ResumeLayout(false);
            this.AutoCalibFinishWizPg.ResumeLayout(false);
            this.infoContainer1.ResumeLayout(false);
            this.infoContainer1.PerformLayout();
            this.AutoCalibUserSummaryWizPg.ResumeLayout(false);
            this.AutoCalibUserSummaryWizPg.PerformLayout();
            this.computePoseWizPg.ResumeLayout(false);
            this.computePoseWizPg.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
            
        }

        #endregion

        private System.Windows.Forms.Timer m_ctlImageDisplayTimer;

        private Gui.Wizard.Wizard wizard1;
        private Gui.Wizard.InfoPage infoPage1;
        private Gui.Wizard.WizardPage FirstBoxWizPg;
        private Gui.Wizard.WizardPage SecondBoxWizPg;
        
        private Gui.Wizard.WizardPage AutoCalibSummaryWizPg;
        private Gui.Wizard.WizardPage AutoCalibFinishWizPg;
        private Gui.Wizard.WizardPage AutoCalibStartWizPg;
        private System.Windows.Forms.Label lblFirstBoxInstructions;
        private System.Windows.Forms.Label lblSecondBoxInstructions;
        private Gui.Wizard.WizardPage AutoCalibFirstBoxPicturesWizPg;
        private Gui.Wizard.WizardPage AutoCalibSecondBoxPicturesWizPg;
        private Gui.Wizard.WizardPage boxCaptureStatusWizPg;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.ProgressBar captureProgressBar;
        private Gui.Wizard.WizardPage secondBoxCaptureStatusWizPg;
        private System.Windows.Forms.Label lblSecondBoxCaptureStatus;
        private System.Windows.Forms.ProgressBar secondBoxCaptureProgressBar;
        private Gui.Wizard.Header secondBoxHeader;
        private Gui.Wizard.Header firstBoxPicturesHeader;
        private Gui.Wizard.Header hdrTunnelDataCaturePg;
        private Gui.Wizard.Header firstBoxHeader;
        private Gui.Wizard.Header summaryHeader;
        private Gui.Wizard.Header secondBoxPicturesHeader;
        private Gui.Wizard.Header hdrTunnelDataSecondBoxCapturePg;
        private Gui.Wizard.InfoPage infoPage2;
        private Gui.Wizard.InfoContainer infoContainer1;

        private System.Windows.Forms.TabControl summaryTabCtrl;
        private System.Windows.Forms.TabPage conveyorTabPage;
        private System.Windows.Forms.Label lblCalibBox1Units;
        private System.Windows.Forms.TextBox txtCalibBox1Height;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblCalibBox2Units;
        private System.Windows.Forms.TextBox txtCalibBox2Height;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ErrorProvider errorProvider1;
        private Gui.Wizard.WizardPage AutoCalibUserSummaryWizPg;
        private System.Windows.Forms.Label lblPassStatus;
        private System.Windows.Forms.Label lblAutoCalScore;
        private Gui.Wizard.Header userSummaryHeader;
        private System.Windows.Forms.ListView userSummaryListView;
        private System.Windows.Forms.ColumnHeader nameColHdr;
        private System.Windows.Forms.ColumnHeader XOffsetColHdr;
        private System.Windows.Forms.ColumnHeader zPoseColHdr;
        private System.Windows.Forms.ColumnHeader readAngleColHdr;
        private System.Windows.Forms.Label lblTachResolution;
        private AlreRen.ImageAnalyzerCtrl ctlFirstBoxImageViewer;
        private System.Windows.Forms.Button btnFirstBoxImagesPause;
        private System.Windows.Forms.Button btnFirstBoxImagesPlay;
        private AlreRen.ImageAnalyzerCtrl ctlSecondBoxImageViewer;
        private System.Windows.Forms.Button btnSecondBoxImagesPause;
        private System.Windows.Forms.Button btnSecondBoxImagesPlay;
        private System.Windows.Forms.Label lblFinishPgInstructions;
        private Gui.Wizard.WizardPage computePoseWizPg;
        private System.Windows.Forms.RichTextBox ctlProgressMsgRichTextBox;
        private System.Windows.Forms.ProgressBar ctlProgressBar;
        private Gui.Wizard.Header computePoseHeader;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblComputePoseInstructions;
        private System.Windows.Forms.Timer m_ctlComputePoseTimer;
        private System.Windows.Forms.Label lblPoseCalcFinished;
    }
}
