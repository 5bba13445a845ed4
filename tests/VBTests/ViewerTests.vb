Imports System.IO
Imports System.Linq
Imports System.Net.Sockets
Imports System.Reflection
Imports CameraImageViewer
Imports OScopeCtrlLib

Public Class ViewerTests
    ''' <summary>
    ''' Each ring slot, saved row and scope row in these tests is this many bytes long.
    ''' </summary>
    Const RowBytes As Integer = 8192

    Private Shared Function Run(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' Calls a non-public instance method by name, which lets handlers and helpers be driven
        ' without any user input.
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Private Shared Function Find(ByVal form As Form, ByVal name As String) As Control
        ' Searches child containers too and takes the first match, so names must be unique within
        ' the form.
        Return form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' Puts row in the given slot, then sets the read and write indexes so that slot is the one
    ''' shown before calling the picture's Invalidated handler.
    ''' </summary>
    Private Shared Sub ShowRow(ByVal form As frmImageViewer, ByVal slot As Integer, ByVal row() As Byte)
        Array.Copy(row, 0, form.m_arrImageData, slot * RowBytes, RowBytes)
        form.m_arrImageDataRD = slot
        form.m_arrImageDataWR = slot + 1
        Run(form, "ctlImagePicture_Invalidated", Nothing, Nothing)
    End Sub

    ' A row sent to the PC's address lands in the ring, and Stop (Dispose) ends
    ' the listening thread and frees the port for the next Listen.
    <Fact>
    Public Sub ListenerPutsRowsInRingAndStopFreesThePort()
        Using form As New frmImageViewer()
            form.m_bListenEnabled = True
            Dim row(RowBytes - 1) As Byte
            row(100) = 77
            ' The second pass binds port 47311 again, which only succeeds if the first listener's
            ' Dispose released it.
            For pass As Integer = 1 To 2
                Dim before As Integer = form.m_arrImageDataWR
                Dim listener As New UDPListner(form, "127.0.0.1", "127.0.0.1", 47311, True, False)
                listener.SpinUp()
                Using sender As New UdpClient()
                    Dim sw As Stopwatch = Stopwatch.StartNew()
                    ' The row is resent every 50 ms because datagrams sent before the listener
                    ' thread has bound the port are lost, and sending stops once the write index
                    ' moves or 3 s pass.
                    While form.m_arrImageDataWR = before AndAlso sw.ElapsedMilliseconds < 3000
                        sender.Send(row, row.Length, "127.0.0.1", 47311)
                        Threading.Thread.Sleep(50)
                    End While
                End Using
                listener.Dispose()
                ' The slot checked is the low four bits of the write index from before sending, so
                ' a write index of 17 would be checked in slot 1.
                Assert.Equal(77, CInt(form.m_arrImageData((before And 15) * RowBytes + 100)))
                ' The private thread is read by reflection to show that Dispose's Join waited for
                ' it to end.
                Dim thread As Threading.Thread = GetType(UDPListner).GetField("_thread", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(listener)
                Assert.False(thread.IsAlive)
            Next
        End Using
    End Sub

    ' Save Image writes the picture and the newest row as <name>_scan.csv in the chosen folder.
    <Fact>
    Public Sub SaveImageWritesPngAndScanCsvWhereChosen()
        ' A fresh folder per run keeps parallel or repeated runs from reading each other's files.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "vbtests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Using form As New frmImageViewer()
            form.m_arrImageData(100) = 77
            ' Write index 1 makes slot 0, which holds the 77, the newest row.
            form.m_arrImageDataWR = 1
            Run(form, "SaveImage", Path.Combine(dir, "shot.png"), False)
        End Using
        Assert.True(File.Exists(Path.Combine(dir, "shot.png")))
        Dim lines() As String = File.ReadAllLines(Path.Combine(dir, "shot_scan.csv"))
        ' One line per byte of the row, each holding that byte's value.
        Assert.Equal(RowBytes, lines.Length)
        Assert.Equal("77", lines(100))
        Directory.Delete(dir, True)
    End Sub

    ' Create Histogram, with the file chosen in its dialog, writes <name>_histo.csv beside it.
    <Fact>
    Public Sub CreateHistogramWritesPercentPerValue()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "vbtests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim png As String = Path.Combine(dir, "img.png")
        ' Seven of the eight pixels have a red value of 10 and one has 200, so the expected shares
        ' are 7/8 = 87.5 and 1/8 = 12.5. The row-1 pixels are zero in green and blue, so they
        ' count by their red value.
        Using bmp As New Bitmap(4, 2)
            For x As Integer = 0 To 3
                bmp.SetPixel(x, 0, Color.FromArgb(10, 10, 10))
                bmp.SetPixel(x, 1, Color.FromArgb(If(x = 0, 200, 10), 0, 0))
            Next
            bmp.Save(png, Imaging.ImageFormat.Png)
        End Using
        ' The file dialog is answered as a user would: the name typed, then Open pressed.
        Dim pick As New System.Windows.Forms.Timer() With {.Interval = 300}
        AddHandler pick.Tick, Sub()
                                  For Each f As Form In Application.OpenForms
                                      Dim name As ComboBox = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                      Dim open As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open")
                                      If name IsNot Nothing AndAlso open IsNot Nothing Then
                                          ' Stopping the timer first keeps later ticks from typing
                                          ' into the dialog again while Open is processed.
                                          pick.Stop()
                                          name.Text = png
                                          open.PerformClick()
                                          Return
                                      End If
                                  Next
                              End Sub
        pick.Start()
        Using form As New frmImageViewer()
            Run(form, "CreateHistogramToolStripMenuItem_Click_1", Nothing, EventArgs.Empty)
        End Using
        Dim lines() As String = File.ReadAllLines(Path.Combine(dir, "img_histo.csv"))
        ' One line for each value from 0 to 255.
        Assert.Equal(256, lines.Length)
        Assert.Equal("10, 87.5", lines(10))
        Assert.Equal("200, 12.5", lines(200))
        Directory.Delete(dir, True)
    End Sub

    ' The zoom dialog's window (8x around pixel 3584 gives 3072 to 4095) is what the trace shows.
    <Fact>
    Public Sub ZoomWindowIsDrawnAcrossTheTrace()
        Dim dlg As New ZoomWindowDialog(RowBytes)
        ' 8x zoom on 8192 pixels gives a 1024-pixel window, so a center of 3584 spans 3584 - 512 =
        ' 3072 to 3584 + 511 = 4095.
        GetType(ZoomWindowDialog).GetProperty("btnZoom8x", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg).Checked = True
        GetType(ZoomWindowDialog).GetProperty("ctlZoomWndCenter", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg).SelectedIndex = 6
        Run(dlg, "OK_Button_Click", Nothing, EventArgs.Empty)
        Assert.Equal(3072, dlg.m_nZoomWindowStartPixel)
        Assert.Equal(4095, dlg.m_nZoomWindowEndPixel)

        ' A 201 by 101 size gives w = 200 and h = 100 in OnPaint.
        Dim scope As New OScopeCtrl.OScopeControl() With {.Size = New Size(201, 101)}
        scope.Initialize(RowBytes)
        Dim row(RowBytes - 1) As Byte
        ' Only the right half of the zoom window is raised to 255; the left half stays 0.
        For i As Integer = 3584 To 4095
            row(i) = 255
        Next
        scope.UpdateScope(row)
        scope.m_nStartZoomArea = dlg.m_nZoomWindowStartPixel
        scope.m_nEndZoomArea = dlg.m_nZoomWindowEndPixel
        ' The integer 1 is converted to True.
        scope.m_bZoomEnabled = 1
        Using bmp As New Bitmap(201, 101)
            scope.DrawToBitmap(bmp, New Rectangle(0, 0, 201, 101))
            ' Left half of the window is 0 (bottom), right half 255 (top).
            Assert.Equal(Color.Lime.ToArgb(), bmp.GetPixel(50, 100).ToArgb())
            Assert.Equal(Color.Lime.ToArgb(), bmp.GetPixel(150, 0).ToArgb())
            ' The right half is drawn at the top only, so its bottom row holds no trace pixel.
            Assert.NotEqual(Color.Lime.ToArgb(), bmp.GetPixel(150, 100).ToArgb())
        End Using
    End Sub

    ' The camera prompt keeps a full 192.168.0.x address; the short form 192.168.0 gets an error
    ' box (closed here by a timer) and the default stays.
    <Fact>
    Public Sub CameraPromptTakesOnlyAFullAddressIn192_168_0()
        ' The entry, the address kept and the error boxes shown.
        For Each c As Object() In New Object()() {New Object() {"192.168.0", "192.168.0.50", 1}, New Object() {"192.168.0.60", "192.168.0.60", 0}}
            ' Each case gives the text typed, the address expected afterwards, and how many other
            ' forms the timer should have closed.
            Using prompt As New CameraIPAddrPrompt("192.168.0.50"), closer As New Timer With {.Interval = 300}
                Dim boxes As Integer = 0
                AddHandler closer.Tick, Sub()
                                            For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                                ' Each tick closes every open form except the prompt
                                                ' and counts it, so the count equals the number of
                                                ' error boxes raised.
                                                If open IsNot prompt Then boxes += 1 : open.Close()
                                            Next
                                        End Sub
                closer.Start()
                Find(prompt, "txtIPAddress").Text = c(0)
                Run(prompt, "btnOK_Click", Nothing, EventArgs.Empty)
                Assert.Equal(c(1), prompt.CameraIPAddress)
                Assert.Equal(c(2), boxes)
            End Using
        Next
    End Sub

    ' While listening with no camera handle (the stand-in refuses a missing local address), the
    ' illumination countdown is reloaded at 0 and the data timer keeps ticking.
    <Fact>
    Public Sub DataTimerKeepsTickingWithoutACameraHandle()
        Using form As New frmImageViewer()
            Dim field As Func(Of String, FieldInfo) = Function(n) GetType(frmImageViewer).GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance)
            form.m_bListenEnabled = True
            ' Clearing the local address leaves the form with no camera handle while listening
            ' stays enabled.
            field("m_strLocalIPAddr").SetValue(form, Nothing)
            ' The value must be a UInteger to match the field; SetValue with any other numeric
            ' type throws.
            field("m_nCtlTimerTicksToIlluminationRefresh").SetValue(form, 1UI)
            For tick As Integer = 1 To 3
                Run(form, "ctlDataRxTimer_Tick", Nothing, EventArgs.Empty)
            Next
            ' Reaching 31 after three ticks from a start of 1 shows the countdown was reloaded,
            ' not left at 0.
            Assert.Equal(31UI, field("m_nCtlTimerTicksToIlluminationRefresh").GetValue(form))
        End Using
    End Sub

    ' Calibrate moves focus to far working distance - box height / cos(angle).
    <Fact>
    Public Sub CalibrateSetsFocusFromBoxHeightAndAngle()
        Using form As New frmImageViewer()
            Find(form, "txtCameraFWDInInch").Text = "95"
            Find(form, "txtBoxHtInInches").Text = "55"
            Find(form, "txtReadAngle").Text = "0"
            ' With an angle of 0, cos is 1, so the focus distance is 95 - 55 = 40 and the Z pose
            ' is the far working distance, 95.
            Run(form, "ComputeAndMoveToFocusDistance")
            Assert.Equal("40", Find(form, "txtFocusDist").Text)
            Assert.Equal("Camera Z Pose: 95.00 inches", Find(form, "lblVerticalHt").Text)
        End Using
    End Sub

    ' The focus score covers the 8170 pixels after the 22-byte header, up to the last one.
    <Fact>
    Public Sub FocusScoreSkipsHeaderAndKeepsLastPixel()
        Using form As New frmImageViewer()
            Dim row(RowBytes - 1) As Byte
            row(RowBytes - 1) = 200
            ShowRow(form, 0, row)
            ' The upper bound of RowBytes - 23 gives 8170 elements, the row after its 22-byte
            ' header, ending with the last byte set to 200.
            Dim pixels(RowBytes - 23) As Byte
            Array.Copy(row, 22, pixels, 0, pixels.Length)
            Dim expected As Double = FocusMeasurementTool.EvaluateFocus(pixels, pixels.Length, 1) / 4.0
            ' The row is otherwise zero, so a nonzero expected score shows the last pixel is
            ' counted.
            Assert.True(expected > 0)
            ' The expected label is the score divided by 4, scaled by 100, and formatted with one
            ' decimal place.
            Assert.Equal((expected * 100.0).ToString("#####.#"), Find(form, "lblFocusScore").Text)
        End Using
    End Sub

    ' The tap statistics are taken from the ring row being shown, not from slot 0.
    <Fact>
    Public Sub TapStatisticsUseTheRowShown()
        Using form As New frmImageViewer()
            Dim row(RowBytes - 1) As Byte
            ' Every second byte from 3968 to 4095 becomes 50, which is 64 bytes in all.
            For i As Integer = &HF80 To &HFFF Step 2
                row(i) = 50
            Next
            ' Slot 3 is used because slot 0 is still all zero, so statistics read from slot 0
            ' would show 0.00 instead of 50.00.
            ShowRow(form, 3, row)
            Dim stats As ListView = Find(form, "ListView1")
            Assert.Equal("50.00", stats.Items(0).SubItems(1).Text)
            Assert.Equal("0.00", stats.Items(0).SubItems(2).Text)
        End Using
    End Sub
End Class
