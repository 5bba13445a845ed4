''' <summary>
''' A dialog that lists the network choices it is given, starts on the first one, and keeps
''' whichever entry the user picks, so the caller can read it with GetNetworkSelection after the
''' dialog closes.
''' </summary>
Public Class NetworkSelectDlg
    Private m_strNetworkSelection As String

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Public Sub New(ByVal arrNetworkSelection() As String, ByVal nNbrOfItems As UInt32)

        ' This call is required by the designer.
        InitializeComponent()
        ' Seeds the choice with element 0 so it holds a value even if the list never raises its
        ' change event. The array must hold at least one item.
        m_strNetworkSelection = arrNetworkSelection(0)
        ' Add any initialization after the InitializeComponent() call.
        For i As UInt32 = 0 To (nNbrOfItems - 1)
            ctlNetworkList.Items.Add(arrNetworkSelection(i))
        Next
        ctlNetworkList.SelectedIndex = 0
    End Sub

    Public Function GetNetworkSelection() As String
        Return (m_strNetworkSelection)
    End Function

    Private Sub ctlNetworkList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlNetworkList.SelectedIndexChanged
        ' Also runs when the constructor sets SelectedIndex to 0, and again on each change the
        ' user makes.
        m_strNetworkSelection = CStr(ctlNetworkList.Items.Item(ctlNetworkList.SelectedIndex))
    End Sub
End Class
