Namespace OScopeCtrl

    ''' <summary>
    ''' Oscilloscope trace of one scan row: sample value (0 to 255, upward) against pixel number
    ''' across the width, over the whole row or only the zoom window while zoom is enabled.
    ''' </summary>
    Public Class OScopeControl
        Inherits System.Windows.Forms.Control

        Public m_nStartZoomArea As Integer = 0
        Public m_nEndZoomArea As Integer = 0
        Public m_bZoomEnabled As Boolean = False
        ''' <summary>
        ''' Holds no samples until Initialize sizes it, so OnPaint finds nEnd = -1 and draws only
        ''' the grid.
        ''' </summary>
        Private m_arrRow() As Byte = New Byte(-1) {}

        Public Sub New()
            Me.DoubleBuffered = True
            Me.BackColor = Color.Black
        End Sub

        Public Sub Initialize(ByVal nImageSizeInBytes As Integer)
            ' Sizing the row here is what bounds every later copy in UpdateScopeEx, and the zoom
            ' window is reset to span the whole row.
            m_arrRow = New Byte(nImageSizeInBytes - 1) {}
            m_nStartZoomArea = 0
            m_nEndZoomArea = nImageSizeInBytes - 1
        End Sub

        Public Sub UpdateScope(ByRef imageData() As Byte)
            UpdateScopeEx(imageData, 0)
        End Sub

        Public Sub UpdateScopeEx(ByRef imageData() As Byte, ByVal ArrayOffset As Integer)
            ' Copies the row length or whatever remains of imageData after the offset, whichever
            ' is smaller, so a short source fills only the front of the row.
            Array.Copy(imageData, ArrayOffset, m_arrRow, 0, Math.Min(m_arrRow.Length, imageData.Length - ArrayOffset))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' One is subtracted so that x = w and y = h fall on the last visible pixel column and
            ' row.
            Dim w As Integer = ClientSize.Width - 1, h As Integer = ClientSize.Height - 1
            For q As Integer = 1 To 3
                e.Graphics.DrawLine(Pens.DarkGreen, w * q \ 4, 0, w * q \ 4, h)
                e.Graphics.DrawLine(Pens.DarkGreen, 0, h * q \ 4, w, h * q \ 4)
            Next
            Dim nStart As Integer = 0, nEnd As Integer = m_arrRow.Length - 1
            If m_bZoomEnabled Then
                nStart = Math.Max(0, m_nStartZoomArea)
                nEnd = Math.Min(nEnd, m_nEndZoomArea)
            End If
            ' At least two points are needed, which also keeps the division by nEnd - nStart below
            ' nonzero.
            If nEnd <= nStart Then Return
            Dim pts(nEnd - nStart) As PointF
            For i As Integer = nStart To nEnd
                ' X spreads the window over the width, so with window 3072 to 4095 and w = 200,
                ' pixel 3584 lands at 200*512/1023, about 100. Y inverts the value, so 255 maps to
                ' 0 at the top and 0 maps to h.
                pts(i - nStart) = New PointF(CSng(w * (i - nStart) / (nEnd - nStart)), CSng(h - h * m_arrRow(i) / 255.0))
            Next
            e.Graphics.DrawLines(Pens.Lime, pts)
        End Sub

    End Class

End Namespace
