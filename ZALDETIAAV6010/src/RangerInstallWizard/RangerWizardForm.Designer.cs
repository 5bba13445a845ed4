namespace ZALDETIA.AV6010.RangerInstallWizard
{
    partial class RangerWizardForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private Gui.Wizard.Wizard wizard1;
        private Gui.Wizard.WizardPage RFStartWizPg;
        private Gui.Wizard.InfoPage infoPage1;
        private Gui.Wizard.WizardPage RFMountWizPg;
        private Gui.Wizard.Header hdrRFMount;
        private Gui.Wizard.WizardPage RFConveyorROIWizPg;
        private Gui.Wizard.Header hdrRFConveyorROI;
        private Gui.Wizard.WizardPage RFFinishWizPg;
        private Gui.Wizard.InfoContainer infoContainer1;
        private System.Windows.Forms.Label lblMountInstr;
        private System.Windows.Forms.PictureBox rangerMountPictBox;
        private System.Windows.Forms.GroupBox grpMount;
        private System.Windows.Forms.RadioButton btnStdMount;
        private System.Windows.Forms.RadioButton btnNonStdMount;
        private System.Windows.Forms.Label lblMountInfo;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.TextBox txtHeight;
        private System.Windows.Forms.Label lblHeightUnits;
        private System.Windows.Forms.Button btnReadHeight;
        private System.Windows.Forms.Label lblLiveHeight;
        private System.Windows.Forms.Label lblROIInstr;
        private System.Windows.Forms.PictureBox teachROIPictBox;
        private System.Windows.Forms.PictureBox conveyorROIPictBox;
        private System.Windows.Forms.Label lblLeftEdge;
        private System.Windows.Forms.TextBox txtLeftEdge;
        private System.Windows.Forms.Label lblLeftEdgeUnits;
        private System.Windows.Forms.Button btnTeachLeft;
        private System.Windows.Forms.Label lblRightEdge;
        private System.Windows.Forms.TextBox txtRightEdge;
        private System.Windows.Forms.Label lblRightEdgeUnits;
        private System.Windows.Forms.Button btnTeachRight;
        private System.Windows.Forms.Label lblLiveEdges;
        private System.Windows.Forms.Button btnHeightMap;
        private System.Windows.Forms.Label lblFinishPgInstructions;
        private System.Windows.Forms.ErrorProvider errorProviderRangerWiz;
        private System.Windows.Forms.Timer liveDataTimer;

        /// <summary>
        /// Initializes the component.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.wizard1 = new Gui.Wizard.Wizard();
            this.RFStartWizPg = new Gui.Wizard.WizardPage();
            this.infoPage1 = new Gui.Wizard.InfoPage();
            this.RFMountWizPg = new Gui.Wizard.WizardPage();
            this.lblMountInstr = new System.Windows.Forms.Label();
            this.rangerMountPictBox = new System.Windows.Forms.PictureBox();
            this.grpMount = new System.Windows.Forms.GroupBox();
            this.btnStdMount = new System.Windows.Forms.RadioButton();
            this.btnNonStdMount = new System.Windows.Forms.RadioButton();
            this.lblMountInfo = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.txtHeight = new System.Windows.Forms.TextBox();
            this.lblHeightUnits = new System.Windows.Forms.Label();
            this.btnReadHeight = new System.Windows.Forms.Button();
            this.lblLiveHeight = new System.Windows.Forms.Label();
            this.hdrRFMount = new Gui.Wizard.Header();
            this.RFConveyorROIWizPg = new Gui.Wizard.WizardPage();
            this.lblROIInstr = new System.Windows.Forms.Label();
            this.teachROIPictBox = new System.Windows.Forms.PictureBox();
            this.conveyorROIPictBox = new System.Windows.Forms.PictureBox();
            this.lblLeftEdge = new System.Windows.Forms.Label();
            this.txtLeftEdge = new System.Windows.Forms.TextBox();
            this.lblLeftEdgeUnits = new System.Windows.Forms.Label();
            this.btnTeachLeft = new System.Windows.Forms.Button();
            this.lblRightEdge = new System.Windows.Forms.Label();
            this.txtRightEdge = new System.Windows.Forms.TextBox();
            this.lblRightEdgeUnits = new System.Windows.Forms.Label();
            this.btnTeachRight = new System.Windows.Forms.Button();
            this.lblLiveEdges = new System.Windows.Forms.Label();
            this.btnHeightMap = new System.Windows.Forms.Button();
            this.hdrRFConveyorROI = new Gui.Wizard.Header();
            this.RFFinishWizPg = new Gui.Wizard.WizardPage();
            this.infoContainer1 = new Gui.Wizard.InfoContainer();
            this.lblFinishPgInstructions = new System.Windows.Forms.Label();
            this.errorProviderRangerWiz = new System.Windows.Forms.ErrorProvider(this.components);
            this.liveDataTimer = new System.Windows.Forms.Timer(this.components);
            this.wizard1.SuspendLayout();
            this.RFStartWizPg.SuspendLayout();
            this.RFMountWizPg.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rangerMountPictBox)).BeginInit();
            this.grpMount.SuspendLayout();
            this.RFConveyorROIWizPg.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.teachROIPictBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.conveyorROIPictBox)).BeginInit();
            this.RFFinishWizPg.SuspendLayout();
            this.infoContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderRangerWiz)).BeginInit();
            this.SuspendLayout();
            // 
            // wizard1
            // 
            this.wizard1.Controls.Add(this.RFMountWizPg);
            this.wizard1.Controls.Add(this.RFConveyorROIWizPg);
            this.wizard1.Controls.Add(this.RFStartWizPg);
            this.wizard1.Controls.Add(this.RFFinishWizPg);
            this.wizard1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wizard1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wizard1.Location = new System.Drawing.Point(0, 0);
            this.wizard1.Name = "wizard1";
            this.wizard1.Pages.AddRange(new Gui.Wizard.WizardPage[] {
            this.RFStartWizPg,
            this.RFMountWizPg,
            this.RFConveyorROIWizPg,
            this.RFFinishWizPg});
            this.wizard1.Size = new System.Drawing.Size(871, 601);
            this.wizard1.TabIndex = 0;
            this.wizard1.CloseFromFinished += new Gui.Wizard.Wizard.FinishedEventHandler(this.wizard1_CloseFromFinished);
            this.wizard1.Load += new System.EventHandler(this.wizard1_Load);
            this.wizard1.CloseFromCancel += new System.ComponentModel.CancelEventHandler(this.wizard1_CloseFromCancel);
            // 
            // RFStartWizPg
            // 
            this.RFStartWizPg.Controls.Add(this.infoPage1);
            this.RFStartWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.RFStartWizPg.IsFinishPage = false;
            this.RFStartWizPg.Location = new System.Drawing.Point(0, 0);
            this.RFStartWizPg.Name = "RFStartWizPg";
            this.RFStartWizPg.Size = new System.Drawing.Size(871, 553);
            this.RFStartWizPg.TabIndex = 1;
            // 
            // infoPage1
            // 
            this.infoPage1.BackColor = System.Drawing.Color.White;
            this.infoPage1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoPage1.Location = new System.Drawing.Point(0, 0);
            this.infoPage1.Name = "infoPage1";
            this.infoPage1.PageText = "This wizard enables you to set the RangeFinder\'s mounting and the Conveyor region it measures";
            this.infoPage1.PageTitle = "Welcome to the RangeFinder Install Wizard";
            this.infoPage1.Size = new System.Drawing.Size(871, 553);
            this.infoPage1.TabIndex = 0;
            // 
            // RFMountWizPg
            // 
            this.RFMountWizPg.Controls.Add(this.lblLiveHeight);
            this.RFMountWizPg.Controls.Add(this.btnReadHeight);
            this.RFMountWizPg.Controls.Add(this.lblHeightUnits);
            this.RFMountWizPg.Controls.Add(this.txtHeight);
            this.RFMountWizPg.Controls.Add(this.lblHeight);
            this.RFMountWizPg.Controls.Add(this.lblMountInfo);
            this.RFMountWizPg.Controls.Add(this.grpMount);
            this.RFMountWizPg.Controls.Add(this.rangerMountPictBox);
            this.RFMountWizPg.Controls.Add(this.lblMountInstr);
            this.RFMountWizPg.Controls.Add(this.hdrRFMount);
            this.RFMountWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.RFMountWizPg.IsFinishPage = false;
            this.RFMountWizPg.Location = new System.Drawing.Point(0, 0);
            this.RFMountWizPg.Name = "RFMountWizPg";
            this.RFMountWizPg.Size = new System.Drawing.Size(871, 553);
            this.RFMountWizPg.TabIndex = 2;
            this.RFMountWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.RFMountWizPg_CloseFromNext);
            this.RFMountWizPg.ShowFromBack += new System.EventHandler(this.RFMountWizPg_Show);
            this.RFMountWizPg.ShowFromNext += new System.EventHandler(this.RFMountWizPg_Show);
            // 
            // lblMountInstr
            // 
            this.lblMountInstr.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMountInstr.Location = new System.Drawing.Point(12, 73);
            this.lblMountInstr.Name = "lblMountInstr";
            this.lblMountInstr.Size = new System.Drawing.Size(847, 100);
            this.lblMountInstr.TabIndex = 1;
            this.lblMountInstr.Text = "Instructions: ";
            // 
            // rangerMountPictBox
            // 
            this.rangerMountPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.rangerMountPictBox.Location = new System.Drawing.Point(12, 180);
            this.rangerMountPictBox.Name = "rangerMountPictBox";
            this.rangerMountPictBox.Size = new System.Drawing.Size(460, 250);
            this.rangerMountPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.rangerMountPictBox.TabIndex = 2;
            this.rangerMountPictBox.TabStop = false;
            // 
            // grpMount
            // 
            this.grpMount.Controls.Add(this.btnNonStdMount);
            this.grpMount.Controls.Add(this.btnStdMount);
            this.grpMount.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpMount.Location = new System.Drawing.Point(498, 180);
            this.grpMount.Name = "grpMount";
            this.grpMount.Size = new System.Drawing.Size(361, 60);
            this.grpMount.TabIndex = 3;
            this.grpMount.TabStop = false;
            this.grpMount.Text = "RangeFinder Mount";
            // 
            // btnStdMount
            // 
            this.btnStdMount.AutoSize = true;
            this.btnStdMount.Location = new System.Drawing.Point(15, 25);
            this.btnStdMount.Name = "btnStdMount";
            this.btnStdMount.Size = new System.Drawing.Size(95, 23);
            this.btnStdMount.TabIndex = 0;
            this.btnStdMount.TabStop = true;
            this.btnStdMount.Text = "Standard";
            this.btnStdMount.UseVisualStyleBackColor = true;
            this.btnStdMount.CheckedChanged += new System.EventHandler(this.btnMount_CheckedChanged);
            // 
            // btnNonStdMount
            // 
            this.btnNonStdMount.AutoSize = true;
            this.btnNonStdMount.Location = new System.Drawing.Point(160, 25);
            this.btnNonStdMount.Name = "btnNonStdMount";
            this.btnNonStdMount.Size = new System.Drawing.Size(130, 23);
            this.btnNonStdMount.TabIndex = 1;
            this.btnNonStdMount.TabStop = true;
            this.btnNonStdMount.Text = "Non-standard";
            this.btnNonStdMount.UseVisualStyleBackColor = true;
            this.btnNonStdMount.CheckedChanged += new System.EventHandler(this.btnMount_CheckedChanged);
            // 
            // lblMountInfo
            // 
            this.lblMountInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMountInfo.Location = new System.Drawing.Point(498, 255);
            this.lblMountInfo.Name = "lblMountInfo";
            this.lblMountInfo.Size = new System.Drawing.Size(361, 175);
            this.lblMountInfo.TabIndex = 4;
            this.lblMountInfo.Text = "Info";
            // 
            // lblHeight
            // 
            this.lblHeight.AutoSize = true;
            this.lblHeight.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHeight.Location = new System.Drawing.Point(12, 448);
            this.lblHeight.Name = "lblHeight";
            this.lblHeight.Size = new System.Drawing.Size(214, 19);
            this.lblHeight.TabIndex = 5;
            this.lblHeight.Text = "H: Height above Conveyor";
            // 
            // txtHeight
            // 
            this.txtHeight.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtHeight.Location = new System.Drawing.Point(240, 444);
            this.txtHeight.Name = "txtHeight";
            this.txtHeight.Size = new System.Drawing.Size(90, 27);
            this.txtHeight.TabIndex = 6;
            this.txtHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtHeight.TextChanged += new System.EventHandler(this.txtHeight_TextChanged);
            // 
            // lblHeightUnits
            // 
            this.lblHeightUnits.AutoSize = true;
            this.lblHeightUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHeightUnits.Location = new System.Drawing.Point(336, 448);
            this.lblHeightUnits.Name = "lblHeightUnits";
            this.lblHeightUnits.Size = new System.Drawing.Size(43, 19);
            this.lblHeightUnits.TabIndex = 7;
            this.lblHeightUnits.Text = "units";
            // 
            // btnReadHeight
            // 
            this.btnReadHeight.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnReadHeight.Location = new System.Drawing.Point(420, 441);
            this.btnReadHeight.Name = "btnReadHeight";
            this.btnReadHeight.Size = new System.Drawing.Size(200, 33);
            this.btnReadHeight.TabIndex = 8;
            this.btnReadHeight.Text = "Read from RangeFinder";
            this.btnReadHeight.UseVisualStyleBackColor = true;
            this.btnReadHeight.Click += new System.EventHandler(this.btnReadHeight_Click);
            // 
            // lblLiveHeight
            // 
            this.lblLiveHeight.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLiveHeight.Location = new System.Drawing.Point(12, 490);
            this.lblLiveHeight.Name = "lblLiveHeight";
            this.lblLiveHeight.Size = new System.Drawing.Size(847, 50);
            this.lblLiveHeight.TabIndex = 9;
            // 
            // hdrRFMount
            // 
            this.hdrRFMount.BackColor = System.Drawing.SystemColors.Control;
            this.hdrRFMount.CausesValidation = false;
            this.hdrRFMount.Description = "Set how the RangeFinder is mounted and its height above the Conveyor.";
            this.hdrRFMount.Dock = System.Windows.Forms.DockStyle.Top;
            this.hdrRFMount.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.RangeFinderIcon;
            this.hdrRFMount.Location = new System.Drawing.Point(0, 0);
            this.hdrRFMount.Name = "hdrRFMount";
            this.hdrRFMount.Size = new System.Drawing.Size(871, 64);
            this.hdrRFMount.TabIndex = 0;
            this.hdrRFMount.Title = "RangeFinder Mounting";
            // 
            // RFConveyorROIWizPg
            // 
            this.RFConveyorROIWizPg.Controls.Add(this.btnHeightMap);
            this.RFConveyorROIWizPg.Controls.Add(this.lblLiveEdges);
            this.RFConveyorROIWizPg.Controls.Add(this.btnTeachRight);
            this.RFConveyorROIWizPg.Controls.Add(this.lblRightEdgeUnits);
            this.RFConveyorROIWizPg.Controls.Add(this.txtRightEdge);
            this.RFConveyorROIWizPg.Controls.Add(this.lblRightEdge);
            this.RFConveyorROIWizPg.Controls.Add(this.btnTeachLeft);
            this.RFConveyorROIWizPg.Controls.Add(this.lblLeftEdgeUnits);
            this.RFConveyorROIWizPg.Controls.Add(this.txtLeftEdge);
            this.RFConveyorROIWizPg.Controls.Add(this.lblLeftEdge);
            this.RFConveyorROIWizPg.Controls.Add(this.conveyorROIPictBox);
            this.RFConveyorROIWizPg.Controls.Add(this.teachROIPictBox);
            this.RFConveyorROIWizPg.Controls.Add(this.lblROIInstr);
            this.RFConveyorROIWizPg.Controls.Add(this.hdrRFConveyorROI);
            this.RFConveyorROIWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.RFConveyorROIWizPg.IsFinishPage = false;
            this.RFConveyorROIWizPg.Location = new System.Drawing.Point(0, 0);
            this.RFConveyorROIWizPg.Name = "RFConveyorROIWizPg";
            this.RFConveyorROIWizPg.Size = new System.Drawing.Size(871, 553);
            this.RFConveyorROIWizPg.TabIndex = 3;
            this.RFConveyorROIWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.RFConveyorROIWizPg_CloseFromNext);
            this.RFConveyorROIWizPg.ShowFromBack += new System.EventHandler(this.RFConveyorROIWizPg_Show);
            this.RFConveyorROIWizPg.ShowFromNext += new System.EventHandler(this.RFConveyorROIWizPg_Show);
            // 
            // lblROIInstr
            // 
            this.lblROIInstr.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblROIInstr.Location = new System.Drawing.Point(12, 73);
            this.lblROIInstr.Name = "lblROIInstr";
            this.lblROIInstr.Size = new System.Drawing.Size(847, 100);
            this.lblROIInstr.TabIndex = 1;
            this.lblROIInstr.Text = "Instructions: ";
            // 
            // teachROIPictBox
            // 
            this.teachROIPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.teachROIPictBox.Location = new System.Drawing.Point(12, 180);
            this.teachROIPictBox.Name = "teachROIPictBox";
            this.teachROIPictBox.Size = new System.Drawing.Size(420, 250);
            this.teachROIPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.teachROIPictBox.TabIndex = 2;
            this.teachROIPictBox.TabStop = false;
            // 
            // conveyorROIPictBox
            // 
            this.conveyorROIPictBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.conveyorROIPictBox.Location = new System.Drawing.Point(439, 180);
            this.conveyorROIPictBox.Name = "conveyorROIPictBox";
            this.conveyorROIPictBox.Size = new System.Drawing.Size(420, 250);
            this.conveyorROIPictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.conveyorROIPictBox.TabIndex = 3;
            this.conveyorROIPictBox.TabStop = false;
            // 
            // lblLeftEdge
            // 
            this.lblLeftEdge.AutoSize = true;
            this.lblLeftEdge.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLeftEdge.Location = new System.Drawing.Point(12, 448);
            this.lblLeftEdge.Name = "lblLeftEdge";
            this.lblLeftEdge.Size = new System.Drawing.Size(80, 19);
            this.lblLeftEdge.TabIndex = 4;
            this.lblLeftEdge.Text = "Left Edge";
            // 
            // txtLeftEdge
            // 
            this.txtLeftEdge.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtLeftEdge.Location = new System.Drawing.Point(120, 444);
            this.txtLeftEdge.Name = "txtLeftEdge";
            this.txtLeftEdge.Size = new System.Drawing.Size(90, 27);
            this.txtLeftEdge.TabIndex = 5;
            this.txtLeftEdge.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtLeftEdge.TextChanged += new System.EventHandler(this.txtLeftEdge_TextChanged);
            this.txtLeftEdge.Enter += new System.EventHandler(this.txtLeftEdge_Enter);
            // 
            // lblLeftEdgeUnits
            // 
            this.lblLeftEdgeUnits.AutoSize = true;
            this.lblLeftEdgeUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLeftEdgeUnits.Location = new System.Drawing.Point(216, 448);
            this.lblLeftEdgeUnits.Name = "lblLeftEdgeUnits";
            this.lblLeftEdgeUnits.Size = new System.Drawing.Size(43, 19);
            this.lblLeftEdgeUnits.TabIndex = 6;
            this.lblLeftEdgeUnits.Text = "units";
            // 
            // btnTeachLeft
            // 
            this.btnTeachLeft.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTeachLeft.Location = new System.Drawing.Point(280, 441);
            this.btnTeachLeft.Name = "btnTeachLeft";
            this.btnTeachLeft.Size = new System.Drawing.Size(130, 33);
            this.btnTeachLeft.TabIndex = 7;
            this.btnTeachLeft.Text = "Teach Left";
            this.btnTeachLeft.UseVisualStyleBackColor = true;
            this.btnTeachLeft.Click += new System.EventHandler(this.btnTeachLeft_Click);
            // 
            // lblRightEdge
            // 
            this.lblRightEdge.AutoSize = true;
            this.lblRightEdge.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRightEdge.Location = new System.Drawing.Point(439, 448);
            this.lblRightEdge.Name = "lblRightEdge";
            this.lblRightEdge.Size = new System.Drawing.Size(91, 19);
            this.lblRightEdge.TabIndex = 8;
            this.lblRightEdge.Text = "Right Edge";
            // 
            // txtRightEdge
            // 
            this.txtRightEdge.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtRightEdge.Location = new System.Drawing.Point(547, 444);
            this.txtRightEdge.Name = "txtRightEdge";
            this.txtRightEdge.Size = new System.Drawing.Size(90, 27);
            this.txtRightEdge.TabIndex = 9;
            this.txtRightEdge.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtRightEdge.TextChanged += new System.EventHandler(this.txtRightEdge_TextChanged);
            this.txtRightEdge.Enter += new System.EventHandler(this.txtRightEdge_Enter);
            // 
            // lblRightEdgeUnits
            // 
            this.lblRightEdgeUnits.AutoSize = true;
            this.lblRightEdgeUnits.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRightEdgeUnits.Location = new System.Drawing.Point(643, 448);
            this.lblRightEdgeUnits.Name = "lblRightEdgeUnits";
            this.lblRightEdgeUnits.Size = new System.Drawing.Size(43, 19);
            this.lblRightEdgeUnits.TabIndex = 10;
            this.lblRightEdgeUnits.Text = "units";
            // 
            // btnTeachRight
            // 
            this.btnTeachRight.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTeachRight.Location = new System.Drawing.Point(707, 441);
            this.btnTeachRight.Name = "btnTeachRight";
            this.btnTeachRight.Size = new System.Drawing.Size(130, 33);
            this.btnTeachRight.TabIndex = 11;
            this.btnTeachRight.Text = "Teach Right";
            this.btnTeachRight.UseVisualStyleBackColor = true;
            this.btnTeachRight.Click += new System.EventHandler(this.btnTeachRight_Click);
            // 
            // lblLiveEdges
            // 
            this.lblLiveEdges.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLiveEdges.Location = new System.Drawing.Point(12, 490);
            this.lblLiveEdges.Name = "lblLiveEdges";
            this.lblLiveEdges.Size = new System.Drawing.Size(630, 50);
            this.lblLiveEdges.TabIndex = 12;
            // 
            // btnHeightMap
            // 
            this.btnHeightMap.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHeightMap.Location = new System.Drawing.Point(659, 490);
            this.btnHeightMap.Name = "btnHeightMap";
            this.btnHeightMap.Size = new System.Drawing.Size(178, 33);
            this.btnHeightMap.TabIndex = 13;
            this.btnHeightMap.Text = "Height Map...";
            this.btnHeightMap.UseVisualStyleBackColor = true;
            this.btnHeightMap.Click += new System.EventHandler(this.btnHeightMap_Click);
            // 
            // hdrRFConveyorROI
            // 
            this.hdrRFConveyorROI.BackColor = System.Drawing.SystemColors.Control;
            this.hdrRFConveyorROI.CausesValidation = false;
            this.hdrRFConveyorROI.Description = "Set the left and right edges of the Conveyor region the RangeFinder measures.";
            this.hdrRFConveyorROI.Dock = System.Windows.Forms.DockStyle.Top;
            this.hdrRFConveyorROI.Image = ZALDETIA.AV6010.InstallApp.Properties.Resources.RangeFinderIcon;
            this.hdrRFConveyorROI.Location = new System.Drawing.Point(0, 0);
            this.hdrRFConveyorROI.Name = "hdrRFConveyorROI";
            this.hdrRFConveyorROI.Size = new System.Drawing.Size(871, 64);
            this.hdrRFConveyorROI.TabIndex = 0;
            this.hdrRFConveyorROI.Title = "Conveyor Region";
            // 
            // RFFinishWizPg
            // 
            this.RFFinishWizPg.Controls.Add(this.infoContainer1);
            this.RFFinishWizPg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.RFFinishWizPg.IsFinishPage = true;
            this.RFFinishWizPg.Location = new System.Drawing.Point(0, 0);
            this.RFFinishWizPg.Name = "RFFinishWizPg";
            this.RFFinishWizPg.Size = new System.Drawing.Size(871, 553);
            this.RFFinishWizPg.TabIndex = 4;
            this.RFFinishWizPg.CloseFromNext += new Gui.Wizard.PageEventHandler(this.RFFinishWizPg_CloseFromNext);
            this.RFFinishWizPg.ShowFromNext += new System.EventHandler(this.RFFinishWizPg_ShowFromNext);
            // 
            // infoContainer1
            // 
            this.infoContainer1.BackColor = System.Drawing.Color.White;
            this.infoContainer1.Controls.Add(this.lblFinishPgInstructions);
            this.infoContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.infoContainer1.Location = new System.Drawing.Point(0, 0);
            this.infoContainer1.Name = "infoContainer1";
            this.infoContainer1.PageTitle = "Completing the RangeFinder Configuration Wizard";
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
            // errorProviderRangerWiz
            // 
            this.errorProviderRangerWiz.ContainerControl = this;
            // 
            // liveDataTimer
            // 
            this.liveDataTimer.Enabled = true;
            this.liveDataTimer.Interval = 250;
            this.liveDataTimer.Tick += new System.EventHandler(this.liveDataTimer_Tick);
            // 
            // RangerWizardForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(871, 601);
            this.Controls.Add(this.wizard1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ZALDETIA.AV6010.InstallApp.Properties.Resources.TeltaDex;
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.MaximizeBox = false;
            this.Name = "RangerWizardForm";
            this.Text = "RangeFinder Install Wizard";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.RangerWizardForm_FormClosed);
            this.wizard1.ResumeLayout(false);
            this.RFStartWizPg.ResumeLayout(false);
            this.RFMountWizPg.ResumeLayout(false);
            this.RFMountWizPg.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rangerMountPictBox)).EndInit();
            this.grpMount.ResumeLayout(false);
            this.grpMount.PerformLayout();
            this.RFConveyorROIWizPg.ResumeLayout(false);
            this.RFConveyorROIWizPg.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.teachROIPictBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.conveyorROIPictBox)).EndInit();
            this.RFFinishWizPg.ResumeLayout(false);
            this.infoContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderRangerWiz)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
