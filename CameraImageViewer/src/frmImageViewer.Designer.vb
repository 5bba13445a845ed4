<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImageViewer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImageViewer))
        Me.ctlImagePicture = New System.Windows.Forms.PictureBox()
        Me.lblPixelX = New System.Windows.Forms.Label()
        Me.lblPixelY = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnSaveImage = New System.Windows.Forms.Button()
        Me.btnListen = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ActionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateHistogramToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFocusImagesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblCameraIPAddr = New System.Windows.Forms.Label()
        Me.ctlDataRxTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ctlImageDataRx = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblLocalIPAddr = New System.Windows.Forms.Label()
        Me.lblFocusScore = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.DescColumnHdr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Tab1ColumnHdr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Tab2ColumnHdr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Tab3ColumnHdr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Tab4ColumnHdr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblCurrentFSMPos = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtFixedGain = New System.Windows.Forms.TextBox()
        Me.ctlSetVideoGainBtn = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ctlFixedVideoGain = New System.Windows.Forms.RadioButton()
        Me.ctlCompVideoGain = New System.Windows.Forms.RadioButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.FocusTabPage = New System.Windows.Forms.TabPage()
        Me.ctlUseGainCompensation = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtFWD = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ctlRangerFocusBtn = New System.Windows.Forms.RadioButton()
        Me.txtFocusDist = New System.Windows.Forms.TextBox()
        Me.ctlFixedFocusBtn = New System.Windows.Forms.RadioButton()
        Me.ctlSetFWDBtn = New System.Windows.Forms.Button()
        Me.ctlSetFocusBtn = New System.Windows.Forms.Button()
        Me.GainTabPage = New System.Windows.Forms.TabPage()
        Me.ctlGetHeaderTableBtn = New System.Windows.Forms.Button()
        Me.ctlGetVideoGainTableBtn = New System.Windows.Forms.Button()
        Me.CalibrateTabPage = New System.Windows.Forms.TabPage()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblFSMPosition = New System.Windows.Forms.Label()
        Me.lblVerticalHt = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LargeDecBoxAngleBtn = New System.Windows.Forms.Button()
        Me.txtReadAngle = New System.Windows.Forms.TextBox()
        Me.SmallDecBoxAngleBtn = New System.Windows.Forms.Button()
        Me.SetReadAngleBtn = New System.Windows.Forms.Button()
        Me.LargeIncBoxAngleBtn = New System.Windows.Forms.Button()
        Me.SmallIncBoxAngleBtn = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LargeDecBoxHtBtn = New System.Windows.Forms.Button()
        Me.SmallDecBoxHtBtn = New System.Windows.Forms.Button()
        Me.LargeIncBoxHtBtn = New System.Windows.Forms.Button()
        Me.SmallIncBoxHtBtn = New System.Windows.Forms.Button()
        Me.SetBoxHtBtn = New System.Windows.Forms.Button()
        Me.txtCameraFWDInInch = New System.Windows.Forms.TextBox()
        Me.txtBoxHtInInches = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ctlOScopeDisplay = New OScopeCtrlLib.OScopeCtrlLib()
        CType(Me.ctlImagePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.ctlImageDataRx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.FocusTabPage.SuspendLayout()
        Me.GainTabPage.SuspendLayout()
        Me.CalibrateTabPage.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlImagePicture
        '
        Me.ctlImagePicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctlImagePicture.ErrorImage = Nothing
        Me.ctlImagePicture.InitialImage = Nothing
        Me.ctlImagePicture.Location = New System.Drawing.Point(21, 222)
        Me.ctlImagePicture.Name = "ctlImagePicture"
        Me.ctlImagePicture.Size = New System.Drawing.Size(870, 148)
        Me.ctlImagePicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ctlImagePicture.TabIndex = 0
        Me.ctlImagePicture.TabStop = False
        '
        'lblPixelX
        '
        Me.lblPixelX.AutoSize = True
        Me.lblPixelX.Location = New System.Drawing.Point(919, 274)
        Me.lblPixelX.Name = "lblPixelX"
        Me.lblPixelX.Size = New System.Drawing.Size(20, 13)
        Me.lblPixelX.TabIndex = 2
        Me.lblPixelX.Text = "X: "
        '
        'lblPixelY
        '
        Me.lblPixelY.AutoSize = True
        Me.lblPixelY.Location = New System.Drawing.Point(919, 312)
        Me.lblPixelY.Name = "lblPixelY"
        Me.lblPixelY.Size = New System.Drawing.Size(20, 13)
        Me.lblPixelY.TabIndex = 3
        Me.lblPixelY.Text = "Y: "
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 40
        '
        'btnSaveImage
        '
        Me.btnSaveImage.Location = New System.Drawing.Point(14, 125)
        Me.btnSaveImage.Name = "btnSaveImage"
        Me.btnSaveImage.Size = New System.Drawing.Size(148, 54)
        Me.btnSaveImage.TabIndex = 4
        Me.btnSaveImage.Text = "Save Image"
        Me.btnSaveImage.UseVisualStyleBackColor = True
        '
        'btnListen
        '
        Me.btnListen.Location = New System.Drawing.Point(14, 30)
        Me.btnListen.Name = "btnListen"
        Me.btnListen.Size = New System.Drawing.Size(148, 54)
        Me.btnListen.TabIndex = 5
        Me.btnListen.Text = "Start Image Display"
        Me.btnListen.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ActionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1014, 24)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ActionsToolStripMenuItem
        '
        Me.ActionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateHistogramToolStripMenuItem, Me.SaveFocusImagesToolStripMenuItem})
        Me.ActionsToolStripMenuItem.Name = "ActionsToolStripMenuItem"
        Me.ActionsToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.ActionsToolStripMenuItem.Text = "Actions"
        '
        'CreateHistogramToolStripMenuItem
        '
        Me.CreateHistogramToolStripMenuItem.Name = "CreateHistogramToolStripMenuItem"
        Me.CreateHistogramToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.CreateHistogramToolStripMenuItem.Text = "Create Histogram"
        Me.CreateHistogramToolStripMenuItem.ToolTipText = "Creates a histogram of image data"
        '
        'SaveFocusImagesToolStripMenuItem
        '
        Me.SaveFocusImagesToolStripMenuItem.Name = "SaveFocusImagesToolStripMenuItem"
        Me.SaveFocusImagesToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.SaveFocusImagesToolStripMenuItem.Text = "Save Focus Images"
        Me.SaveFocusImagesToolStripMenuItem.ToolTipText = "Collects images at user specifed focus distances"
        '
        'lblCameraIPAddr
        '
        Me.lblCameraIPAddr.AutoSize = True
        Me.lblCameraIPAddr.Location = New System.Drawing.Point(704, 142)
        Me.lblCameraIPAddr.Name = "lblCameraIPAddr"
        Me.lblCameraIPAddr.Size = New System.Drawing.Size(103, 13)
        Me.lblCameraIPAddr.TabIndex = 7
        Me.lblCameraIPAddr.Text = "Camera IP Address: "
        '
        'ctlDataRxTimer
        '
        Me.ctlDataRxTimer.Enabled = True
        Me.ctlDataRxTimer.Interval = 150
        '
        'ctlImageDataRx
        '
        Me.ctlImageDataRx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctlImageDataRx.Location = New System.Drawing.Point(707, 189)
        Me.ctlImageDataRx.Name = "ctlImageDataRx"
        Me.ctlImageDataRx.Size = New System.Drawing.Size(15, 15)
        Me.ctlImageDataRx.TabIndex = 9
        Me.ctlImageDataRx.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(729, 190)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Image Data Rx"
        '
        'lblLocalIPAddr
        '
        Me.lblLocalIPAddr.AutoSize = True
        Me.lblLocalIPAddr.Location = New System.Drawing.Point(704, 166)
        Me.lblLocalIPAddr.Name = "lblLocalIPAddr"
        Me.lblLocalIPAddr.Size = New System.Drawing.Size(93, 13)
        Me.lblLocalIPAddr.TabIndex = 11
        Me.lblLocalIPAddr.Text = "Local IP Address: "
        '
        'lblFocusScore
        '
        Me.lblFocusScore.AutoSize = True
        Me.lblFocusScore.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFocusScore.Location = New System.Drawing.Point(28, 57)
        Me.lblFocusScore.Name = "lblFocusScore"
        Me.lblFocusScore.Size = New System.Drawing.Size(65, 24)
        Me.lblFocusScore.TabIndex = 12
        Me.lblFocusScore.Text = "999.99"
        Me.lblFocusScore.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblFocusScore)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(892, 463)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(117, 100)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Focus Score"
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DescColumnHdr, Me.Tab1ColumnHdr, Me.Tab2ColumnHdr, Me.Tab3ColumnHdr, Me.Tab4ColumnHdr})
        Me.ListView1.Location = New System.Drawing.Point(702, 30)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(308, 74)
        Me.ListView1.TabIndex = 18
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'DescColumnHdr
        '
        Me.DescColumnHdr.Text = "Type"
        '
        'Tab1ColumnHdr
        '
        Me.Tab1ColumnHdr.Text = "Tab #1"
        Me.Tab1ColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Tab2ColumnHdr
        '
        Me.Tab2ColumnHdr.Text = "Tab #2"
        Me.Tab2ColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Tab3ColumnHdr
        '
        Me.Tab3ColumnHdr.Text = "Tab #3"
        Me.Tab3ColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Tab4ColumnHdr
        '
        Me.Tab4ColumnHdr.Text = "Tab #4"
        Me.Tab4ColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Tab4ColumnHdr.Width = 59
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(704, 109)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(305, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Note: Tap values are computed between pixels 3968 and 4223"
        '
        'lblCurrentFSMPos
        '
        Me.lblCurrentFSMPos.AutoSize = True
        Me.lblCurrentFSMPos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentFSMPos.Location = New System.Drawing.Point(14, 122)
        Me.lblCurrentFSMPos.Name = "lblCurrentFSMPos"
        Me.lblCurrentFSMPos.Size = New System.Drawing.Size(139, 16)
        Me.lblCurrentFSMPos.TabIndex = 9
        Me.lblCurrentFSMPos.Text = "FSM Pos: 6000 counts"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(169, 63)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(53, 16)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "0 -> 255"
        '
        'txtFixedGain
        '
        Me.txtFixedGain.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFixedGain.Location = New System.Drawing.Point(114, 60)
        Me.txtFixedGain.Name = "txtFixedGain"
        Me.txtFixedGain.Size = New System.Drawing.Size(49, 22)
        Me.txtFixedGain.TabIndex = 6
        Me.txtFixedGain.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ctlSetVideoGainBtn
        '
        Me.ctlSetVideoGainBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlSetVideoGainBtn.Location = New System.Drawing.Point(15, 56)
        Me.ctlSetVideoGainBtn.Name = "ctlSetVideoGainBtn"
        Me.ctlSetVideoGainBtn.Size = New System.Drawing.Size(85, 30)
        Me.ctlSetVideoGainBtn.TabIndex = 3
        Me.ctlSetVideoGainBtn.Text = "Set Gain"
        Me.ctlSetVideoGainBtn.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(18, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 16)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Mode: "
        '
        'ctlFixedVideoGain
        '
        Me.ctlFixedVideoGain.AutoSize = True
        Me.ctlFixedVideoGain.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlFixedVideoGain.Location = New System.Drawing.Point(154, 19)
        Me.ctlFixedVideoGain.Name = "ctlFixedVideoGain"
        Me.ctlFixedVideoGain.Size = New System.Drawing.Size(59, 20)
        Me.ctlFixedVideoGain.TabIndex = 1
        Me.ctlFixedVideoGain.Text = "Fixed"
        Me.ctlFixedVideoGain.UseVisualStyleBackColor = True
        '
        'ctlCompVideoGain
        '
        Me.ctlCompVideoGain.AutoSize = True
        Me.ctlCompVideoGain.Checked = True
        Me.ctlCompVideoGain.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlCompVideoGain.Location = New System.Drawing.Point(74, 19)
        Me.ctlCompVideoGain.Name = "ctlCompVideoGain"
        Me.ctlCompVideoGain.Size = New System.Drawing.Size(70, 20)
        Me.ctlCompVideoGain.TabIndex = 0
        Me.ctlCompVideoGain.TabStop = True
        Me.ctlCompVideoGain.Text = "Normal"
        Me.ctlCompVideoGain.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.FocusTabPage)
        Me.TabControl1.Controls.Add(Me.GainTabPage)
        Me.TabControl1.Controls.Add(Me.CalibrateTabPage)
        Me.TabControl1.Location = New System.Drawing.Point(177, 30)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(510, 174)
        Me.TabControl1.TabIndex = 22
        '
        'FocusTabPage
        '
        Me.FocusTabPage.Controls.Add(Me.ctlUseGainCompensation)
        Me.FocusTabPage.Controls.Add(Me.Label5)
        Me.FocusTabPage.Controls.Add(Me.Label4)
        Me.FocusTabPage.Controls.Add(Me.lblCurrentFSMPos)
        Me.FocusTabPage.Controls.Add(Me.txtFWD)
        Me.FocusTabPage.Controls.Add(Me.Label3)
        Me.FocusTabPage.Controls.Add(Me.ctlRangerFocusBtn)
        Me.FocusTabPage.Controls.Add(Me.txtFocusDist)
        Me.FocusTabPage.Controls.Add(Me.ctlFixedFocusBtn)
        Me.FocusTabPage.Controls.Add(Me.ctlSetFWDBtn)
        Me.FocusTabPage.Controls.Add(Me.ctlSetFocusBtn)
        Me.FocusTabPage.Location = New System.Drawing.Point(4, 22)
        Me.FocusTabPage.Name = "FocusTabPage"
        Me.FocusTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.FocusTabPage.Size = New System.Drawing.Size(502, 148)
        Me.FocusTabPage.TabIndex = 0
        Me.FocusTabPage.Text = "Focus"
        Me.FocusTabPage.UseVisualStyleBackColor = True
        '
        'ctlUseGainCompensation
        '
        Me.ctlUseGainCompensation.AutoSize = True
        Me.ctlUseGainCompensation.Location = New System.Drawing.Point(259, 51)
        Me.ctlUseGainCompensation.Name = "ctlUseGainCompensation"
        Me.ctlUseGainCompensation.Size = New System.Drawing.Size(223, 17)
        Me.ctlUseGainCompensation.TabIndex = 10
        Me.ctlUseGainCompensation.Text = "Set Focus using video gain compensation"
        Me.ctlUseGainCompensation.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(14, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(129, 16)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Focus Data Source: "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(181, 86)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "inches"
        '
        'txtFWD
        '
        Me.txtFWD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFWD.Location = New System.Drawing.Point(115, 83)
        Me.txtFWD.Name = "txtFWD"
        Me.txtFWD.Size = New System.Drawing.Size(59, 22)
        Me.txtFWD.TabIndex = 6
        Me.txtFWD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(181, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "inches"
        '
        'ctlRangerFocusBtn
        '
        Me.ctlRangerFocusBtn.AutoSize = True
        Me.ctlRangerFocusBtn.Checked = True
        Me.ctlRangerFocusBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlRangerFocusBtn.Location = New System.Drawing.Point(153, 12)
        Me.ctlRangerFocusBtn.Name = "ctlRangerFocusBtn"
        Me.ctlRangerFocusBtn.Size = New System.Drawing.Size(71, 20)
        Me.ctlRangerFocusBtn.TabIndex = 0
        Me.ctlRangerFocusBtn.TabStop = True
        Me.ctlRangerFocusBtn.Text = "Ranger"
        Me.ctlRangerFocusBtn.UseVisualStyleBackColor = True
        '
        'txtFocusDist
        '
        Me.txtFocusDist.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFocusDist.Location = New System.Drawing.Point(115, 47)
        Me.txtFocusDist.Name = "txtFocusDist"
        Me.txtFocusDist.Size = New System.Drawing.Size(59, 22)
        Me.txtFocusDist.TabIndex = 4
        Me.txtFocusDist.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ctlFixedFocusBtn
        '
        Me.ctlFixedFocusBtn.AutoSize = True
        Me.ctlFixedFocusBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlFixedFocusBtn.Location = New System.Drawing.Point(239, 12)
        Me.ctlFixedFocusBtn.Name = "ctlFixedFocusBtn"
        Me.ctlFixedFocusBtn.Size = New System.Drawing.Size(59, 20)
        Me.ctlFixedFocusBtn.TabIndex = 1
        Me.ctlFixedFocusBtn.Text = "Fixed"
        Me.ctlFixedFocusBtn.UseVisualStyleBackColor = True
        '
        'ctlSetFWDBtn
        '
        Me.ctlSetFWDBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlSetFWDBtn.Location = New System.Drawing.Point(15, 79)
        Me.ctlSetFWDBtn.Name = "ctlSetFWDBtn"
        Me.ctlSetFWDBtn.Size = New System.Drawing.Size(85, 30)
        Me.ctlSetFWDBtn.TabIndex = 3
        Me.ctlSetFWDBtn.Text = "Set FWD"
        Me.ctlSetFWDBtn.UseVisualStyleBackColor = True
        '
        'ctlSetFocusBtn
        '
        Me.ctlSetFocusBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlSetFocusBtn.Location = New System.Drawing.Point(15, 43)
        Me.ctlSetFocusBtn.Name = "ctlSetFocusBtn"
        Me.ctlSetFocusBtn.Size = New System.Drawing.Size(85, 30)
        Me.ctlSetFocusBtn.TabIndex = 2
        Me.ctlSetFocusBtn.Text = "Set Focus"
        Me.ctlSetFocusBtn.UseVisualStyleBackColor = True
        '
        'GainTabPage
        '
        Me.GainTabPage.Controls.Add(Me.ctlGetHeaderTableBtn)
        Me.GainTabPage.Controls.Add(Me.ctlGetVideoGainTableBtn)
        Me.GainTabPage.Controls.Add(Me.Label7)
        Me.GainTabPage.Controls.Add(Me.txtFixedGain)
        Me.GainTabPage.Controls.Add(Me.ctlSetVideoGainBtn)
        Me.GainTabPage.Controls.Add(Me.ctlCompVideoGain)
        Me.GainTabPage.Controls.Add(Me.Label6)
        Me.GainTabPage.Controls.Add(Me.ctlFixedVideoGain)
        Me.GainTabPage.Location = New System.Drawing.Point(4, 22)
        Me.GainTabPage.Name = "GainTabPage"
        Me.GainTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.GainTabPage.Size = New System.Drawing.Size(502, 148)
        Me.GainTabPage.TabIndex = 1
        Me.GainTabPage.Text = "Video Gain"
        Me.GainTabPage.UseVisualStyleBackColor = True
        '
        'ctlGetHeaderTableBtn
        '
        Me.ctlGetHeaderTableBtn.Location = New System.Drawing.Point(15, 101)
        Me.ctlGetHeaderTableBtn.Name = "ctlGetHeaderTableBtn"
        Me.ctlGetHeaderTableBtn.Size = New System.Drawing.Size(85, 39)
        Me.ctlGetHeaderTableBtn.TabIndex = 9
        Me.ctlGetHeaderTableBtn.Text = "Get Header Table"
        Me.ctlGetHeaderTableBtn.UseVisualStyleBackColor = True
        '
        'ctlGetVideoGainTableBtn
        '
        Me.ctlGetVideoGainTableBtn.Location = New System.Drawing.Point(114, 101)
        Me.ctlGetVideoGainTableBtn.Name = "ctlGetVideoGainTableBtn"
        Me.ctlGetVideoGainTableBtn.Size = New System.Drawing.Size(85, 39)
        Me.ctlGetVideoGainTableBtn.TabIndex = 8
        Me.ctlGetVideoGainTableBtn.Text = "Get Video Gain Table"
        Me.ctlGetVideoGainTableBtn.UseVisualStyleBackColor = True
        Me.ctlGetVideoGainTableBtn.Visible = False
        '
        'CalibrateTabPage
        '
        Me.CalibrateTabPage.Controls.Add(Me.Label9)
        Me.CalibrateTabPage.Controls.Add(Me.lblFSMPosition)
        Me.CalibrateTabPage.Controls.Add(Me.lblVerticalHt)
        Me.CalibrateTabPage.Controls.Add(Me.GroupBox3)
        Me.CalibrateTabPage.Controls.Add(Me.GroupBox2)
        Me.CalibrateTabPage.Controls.Add(Me.txtBoxHtInInches)
        Me.CalibrateTabPage.Controls.Add(Me.Label8)
        Me.CalibrateTabPage.Location = New System.Drawing.Point(4, 22)
        Me.CalibrateTabPage.Name = "CalibrateTabPage"
        Me.CalibrateTabPage.Size = New System.Drawing.Size(502, 148)
        Me.CalibrateTabPage.TabIndex = 2
        Me.CalibrateTabPage.Text = "Calibrate"
        Me.CalibrateTabPage.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(36, 112)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(76, 16)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Box Height:"
        '
        'lblFSMPosition
        '
        Me.lblFSMPosition.AutoSize = True
        Me.lblFSMPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFSMPosition.Location = New System.Drawing.Point(268, 121)
        Me.lblFSMPosition.Name = "lblFSMPosition"
        Me.lblFSMPosition.Size = New System.Drawing.Size(163, 16)
        Me.lblFSMPosition.TabIndex = 14
        Me.lblFSMPosition.Text = "FSM Position: 1234 counts"
        '
        'lblVerticalHt
        '
        Me.lblVerticalHt.AutoSize = True
        Me.lblVerticalHt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVerticalHt.Location = New System.Drawing.Point(268, 94)
        Me.lblVerticalHt.Name = "lblVerticalHt"
        Me.lblVerticalHt.Size = New System.Drawing.Size(181, 16)
        Me.lblVerticalHt.TabIndex = 13
        Me.lblVerticalHt.Text = "Camera Z Pose: 110.2 inches"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.LargeDecBoxAngleBtn)
        Me.GroupBox3.Controls.Add(Me.txtReadAngle)
        Me.GroupBox3.Controls.Add(Me.SmallDecBoxAngleBtn)
        Me.GroupBox3.Controls.Add(Me.SetReadAngleBtn)
        Me.GroupBox3.Controls.Add(Me.LargeIncBoxAngleBtn)
        Me.GroupBox3.Controls.Add(Me.SmallIncBoxAngleBtn)
        Me.GroupBox3.Location = New System.Drawing.Point(268, 9)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(200, 75)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Read Angle (degrees)"
        '
        'LargeDecBoxAngleBtn
        '
        Me.LargeDecBoxAngleBtn.Location = New System.Drawing.Point(14, 47)
        Me.LargeDecBoxAngleBtn.Name = "LargeDecBoxAngleBtn"
        Me.LargeDecBoxAngleBtn.Size = New System.Drawing.Size(27, 23)
        Me.LargeDecBoxAngleBtn.TabIndex = 28
        Me.LargeDecBoxAngleBtn.Text = "<<"
        Me.LargeDecBoxAngleBtn.UseVisualStyleBackColor = True
        '
        'txtReadAngle
        '
        Me.txtReadAngle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReadAngle.Location = New System.Drawing.Point(72, 18)
        Me.txtReadAngle.Name = "txtReadAngle"
        Me.txtReadAngle.Size = New System.Drawing.Size(59, 22)
        Me.txtReadAngle.TabIndex = 23
        Me.txtReadAngle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'SmallDecBoxAngleBtn
        '
        Me.SmallDecBoxAngleBtn.Location = New System.Drawing.Point(49, 47)
        Me.SmallDecBoxAngleBtn.Name = "SmallDecBoxAngleBtn"
        Me.SmallDecBoxAngleBtn.Size = New System.Drawing.Size(27, 23)
        Me.SmallDecBoxAngleBtn.TabIndex = 27
        Me.SmallDecBoxAngleBtn.Text = "<"
        Me.SmallDecBoxAngleBtn.UseVisualStyleBackColor = True
        '
        'SetReadAngleBtn
        '
        Me.SetReadAngleBtn.Location = New System.Drawing.Point(84, 47)
        Me.SetReadAngleBtn.Name = "SetReadAngleBtn"
        Me.SetReadAngleBtn.Size = New System.Drawing.Size(35, 23)
        Me.SetReadAngleBtn.TabIndex = 24
        Me.SetReadAngleBtn.Text = "Set"
        Me.SetReadAngleBtn.UseVisualStyleBackColor = True
        '
        'LargeIncBoxAngleBtn
        '
        Me.LargeIncBoxAngleBtn.Location = New System.Drawing.Point(162, 47)
        Me.LargeIncBoxAngleBtn.Name = "LargeIncBoxAngleBtn"
        Me.LargeIncBoxAngleBtn.Size = New System.Drawing.Size(27, 23)
        Me.LargeIncBoxAngleBtn.TabIndex = 26
        Me.LargeIncBoxAngleBtn.Text = ">>"
        Me.LargeIncBoxAngleBtn.UseVisualStyleBackColor = True
        '
        'SmallIncBoxAngleBtn
        '
        Me.SmallIncBoxAngleBtn.Location = New System.Drawing.Point(127, 47)
        Me.SmallIncBoxAngleBtn.Name = "SmallIncBoxAngleBtn"
        Me.SmallIncBoxAngleBtn.Size = New System.Drawing.Size(27, 23)
        Me.SmallIncBoxAngleBtn.TabIndex = 25
        Me.SmallIncBoxAngleBtn.Text = ">"
        Me.SmallIncBoxAngleBtn.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LargeDecBoxHtBtn)
        Me.GroupBox2.Controls.Add(Me.SmallDecBoxHtBtn)
        Me.GroupBox2.Controls.Add(Me.LargeIncBoxHtBtn)
        Me.GroupBox2.Controls.Add(Me.SmallIncBoxHtBtn)
        Me.GroupBox2.Controls.Add(Me.SetBoxHtBtn)
        Me.GroupBox2.Controls.Add(Me.txtCameraFWDInInch)
        Me.GroupBox2.Location = New System.Drawing.Point(26, 9)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 75)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Conveyor Far Focus (inches)"
        '
        'LargeDecBoxHtBtn
        '
        Me.LargeDecBoxHtBtn.Location = New System.Drawing.Point(13, 48)
        Me.LargeDecBoxHtBtn.Name = "LargeDecBoxHtBtn"
        Me.LargeDecBoxHtBtn.Size = New System.Drawing.Size(27, 23)
        Me.LargeDecBoxHtBtn.TabIndex = 5
        Me.LargeDecBoxHtBtn.Text = "<<"
        Me.LargeDecBoxHtBtn.UseVisualStyleBackColor = True
        '
        'SmallDecBoxHtBtn
        '
        Me.SmallDecBoxHtBtn.Location = New System.Drawing.Point(48, 48)
        Me.SmallDecBoxHtBtn.Name = "SmallDecBoxHtBtn"
        Me.SmallDecBoxHtBtn.Size = New System.Drawing.Size(27, 23)
        Me.SmallDecBoxHtBtn.TabIndex = 4
        Me.SmallDecBoxHtBtn.Text = "<"
        Me.SmallDecBoxHtBtn.UseVisualStyleBackColor = True
        '
        'LargeIncBoxHtBtn
        '
        Me.LargeIncBoxHtBtn.Location = New System.Drawing.Point(161, 48)
        Me.LargeIncBoxHtBtn.Name = "LargeIncBoxHtBtn"
        Me.LargeIncBoxHtBtn.Size = New System.Drawing.Size(27, 23)
        Me.LargeIncBoxHtBtn.TabIndex = 3
        Me.LargeIncBoxHtBtn.Text = ">>"
        Me.LargeIncBoxHtBtn.UseVisualStyleBackColor = True
        '
        'SmallIncBoxHtBtn
        '
        Me.SmallIncBoxHtBtn.Location = New System.Drawing.Point(126, 48)
        Me.SmallIncBoxHtBtn.Name = "SmallIncBoxHtBtn"
        Me.SmallIncBoxHtBtn.Size = New System.Drawing.Size(27, 23)
        Me.SmallIncBoxHtBtn.TabIndex = 2
        Me.SmallIncBoxHtBtn.Text = ">"
        Me.SmallIncBoxHtBtn.UseVisualStyleBackColor = True
        '
        'SetBoxHtBtn
        '
        Me.SetBoxHtBtn.Location = New System.Drawing.Point(83, 48)
        Me.SetBoxHtBtn.Name = "SetBoxHtBtn"
        Me.SetBoxHtBtn.Size = New System.Drawing.Size(35, 23)
        Me.SetBoxHtBtn.TabIndex = 1
        Me.SetBoxHtBtn.Text = "Set"
        Me.SetBoxHtBtn.UseVisualStyleBackColor = True
        '
        'txtCameraFWDInInch
        '
        Me.txtCameraFWDInInch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCameraFWDInInch.Location = New System.Drawing.Point(71, 18)
        Me.txtCameraFWDInInch.Name = "txtCameraFWDInInch"
        Me.txtCameraFWDInInch.Size = New System.Drawing.Size(59, 22)
        Me.txtCameraFWDInInch.TabIndex = 9
        Me.txtCameraFWDInInch.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtBoxHtInInches
        '
        Me.txtBoxHtInInches.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBoxHtInInches.Location = New System.Drawing.Point(116, 109)
        Me.txtBoxHtInInches.Name = "txtBoxHtInInches"
        Me.txtBoxHtInInches.Size = New System.Drawing.Size(59, 22)
        Me.txtBoxHtInInches.TabIndex = 0
        Me.txtBoxHtInInches.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(179, 112)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(47, 16)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "inches"
        '
        'ctlOScopeDisplay
        '
        Me.ctlOScopeDisplay.Location = New System.Drawing.Point(21, 371)
        Me.ctlOScopeDisplay.Name = "ctlOScopeDisplay"
        Me.ctlOScopeDisplay.Size = New System.Drawing.Size(896, 341)
        Me.ctlOScopeDisplay.TabIndex = 1
        '
        'frmImageViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1014, 721)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblLocalIPAddr)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ctlImageDataRx)
        Me.Controls.Add(Me.lblCameraIPAddr)
        Me.Controls.Add(Me.btnListen)
        Me.Controls.Add(Me.btnSaveImage)
        Me.Controls.Add(Me.lblPixelY)
        Me.Controls.Add(Me.lblPixelX)
        Me.Controls.Add(Me.ctlOScopeDisplay)
        Me.Controls.Add(Me.ctlImagePicture)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmImageViewer"
        Me.Text = "AV6010 Camera Image Viewer"
        CType(Me.ctlImagePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.ctlImageDataRx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.FocusTabPage.ResumeLayout(False)
        Me.FocusTabPage.PerformLayout()
        Me.GainTabPage.ResumeLayout(False)
        Me.GainTabPage.PerformLayout()
        Me.CalibrateTabPage.ResumeLayout(False)
        Me.CalibrateTabPage.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ctlImagePicture As System.Windows.Forms.PictureBox
    Friend WithEvents ctlOScopeDisplay As OScopeCtrlLib.OScopeCtrlLib
    Friend WithEvents lblPixelX As System.Windows.Forms.Label
    Friend WithEvents lblPixelY As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnSaveImage As System.Windows.Forms.Button
    Friend WithEvents btnListen As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ActionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreateHistogramToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblCameraIPAddr As System.Windows.Forms.Label
    Friend WithEvents ctlDataRxTimer As System.Windows.Forms.Timer
    Friend WithEvents ctlImageDataRx As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLocalIPAddr As System.Windows.Forms.Label
    Friend WithEvents SaveFocusImagesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblFocusScore As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents Tab1ColumnHdr As System.Windows.Forms.ColumnHeader
    Friend WithEvents Tab2ColumnHdr As System.Windows.Forms.ColumnHeader
    Friend WithEvents Tab3ColumnHdr As System.Windows.Forms.ColumnHeader
    Friend WithEvents Tab4ColumnHdr As System.Windows.Forms.ColumnHeader
    Friend WithEvents DescColumnHdr As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentFSMPos As System.Windows.Forms.Label
    Friend WithEvents ctlFixedVideoGain As System.Windows.Forms.RadioButton
    Friend WithEvents ctlCompVideoGain As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtFixedGain As System.Windows.Forms.TextBox
    Friend WithEvents ctlSetVideoGainBtn As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents FocusTabPage As System.Windows.Forms.TabPage
    Friend WithEvents GainTabPage As System.Windows.Forms.TabPage
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtFWD As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtFocusDist As System.Windows.Forms.TextBox
    Friend WithEvents ctlSetFWDBtn As System.Windows.Forms.Button
    Friend WithEvents ctlSetFocusBtn As System.Windows.Forms.Button
    Friend WithEvents ctlFixedFocusBtn As System.Windows.Forms.RadioButton
    Friend WithEvents ctlRangerFocusBtn As System.Windows.Forms.RadioButton
    Friend WithEvents CalibrateTabPage As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtBoxHtInInches As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtCameraFWDInInch As System.Windows.Forms.TextBox
    Friend WithEvents SmallIncBoxHtBtn As System.Windows.Forms.Button
    Friend WithEvents SetBoxHtBtn As System.Windows.Forms.Button
    Friend WithEvents LargeDecBoxHtBtn As System.Windows.Forms.Button
    Friend WithEvents SmallDecBoxHtBtn As System.Windows.Forms.Button
    Friend WithEvents LargeIncBoxHtBtn As System.Windows.Forms.Button
    Friend WithEvents lblVerticalHt As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LargeDecBoxAngleBtn As System.Windows.Forms.Button
    Friend WithEvents txtReadAngle As System.Windows.Forms.TextBox
    Friend WithEvents SmallDecBoxAngleBtn As System.Windows.Forms.Button
    Friend WithEvents SetReadAngleBtn As System.Windows.Forms.Button
    Friend WithEvents LargeIncBoxAngleBtn As System.Windows.Forms.Button
    Friend WithEvents SmallIncBoxAngleBtn As System.Windows.Forms.Button
    Friend WithEvents lblFSMPosition As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ctlUseGainCompensation As System.Windows.Forms.CheckBox
    Friend WithEvents ctlGetVideoGainTableBtn As System.Windows.Forms.Button
    Friend WithEvents ctlGetHeaderTableBtn As System.Windows.Forms.Button

End Class
