<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZoomWindowDialog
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.btnZoomDisabled = New System.Windows.Forms.RadioButton
        Me.btnZoom2x = New System.Windows.Forms.RadioButton
        Me.btnZoom4x = New System.Windows.Forms.RadioButton
        Me.btnZoom8x = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ctlZoomWndCenter = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnZoom16x = New System.Windows.Forms.RadioButton
        Me.btnZoom32x = New System.Windows.Forms.RadioButton
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(333, 202)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'btnZoomDisabled
        '
        Me.btnZoomDisabled.AutoSize = True
        Me.btnZoomDisabled.Checked = True
        Me.btnZoomDisabled.Location = New System.Drawing.Point(16, 25)
        Me.btnZoomDisabled.Name = "btnZoomDisabled"
        Me.btnZoomDisabled.Size = New System.Drawing.Size(60, 17)
        Me.btnZoomDisabled.TabIndex = 1
        Me.btnZoomDisabled.TabStop = True
        Me.btnZoomDisabled.Text = "Disable"
        Me.btnZoomDisabled.UseVisualStyleBackColor = True
        '
        'btnZoom2x
        '
        Me.btnZoom2x.AutoSize = True
        Me.btnZoom2x.Location = New System.Drawing.Point(96, 25)
        Me.btnZoom2x.Name = "btnZoom2x"
        Me.btnZoom2x.Size = New System.Drawing.Size(36, 17)
        Me.btnZoom2x.TabIndex = 2
        Me.btnZoom2x.Text = "2x"
        Me.btnZoom2x.UseVisualStyleBackColor = True
        '
        'btnZoom4x
        '
        Me.btnZoom4x.AutoSize = True
        Me.btnZoom4x.Location = New System.Drawing.Point(152, 25)
        Me.btnZoom4x.Name = "btnZoom4x"
        Me.btnZoom4x.Size = New System.Drawing.Size(36, 17)
        Me.btnZoom4x.TabIndex = 3
        Me.btnZoom4x.Text = "4x"
        Me.btnZoom4x.UseVisualStyleBackColor = True
        '
        'btnZoom8x
        '
        Me.btnZoom8x.AutoSize = True
        Me.btnZoom8x.Location = New System.Drawing.Point(208, 25)
        Me.btnZoom8x.Name = "btnZoom8x"
        Me.btnZoom8x.Size = New System.Drawing.Size(36, 17)
        Me.btnZoom8x.TabIndex = 4
        Me.btnZoom8x.Text = "8x"
        Me.btnZoom8x.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnZoom32x)
        Me.GroupBox1.Controls.Add(Me.btnZoom16x)
        Me.GroupBox1.Controls.Add(Me.btnZoomDisabled)
        Me.GroupBox1.Controls.Add(Me.btnZoom8x)
        Me.GroupBox1.Controls.Add(Me.btnZoom2x)
        Me.GroupBox1.Controls.Add(Me.btnZoom4x)
        Me.GroupBox1.Location = New System.Drawing.Point(57, 45)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(377, 56)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Zoom"
        '
        'ctlZoomWndCenter
        '
        Me.ctlZoomWndCenter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctlZoomWndCenter.FormattingEnabled = True
        Me.ctlZoomWndCenter.Location = New System.Drawing.Point(246, 128)
        Me.ctlZoomWndCenter.Name = "ctlZoomWndCenter"
        Me.ctlZoomWndCenter.Size = New System.Drawing.Size(79, 21)
        Me.ctlZoomWndCenter.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(127, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Zoom Window Center"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(336, 132)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(28, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "pixel"
        '
        'btnZoom16x
        '
        Me.btnZoom16x.AutoSize = True
        Me.btnZoom16x.Location = New System.Drawing.Point(264, 25)
        Me.btnZoom16x.Name = "btnZoom16x"
        Me.btnZoom16x.Size = New System.Drawing.Size(42, 17)
        Me.btnZoom16x.TabIndex = 5
        Me.btnZoom16x.TabStop = True
        Me.btnZoom16x.Text = "16x"
        Me.btnZoom16x.UseVisualStyleBackColor = True
        '
        'btnZoom32x
        '
        Me.btnZoom32x.AutoSize = True
        Me.btnZoom32x.Location = New System.Drawing.Point(326, 25)
        Me.btnZoom32x.Name = "btnZoom32x"
        Me.btnZoom32x.Size = New System.Drawing.Size(42, 17)
        Me.btnZoom32x.TabIndex = 6
        Me.btnZoom32x.TabStop = True
        Me.btnZoom32x.Text = "32x"
        Me.btnZoom32x.UseVisualStyleBackColor = True
        '
        'ZoomWindowDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(491, 243)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ctlZoomWndCenter)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ZoomWindowDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Zoom Window Dialog"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btnZoomDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents btnZoom2x As System.Windows.Forms.RadioButton
    Friend WithEvents btnZoom4x As System.Windows.Forms.RadioButton
    Friend WithEvents btnZoom8x As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ctlZoomWndCenter As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnZoom16x As System.Windows.Forms.RadioButton
    Friend WithEvents btnZoom32x As System.Windows.Forms.RadioButton

End Class
