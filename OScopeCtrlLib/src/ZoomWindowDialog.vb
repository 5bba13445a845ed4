''' <summary>
''' Lets the user choose a zoom level and a window center for an image of a given size, and returns
''' the chosen pixel range through public fields. Form load and every radio-button change call
''' GetZoomFactor, which stores the scale factor, enables or disables the center combo box and
''' refills it with the allowed centers. OK_Button_Click turns the selected center into start and
''' end pixels, or into the whole image when zoom is off. Callers build the dialog with the image
''' size, show it, and read the fields after an OK result.
''' </summary>
Public Class ZoomWindowDialog
    Public m_nZoomScaleFactor As Integer = 0
    Public m_nImageSizeInBytes As Integer = 2048
    Public m_nZoomWindowStartPixel As Integer = 0
    Public m_nZoomWindowEndPixel As Integer = m_nImageSizeInBytes - 1
    ''' <summary>
    ''' These initializers use the default size of 2048; the constructor recomputes them for the
    ''' real size.
    ''' </summary>
    Private m_nZoomWindowCenterInPixel As Integer = CType(m_nImageSizeInBytes / 2, Integer)
    Private zoomWindowHalfSize As Integer = CType(m_nImageSizeInBytes / 2, Integer)

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Zoom off: the range is the whole image, and the combo box text is ignored.
        If m_nZoomScaleFactor = 0 Then
            m_nZoomWindowStartPixel = 0
            m_nZoomWindowEndPixel = m_nImageSizeInBytes - 1
        Else
            ' The text is always one of the multiples of zoomWindowHalfSize that GetZoomFactor
            ' added, so the window stays inside the image.
            m_nZoomWindowCenterInPixel = CType(ctlZoomWndCenter.Text, Integer)
            m_nZoomWindowStartPixel = m_nZoomWindowCenterInPixel - zoomWindowHalfSize
            m_nZoomWindowEndPixel = m_nZoomWindowCenterInPixel + zoomWindowHalfSize - 1
        End If

        ' DialogResult is set before Close so the caller sees OK and reads the updated fields.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' The public fields keep their earlier values on cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function GetZoomFactor() As Integer
        ' Cleared first so that repeated events do not pile up duplicate centers.
        ctlZoomWndCenter.Items.Clear()
        If btnZoomDisabled.Checked = True Then
            ctlZoomWndCenter.Enabled = False
            m_nZoomScaleFactor = 0
        ElseIf btnZoom2x.Checked = True Then
            ctlZoomWndCenter.Enabled = True
            m_nZoomScaleFactor = 1
        ElseIf btnZoom4x.Checked = True Then
            ctlZoomWndCenter.Enabled = True
            m_nZoomScaleFactor = 2
        ElseIf btnZoom8x.Checked = True Then
            ctlZoomWndCenter.Enabled = True
            m_nZoomScaleFactor = 3
        ElseIf btnZoom16x.Checked = True Then
            ctlZoomWndCenter.Enabled = True
            m_nZoomScaleFactor = 4
        Else
            ctlZoomWndCenter.Enabled = True
            m_nZoomScaleFactor = 5
        End If
        GetZoomFactor = m_nZoomScaleFactor

        If m_nZoomScaleFactor <> 0 Then
            'add to the combo box items for zoom pixel center
            zoomWindowHalfSize = CType(m_nImageSizeInBytes / (2 << m_nZoomScaleFactor), Integer)
            ' With 512, this gives 2048 / 512 - 1 = 3 centers: 512, 1024 and 1536. Center 512
            ' yields pixels 0 to 1023, and 1536 yields 1024 to 2047.
            Dim nMaxCount As Integer = CType(m_nImageSizeInBytes / zoomWindowHalfSize - 1, Integer)
            Dim ii As Integer
            For ii = 1 To nMaxCount
                ctlZoomWndCenter.Items.Add((zoomWindowHalfSize * ii).ToString)
            Next ii
            ' Preselecting the first center means OK always has a valid value to parse.
            ctlZoomWndCenter.SelectedIndex = 0
        End If
    End Function

    ''' <summary>
    ''' CheckedChanged fires both on the button being unchecked and on the one being checked. The
    ''' refill depends only on the current Checked states, so the two calls agree.
    ''' </summary>
    Private Sub btnZoomDisabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomDisabled.CheckedChanged
        GetZoomFactor()
    End Sub

    Private Sub btnZoom2x_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom2x.CheckedChanged
        GetZoomFactor()
    End Sub

    Private Sub btnZoom4x_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom4x.CheckedChanged
        GetZoomFactor()
    End Sub

    Private Sub btnZoom8x_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom8x.CheckedChanged
        GetZoomFactor()
    End Sub

    Private Sub btnZoom16x_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom16x.CheckedChanged
        GetZoomFactor()
    End Sub

    Private Sub btnZoom32x_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom32x.CheckedChanged
        GetZoomFactor()
    End Sub

    Private Sub ZoomWindowDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetZoomFactor()
    End Sub

    Public Sub New(ByVal nImageSizeInBytes As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_nImageSizeInBytes = nImageSizeInBytes
        ' The range and center are reset from the passed size, replacing the values the
        ' initializers derived from 2048.
        m_nZoomWindowStartPixel = 0
        m_nZoomWindowEndPixel = m_nImageSizeInBytes - 1
        m_nZoomWindowCenterInPixel = CType(m_nImageSizeInBytes / 2, Integer)
        zoomWindowHalfSize = CType(m_nImageSizeInBytes / 2, Integer)
    End Sub
End Class
