' Dialog that asks for a camera IP address, pre-filled with a default. It accepts the entry only
' if it is non-empty, parses as an address and starts with "192.168.0.". On success it stores the
' text and closes with OK.
Imports System.Net

Public Class CameraIPAddrPrompt
    ''' <summary>
    ''' Keeps the constructor's default until an entry passes every check.
    ''' </summary>
    Public CameraIPAddress As String = String.Empty

    Public Sub New(ByVal defaultCameraIPAddr As String)
        InitializeComponent()
        Me.CameraIPAddress = defaultCameraIPAddr
        Me.txtIPAddress.Text = Me.CameraIPAddress
    End Sub

    ''' <summary>
    ''' Each failed check shows a message and returns, so the dialog stays open and CameraIPAddress
    ''' is unchanged.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If (Me.txtIPAddress.Text = String.Empty) Then
            MessageBox.Show("Error: IP Address field is empty.  Enter IP Address of a camera of the form '192.168.0.xxx'.")
            Exit Sub
        End If

        Try
            ' The parsed value is discarded; only whether Parse throws matters.
            IPAddress.Parse(Me.txtIPAddress.Text)
        Catch ex As Exception
            MessageBox.Show("Error: Invalid IP Address format entered, address must be of the form '192.168.0.xxx'.")
            Exit Sub
        End Try

        ' Parse also takes short forms such as 192.168.0 and octets with leading zeros, so the prefix
        ' test ends with the dot.
        If (Me.txtIPAddress.Text.IndexOf("192.168.0.") <> 0) Then
            MessageBox.Show("Error: Invalid IP Address range, address must be in the range '192.168.0.xxx'.")
            Exit Sub
        End If

        ' Stores the raw typed text, not the normalized parsed address.
        Me.CameraIPAddress = Me.txtIPAddress.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
