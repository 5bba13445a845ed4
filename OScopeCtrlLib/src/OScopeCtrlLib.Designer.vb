<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OScopeCtrlLib
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OScopeCtrlLib))
        Me.btnZoomMinus = New System.Windows.Forms.Button
        Me.btnZoomPlus = New System.Windows.Forms.Button
        Me.txtHorzEnd = New System.Windows.Forms.Label
        Me.txtHorzStart = New System.Windows.Forms.Label
        Me.txtVertStart = New System.Windows.Forms.Label
        Me.txtVertEnd = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblXQtr = New System.Windows.Forms.Label
        Me.lblXHalf = New System.Windows.Forms.Label
        Me.lblX3Qtr = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.OScopeControl1 = New OScopeCtrl.OScopeControl
        Me.SuspendLayout()
        '
        'btnZoomMinus
        '
        Me.btnZoomMinus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnZoomMinus.Image = CType(resources.GetObject("btnZoomMinus.Image"), System.Drawing.Image)
        Me.btnZoomMinus.Location = New System.Drawing.Point(397, 295)
        Me.btnZoomMinus.Name = "btnZoomMinus"
        Me.btnZoomMinus.Size = New System.Drawing.Size(29, 23)
        Me.btnZoomMinus.TabIndex = 3
        Me.btnZoomMinus.UseVisualStyleBackColor = True
        '
        'btnZoomPlus
        '
        Me.btnZoomPlus.Image = CType(resources.GetObject("btnZoomPlus.Image"), System.Drawing.Image)
        Me.btnZoomPlus.Location = New System.Drawing.Point(494, 296)
        Me.btnZoomPlus.Name = "btnZoomPlus"
        Me.btnZoomPlus.Size = New System.Drawing.Size(29, 23)
        Me.btnZoomPlus.TabIndex = 4
        Me.btnZoomPlus.UseVisualStyleBackColor = True
        '
        'txtHorzEnd
        '
        Me.txtHorzEnd.AutoSize = True
        Me.txtHorzEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtHorzEnd.Location = New System.Drawing.Point(805, 288)
        Me.txtHorzEnd.Name = "txtHorzEnd"
        Me.txtHorzEnd.Size = New System.Drawing.Size(33, 15)
        Me.txtHorzEnd.TabIndex = 5
        Me.txtHorzEnd.Text = "8888"
        '
        'txtHorzStart
        '
        Me.txtHorzStart.AutoSize = True
        Me.txtHorzStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtHorzStart.Location = New System.Drawing.Point(76, 288)
        Me.txtHorzStart.Name = "txtHorzStart"
        Me.txtHorzStart.Size = New System.Drawing.Size(33, 15)
        Me.txtHorzStart.TabIndex = 6
        Me.txtHorzStart.Text = "8888"
        '
        'txtVertStart
        '
        Me.txtVertStart.AutoSize = True
        Me.txtVertStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVertStart.Location = New System.Drawing.Point(36, 268)
        Me.txtVertStart.Name = "txtVertStart"
        Me.txtVertStart.Size = New System.Drawing.Size(33, 15)
        Me.txtVertStart.TabIndex = 7
        Me.txtVertStart.Text = "8888"
        Me.txtVertStart.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtVertEnd
        '
        Me.txtVertEnd.AutoSize = True
        Me.txtVertEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVertEnd.Location = New System.Drawing.Point(36, 42)
        Me.txtVertEnd.Name = "txtVertEnd"
        Me.txtVertEnd.Size = New System.Drawing.Size(33, 15)
        Me.txtVertEnd.TabIndex = 8
        Me.txtVertEnd.Text = "8888"
        Me.txtVertEnd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(462, 362)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Label1"
        '
        'lblXQtr
        '
        Me.lblXQtr.AutoSize = True
        Me.lblXQtr.Location = New System.Drawing.Point(255, 289)
        Me.lblXQtr.Name = "lblXQtr"
        Me.lblXQtr.Size = New System.Drawing.Size(25, 13)
        Me.lblXQtr.TabIndex = 10
        Me.lblXQtr.Text = "512"
        '
        'lblXHalf
        '
        Me.lblXHalf.AutoSize = True
        Me.lblXHalf.Location = New System.Drawing.Point(441, 289)
        Me.lblXHalf.Name = "lblXHalf"
        Me.lblXHalf.Size = New System.Drawing.Size(31, 13)
        Me.lblXHalf.TabIndex = 11
        Me.lblXHalf.Text = "1024"
        '
        'lblX3Qtr
        '
        Me.lblX3Qtr.AutoSize = True
        Me.lblX3Qtr.Location = New System.Drawing.Point(632, 289)
        Me.lblX3Qtr.Name = "lblX3Qtr"
        Me.lblX3Qtr.Size = New System.Drawing.Size(31, 13)
        Me.lblX3Qtr.TabIndex = 12
        Me.lblX3Qtr.Text = "1536"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(44, 160)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(25, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "128"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(50, 218)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "64"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(44, 97)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(25, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "192"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OScopeControl1
        '
        Me.OScopeControl1.Location = New System.Drawing.Point(76, 42)
        Me.OScopeControl1.Name = "OScopeControl1"
        Me.OScopeControl1.Size = New System.Drawing.Size(762, 243)
        Me.OScopeControl1.TabIndex = 0
        '
        'OScopeCtrlLib
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblX3Qtr)
        Me.Controls.Add(Me.lblXHalf)
        Me.Controls.Add(Me.lblXQtr)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtVertEnd)
        Me.Controls.Add(Me.txtVertStart)
        Me.Controls.Add(Me.txtHorzStart)
        Me.Controls.Add(Me.txtHorzEnd)
        Me.Controls.Add(Me.btnZoomPlus)
        Me.Controls.Add(Me.btnZoomMinus)
        Me.Controls.Add(Me.OScopeControl1)
        Me.Name = "OScopeCtrlLib"
        Me.Size = New System.Drawing.Size(998, 398)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnZoomMinus As System.Windows.Forms.Button
    Friend WithEvents btnZoomPlus As System.Windows.Forms.Button
    Friend WithEvents txtHorzEnd As System.Windows.Forms.Label
    Friend WithEvents txtHorzStart As System.Windows.Forms.Label
    Friend WithEvents OScopeControl1 As OScopeCtrl.OScopeControl
    Friend WithEvents txtVertStart As System.Windows.Forms.Label
    Friend WithEvents txtVertEnd As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblXQtr As System.Windows.Forms.Label
    Friend WithEvents lblXHalf As System.Windows.Forms.Label
    Friend WithEvents lblX3Qtr As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label

End Class
