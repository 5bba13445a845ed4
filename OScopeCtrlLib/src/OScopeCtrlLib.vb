''' <summary>
''' Hosts a scope drawing control with axis-range text boxes, axis labels and zoom buttons. Image
''' bytes are forwarded to the control and it is then repainted. The zoom dialog's pixel window is
''' copied into the control's zoom fields, and the horizontal text boxes mirror that window.
''' SetXLabels reads those text boxes, so they must hold integer text before it runs.
''' </summary>
Public Class OScopeCtrlLib
    Dim m_nImageSizeInBytes As Integer = 2048

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        txtHorzStart.Text = "0"
        ' Until Initialize is called, the default of 2048 bytes gives a full range of 0 to 2047.
        txtHorzEnd.Text = (m_nImageSizeInBytes - 1)
        txtVertStart.Text = "0"
        txtVertEnd.Text = "255"
        SetXLabels()

    End Sub
    Public Sub UpdateScope(ByRef imageData() As Byte)
        OScopeControl1.UpdateScope(imageData)
        OScopeControl1.Invalidate()
    End Sub

    Public Sub UpdateScopeEx(ByRef imageData() As Byte, ByVal ArrayOffset As Integer)
        OScopeControl1.UpdateScopeEx(imageData, ArrayOffset)
        OScopeControl1.Invalidate()
    End Sub

    Public Function GetZoomWindowParameters(ByRef nStartZoomAreaInPixels As Integer, ByRef nEndZoomAreaInPixels As Integer) As Boolean
        nStartZoomAreaInPixels = OScopeControl1.m_nStartZoomArea
        nEndZoomAreaInPixels = OScopeControl1.m_nEndZoomArea
        ' Both outputs are filled even when zoom is off, so callers should check the returned flag
        ' first.
        GetZoomWindowParameters = OScopeControl1.m_bZoomEnabled
    End Function

    Public Sub Initialize(ByVal nImageSizeInBytes As Integer)
        ' initialize the scope control
        m_nImageSizeInBytes = nImageSizeInBytes
        ' Clearing zoom here keeps the labels consistent with the new full range.
        OScopeControl1.m_bZoomEnabled = 0
        txtHorzStart.Text = "0"
        txtHorzEnd.Text = (m_nImageSizeInBytes - 1)
        SetXLabels()
        OScopeControl1.Initialize(m_nImageSizeInBytes)
    End Sub

    Private Sub btnZoomPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomPlus.Click
        ' set default window to full window
        Dim ZoomScaleDlg As New ZoomWindowDialog(m_nImageSizeInBytes)
        ZoomScaleDlg.ShowDialog()

        ' Any nonzero factor counts as True; zero restores the full view.
        If ZoomScaleDlg.m_nZoomScaleFactor Then
            OScopeControl1.m_nStartZoomArea = ZoomScaleDlg.m_nZoomWindowStartPixel
            OScopeControl1.m_nEndZoomArea = ZoomScaleDlg.m_nZoomWindowEndPixel
            OScopeControl1.m_bZoomEnabled = 1
            txtHorzStart.Text = OScopeControl1.m_nStartZoomArea.ToString
            txtHorzEnd.Text = OScopeControl1.m_nEndZoomArea.ToString
        Else
            ' set default values
            OScopeControl1.m_bZoomEnabled = 0
            txtHorzStart.Text = "0"
            txtHorzEnd.Text = m_nImageSizeInBytes - 1
        End If
        ' The dialog's fields have already been read, so it can be released here.
        ZoomScaleDlg.Dispose()
        txtVertStart.Text = "0"
        txtVertEnd.Text = "255"
        SetXLabels()


    End Sub

    Private Sub btnZoomMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomMinus.Click
        ' set default view to full view

        OScopeControl1.m_bZoomEnabled = 0
        txtHorzStart.Text = "0"
        txtHorzEnd.Text = m_nImageSizeInBytes - 1
        txtVertStart.Text = "0"
        txtVertEnd.Text = "255"
        SetXLabels()

    End Sub

    Private Sub SetXLabels()
        ' Update X axis values of oscope control
        Dim nHorzStart As Integer
        Dim nHorzEnd As Integer
        ' CInt throws if either text box is not numeric.
        nHorzStart = CInt(txtHorzStart.Text)
        nHorzEnd = CInt(txtHorzEnd.Text)

        Dim nWindowWidth As Integer
        nWindowWidth = nHorzEnd - nHorzStart + 1

        ' For 0 to 2047 the width is 2048 and the labels are 512, 1024 and 1536. Shifts truncate,
        ' so a width of 10 gives quarter 2 and three-quarter 6.
        lblXQtr.Text = ((nWindowWidth >> 2) + nHorzStart).ToString
        lblXHalf.Text = ((nWindowWidth >> 1) + nHorzStart).ToString
        lblX3Qtr.Text = (((nWindowWidth >> 2) * 3) + nHorzStart).ToString


    End Sub


End Class
