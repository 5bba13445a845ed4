' Shows a line-scan camera's rows as a rolling grayscale picture and an oscilloscope trace, and
' sends focus, gain, working-distance and illumination settings through the camera interface
' library. Load picks the local and camera addresses, then StartListening tells the camera where
' to send rows and creates the UDP listener. Rows sit in the 16-slot ring m_arrImageData: a write
' counter advanced through nextImageDataWriteIndex and a read counter advanced by the paint path.
' Timer1 repaints the picture box while the counters differ, and each Invalidated pass uses one
' row for the scope, focus score, tap statistics and bitmap. Every camera command opens the shared
' handle m_hCameraInterface first and most close it afterwards.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports OScopeCtrlLib
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Text
Imports System.Math

Public Class frmImageViewer

    Private Const m_nRangeStatusDataPort As Integer = &H2712
    Private Const m_nRangeDataPort As Integer = &H2716
    Private Const m_nRangerDiagnosticPort As Integer = &H2717
    Private Const m_nRangerCodeWordPort As Integer = &H2718
    ''' <summary>
    ''' Port the camera is told to send image rows to, the port the UDP listener is opened on, and
    ''' the port shown in the camera address label.
    ''' </summary>
    Private Const m_n8KCameraImageDataPort As Integer = &HFA1

    ''' <summary>
    ''' Destination group used when m_bUseUDPMultiCast is set; StopListening also writes it into the
    ''' stop command's destination field.
    ''' </summary>
    Private Const m_strCameraMultiCastIPAddr As String = "225.255.0.1"

    'Public variable that can be turned on or off by a button push event.
    Public m_bListenEnabled As Boolean

    'Size of imaging raw data receved packets from Camera
    Public m_nImageSizeInBytes As Integer = 8192
    'Offset from top left corner of first pixel in bitmap.
    Public m_nOffsetToFirstPixel As Integer = 22
    ''' <summary>
    ''' Bitmap height: each new row overwrites row m_nCurrentImageRow and the index wraps, so the
    ''' picture holds the last 128 rows received.
    ''' </summary>
    Dim m_NbrOfRowsinBMP As Integer = 128
    ''' <summary>
    ''' 24 bits per pixel, one pixel column for each byte of a camera row; the picture box displays
    ''' this same object, so edits in Invalidated appear on the next paint.
    ''' </summary>
    Dim m_ImageBMP As Bitmap
    ''' <summary>
    ''' Next bitmap row to overwrite, 0 to 127; it wraps to 0 after the last row.
    ''' </summary>
    Dim m_nCurrentImageRow As Integer
    ''' <summary>
    ''' Created unowned in New; MouseMove waits up to 10 ms for it before calling GetPixel and skips
    ''' the pixel readout if the wait times out.
    ''' </summary>
    Dim m_ImageAccessMutex As System.Threading.Mutex
    ''' <summary>
    ''' Nothing while not listening; StopListening disposes it, and StartListening disposes any
    ''' existing one before creating a new one.
    ''' </summary>
    Dim m_CameraImageUDPListner As UDPListner
    ''' <summary>
    ''' False sends rows by unicast to the local address; True makes StartListening choose the
    ''' multicast group for both the camera command and the listener.
    ''' </summary>
    Dim m_bUseUDPMultiCast As Boolean = False

    ''' <summary>
    ''' Starts as the any-address string and is replaced in Load by the detected or chosen address;
    ''' it is passed to OpenCameraInterface, the listener and the unicast destination.
    ''' </summary>
    Dim m_strLocalIPAddr As String = System.Net.IPAddress.Any.ToString()
    ''' <summary>
    ''' Default camera address offered in the address prompt at load; the prompt's result replaces
    ''' it and is used for every camera connection.
    ''' </summary>
    Dim m_strDeviceIPAddr As String = "192.168.0.50"

    ''' <summary>
    ''' Ring mask: slot = counter And 15, so the counters can keep growing and still wrap. For
    ''' example, counter 17 maps to slot 1.
    ''' </summary>
    Private m_ImageDataIndexMask = &HF
    ''' <summary>
    ''' Number of ring slots, 16, derived from the mask so that the mask and the slot count stay in
    ''' step.
    ''' </summary>
    Public m_ImageDataRows As Integer = m_ImageDataIndexMask + 1
    ''' <summary>
    ''' A VB upper bound of 16 * 8192 gives 131073 bytes; slot k starts at k * 8192 and runs for
    ''' 8192 bytes.
    ''' </summary>
    Public m_arrImageData(m_ImageDataRows * m_nImageSizeInBytes) As Byte
    ''' <summary>
    ''' Raw write counter, only ever incremented; it is masked when read. Equal masked write and
    ''' read indices mean no row is waiting. A writer that gets exactly 16 rows ahead also produces
    ''' equal indices, so no row is treated as pending.
    ''' </summary>
    Public m_arrImageDataWR As Integer = 0
    ''' <summary>
    ''' Raw read counter, advanced once per row drawn and masked by getImageDataReadIndex.
    ''' </summary>
    Public m_arrImageDataRD As Integer = 0
    ''' <summary>
    ''' Scratch copy of one row that is scaled by the gain table and passed to the scope, so the
    ''' ring data used for the bitmap and statistics stays raw.
    ''' </summary>
    Private m_arrGainWarpedImage(m_nImageSizeInBytes) As Byte
    ''' <summary>
    ''' Per-pixel gain in 16.16 fixed point (65536 = gain 1.0), filled in New.
    ''' </summary>
    Dim m_arrGainWarpTable(m_nImageSizeInBytes) As Integer
    ''' <summary>
    ''' When set, only the scope trace uses the gain-warped copy; the focus score, tap statistics
    ''' and bitmap always read the raw slot.
    ''' </summary>
    Dim m_bWarpImageData As Boolean = False


    ''' <summary>
    ''' Last folder used for saving or opening; if it is empty or missing, the folder the
    ''' application runs from is used instead.
    ''' </summary>
    Dim m_strImageSaveDirectory As String = ""

    ''' <summary>
    ''' Data-rx timer ticks since the count was last set to 0. Here it is only incremented, and the
    ''' indicator blinks only when it is 0.
    ''' </summary>
    Public m_nNoImageDataRxCount As Integer = 1
    ''' <summary>
    ''' Toggles between 0 and 1 so that the data indicator alternates between transparent and green.
    ''' </summary>
    Dim m_nLastImageColor As Integer = 0

    'Stopwatch used for timing command size and rx delay
    Private graphicStopWatch As Stopwatch

    'Display diagnostic Camera Messages
    Private m_nNbrOfMessagesReceived As Integer = 0

    'Handle to Camera Debug interface (opened and held open during startup)
    Dim m_hCameraInterface As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' 128 * 8192 * 3 = 3,145,728 bytes; recomputed in New from the actual bitmap size.
    ''' </summary>
    Dim m_NbrOfBytesInBMP As Integer = m_NbrOfRowsinBMP * m_nImageSizeInBytes * 3
    ''' <summary>
    ''' Managed copy of the whole locked bitmap buffer, sized in New.
    ''' </summary>
    Private m_rgbValues() As Byte

    ''' <summary>
    ''' Data-rx timer ticks left before illumination is switched on again; Load and
    ''' SetIlluminationState reload it from the timer interval.
    ''' </summary>
    Dim m_nCtlTimerTicksToIlluminationRefresh As UInt32 = m_CameraLineRate

    ''' <summary>
    ''' Number of focus scores averaged; the index is wrapped with And (size - 1), which cycles
    ''' through every slot only because 4 is a power of two.
    ''' </summary>
    Const FocusScoreArraySize As Integer = 4
    ''' <summary>
    ''' Upper bound 4 gives five entries; the average reads indices 0 to 3.
    ''' </summary>
    Dim m_arrImageFocusScore(FocusScoreArraySize) As Double
    Dim m_nImageFocusScoreIndex As Integer = 0

    ''' <summary>
    ''' Controls whether the focus label is visible and whether a focus score is computed for each
    ''' row drawn.
    ''' </summary>
    Dim m_bDisplayFocusScore As Boolean = True

    ''' <summary>
    ''' Last far working distance sent to the camera, in thousandths of an inch.
    ''' </summary>
    Dim m_nCameraFarWorkingDistInMils As UInt32 = 0

    ''' <summary>
    ''' Follows the last focus mode sent from the radio buttons or from
    ''' ComputeAndMoveToFocusDistance.
    ''' </summary>
    Dim m_bCameraFixedFocusMode As Boolean = False

    ''' <summary>
    ''' Line rate passed with each tachometer-source command; it is also the initial illumination
    ''' countdown before Load replaces it.
    ''' </summary>
    Const m_CameraLineRate As UInt32 = 10000

    Public Sub New()

        ' This call is required by the designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Application Startup Exception -- DLL missing?")
        End Try

        Dim i As Integer
        i = 0
        ' Clears all five score slots, so the first averages are pulled toward 0 until four scores
        ' have arrived.
        While i <= FocusScoreArraySize
            m_arrImageFocusScore(i) = 0.0#
            i += 1
        End While
        graphicStopWatch = New Stopwatch()
        m_bListenEnabled = False

        m_ImageAccessMutex = New System.Threading.Mutex(False)
        ' Add any initialization after the InitializeComponent() call.
        ' Create Image BMP file.
        m_ImageBMP = New Bitmap(m_nImageSizeInBytes, m_NbrOfRowsinBMP, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ' 8192 * 3 = 24576 bytes per row is a multiple of 4, so the locked buffer has no row
        ' padding and its size is exactly Height * Width * 3.
        m_NbrOfBytesInBMP = m_ImageBMP.Height * m_ImageBMP.Width * 3

        ' One byte longer than the locked buffer because of the VB upper bound; the Marshal.Copy
        ' calls move exactly m_NbrOfBytesInBMP bytes.
        ReDim m_rgbValues(m_NbrOfBytesInBMP)
        m_bListenEnabled = False

        m_CameraImageUDPListner = Nothing

        'Disable 'Save Image' button.
        btnSaveImage.Enabled = False

        lblCameraIPAddr.Text = "Camera IP Address: " + m_strDeviceIPAddr + "::" + CStr(m_n8KCameraImageDataPort)

        m_nCurrentImageRow = 0

        ctlImagePicture.Image = m_ImageBMP
        ' Invalidated writes three equal bytes per pixel with a stride of Width * 3, which holds
        ' only for 24-bit RGB.
        If (Not ctlImagePicture.Image.PixelFormat = Imaging.PixelFormat.Format24bppRgb) Then
            MessageBox.Show("Format does not match")
        End If

        If m_bDisplayFocusScore Then
            lblFocusScore.Enabled = True
            lblFocusScore.Visible = True
        Else
            lblFocusScore.Enabled = False
            lblFocusScore.Visible = False
        End If

        ' Builds three list rows, Avg, Max and Min, each with four blank columns; Invalidated
        ' fills column k with the statistics of tap k.
        Dim arrStatisticsRowDescriptions(4) As String
        Dim newlistitem As ListViewItem

        arrStatisticsRowDescriptions(0) = "Avg"
        arrStatisticsRowDescriptions(1) = "   "
        arrStatisticsRowDescriptions(2) = "   "
        arrStatisticsRowDescriptions(3) = "   "
        arrStatisticsRowDescriptions(4) = "   "
        newlistitem = New ListViewItem(arrStatisticsRowDescriptions)
        ListView1.Items.Add(newlistitem)
        ' ReDim creates a fresh array, so each ListViewItem gets its own strings.
        ReDim arrStatisticsRowDescriptions(4)
        arrStatisticsRowDescriptions(0) = "Max"
        arrStatisticsRowDescriptions(1) = "   "
        arrStatisticsRowDescriptions(2) = "   "
        arrStatisticsRowDescriptions(3) = "   "
        arrStatisticsRowDescriptions(4) = "   "
        newlistitem = New ListViewItem(arrStatisticsRowDescriptions)
        ListView1.Items.Add(newlistitem)
        ReDim arrStatisticsRowDescriptions(4)
        arrStatisticsRowDescriptions(0) = "Min"
        arrStatisticsRowDescriptions(1) = "   "
        arrStatisticsRowDescriptions(2) = "   "
        arrStatisticsRowDescriptions(3) = "   "
        arrStatisticsRowDescriptions(4) = "   "
        newlistitem = New ListViewItem(arrStatisticsRowDescriptions)
        ListView1.Items.Add(newlistitem)

        ' The two gain-table reference points lie at pixels 4095 - 1400 = 2695 and 4095 + 1400 =
        ' 5495.
        Dim dPeakOffset As Double = 1400.0#
        Dim dCenterPixel As Double = 4095.0#
        Dim dDistance As Double = 5300.0#
        Dim dGainScale As Double = 1.07
        Dim dCosToUpperPeak, dCosToLowerPeak As Double

        Dim j As Integer
        For j = 0 To m_nImageSizeInBytes - 1
            ' dCosToUpperPeak and dCosToLowerPeak are dDistance divided by the hypotenuse of
            ' dDistance and the offset of j from dCenterPixel + dPeakOffset and from
            ' dCenterPixel - dPeakOffset. Each lies in (0, 1] and equals 1 at its point.
            dCosToUpperPeak = dDistance / Sqrt(dDistance * dDistance + ((j - dCenterPixel - dPeakOffset) ^ 2))
            dCosToLowerPeak = dDistance / Sqrt(dDistance * dDistance + ((j - dCenterPixel + dPeakOffset) ^ 2))
            ' Gain = 65536 / (dCosToUpperPeak * dCosToLowerPeak * dGainScale). At j = 4095 both
            ' factors are 5300 / 5481.8 = 0.967, and the product times 1.07 is about 1.000, so the
            ' entry is about 65517 (gain 1.0). At j = 0, dCosToUpperPeak = 0.694 and
            ' dCosToLowerPeak = 0.891, giving about 98980 (gain 1.51).
            m_arrGainWarpTable(j) = Convert.ToInt32((1.0# / ((dCosToUpperPeak * dCosToLowerPeak) * dGainScale)) * (65536.0#))
        Next

        Me.Text = "Camera Image Viewer -- " + m_strDeviceIPAddr
    End Sub

    Private Sub frmImageViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles MyBase.Load
        ' Holds the address strings in the order they are found; the selection dialog receives
        ' this array and the count.
        Dim StringAr(10) As String
        Dim strIPAddrMsg As String
        Dim larLocalHostIPAddresses() As IPAddress
        Dim iNbrOf192xxClasses As Integer = 0
        Dim strTemp As String = ""
        Dim uNbrOfLocalIPAddresses As UInt32 = 0
        Dim strLocalHostIPAddress As String
        Dim netSelectDlg As NetworkSelectDlg
        Dim IPByteArray() As Byte

        'Get, display, and verify selection of proper PC networking IP address.
        larLocalHostIPAddresses = Dns.GetHostAddresses(Dns.GetHostName())
        If (larLocalHostIPAddresses.Length > 1) Then
            strIPAddrMsg = "Multiple (" + CStr(larLocalHostIPAddresses.Length) + ") IP Addresses detected in this PC." + ControlChars.NewLine
        Else
            strIPAddrMsg = "One IP Address detected in this PC." + ControlChars.NewLine
        End If


        ' After this loop m_strLocalIPAddr holds the last address listed; strTemp holds the last
        ' one that has the private-network prefix tested below, and the count says how many had
        ' it.
        For Each objectIPAddress As IPAddress In larLocalHostIPAddresses
            IPByteArray = objectIPAddress.GetAddressBytes
            strLocalHostIPAddress = "   IP Address: " + objectIPAddress.ToString + ControlChars.NewLine
            StringAr(uNbrOfLocalIPAddresses) = objectIPAddress.ToString()
            uNbrOfLocalIPAddresses += 1
            m_strLocalIPAddr = objectIPAddress.ToString()
            strIPAddrMsg += strLocalHostIPAddress
            If (m_strLocalIPAddr.IndexOf("192.168") = 0) Then
                iNbrOf192xxClasses = iNbrOf192xxClasses + 1
                strTemp = m_strLocalIPAddr
            End If
        Next

        ' Exactly one prefixed address means it is used with no prompt. Otherwise, with a single
        ' address, the warning appears only when that address is loopback and the address is kept;
        ' with two or more, the operator must choose one. For example, two addresses with no
        ' prefixed one open the selection dialog.
        If (iNbrOf192xxClasses <> 1) Then
            If (uNbrOfLocalIPAddresses < 2) Then
                If (StringAr(0) = IPAddress.Loopback.ToString()) Then
                    MessageBox.Show("Warning: Only internal loopback IP address is avaliable." + ControlChars.NewLine + _
                                  "Is Camera's power on and is its network port connected to this PC?", "Camera Image Viewer")
                End If
            ElseIf (uNbrOfLocalIPAddresses > 1) Then
                netSelectDlg = New NetworkSelectDlg(StringAr, uNbrOfLocalIPAddresses)

                If (netSelectDlg.ShowDialog() = DialogResult.Cancel) Then
                    ' Return is needed so that a closing form does not go on to prompt for the
                    ' camera address and start listening.
                    Close()
                    Return
                End If
                m_strLocalIPAddr = netSelectDlg.GetNetworkSelection()

                strIPAddrMsg = strIPAddrMsg + ControlChars.NewLine + _
                               "Using local IP address of: " + m_strLocalIPAddr + " to communicate with Camera."

                MessageBox.Show(strIPAddrMsg, "Camera Image Viewer")
            End If
        Else
            m_strLocalIPAddr = strTemp
        End If

        lblLocalIPAddr.Text = "Local IP Address: " + m_strLocalIPAddr

        'Allow operator to change the Camera IP address.
        Dim cameraIPAddrDlg As CameraIPAddrPrompt
        ' Seeded with the current default; Cancel closes the form before anything is sent to the
        ' camera.
        cameraIPAddrDlg = New CameraIPAddrPrompt(m_strDeviceIPAddr)
        If (cameraIPAddrDlg.ShowDialog() = DialogResult.Cancel) Then
            Close()
            Return
        End If
        m_strDeviceIPAddr = cameraIPAddrDlg.CameraIPAddress
        ' Disposed here, so the error boxes it owned are let go on this thread, not by the finalizer.
        cameraIPAddrDlg.Dispose()

        lblCameraIPAddr.Text = "Camera PQIII IP Address: " + m_strDeviceIPAddr + "::" + CStr(m_n8KCameraImageDataPort)
        Me.Text = "Camera Image Viewer -- " + m_strDeviceIPAddr

        ' Interval is in milliseconds, so this is 25 s in ticks; with a 150 ms interval, 25000 /
        ' 150 = 166.7, which rounds to 167.
        m_nCtlTimerTicksToIlluminationRefresh = Convert.ToUInt32(25000.0# / ctlDataRxTimer.Interval)

        ' Scope trace length equals the row length.
        ctlOScopeDisplay.Initialize(m_nImageSizeInBytes)
        ctlUseGainCompensation.Checked = True
        ctlOScopeDisplay.Enabled = True

        m_bListenEnabled = False
        ' Listening starts automatically once both addresses are settled.
        Me.StartListening()

    End Sub
    ''' <summary>
    ''' StopListening closes the handle, so it is reopened to leave the camera in requested focus
    ''' mode, gain-compensation mode and diagnostic status requests before the form goes.
    ''' </summary>
    Private Sub frmImageViewer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Me.StopListening()

        Me.OpenCameraInterface()
        ZALDETIA_iMX31InterfaceLib.SetCameraFocusMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraFocusModeType.RequestedFocusMode)
        ZALDETIA_iMX31InterfaceLib.SetCameraVideoGainMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraVideoGainModeType.GainCompensationMode)
        ZALDETIA_iMX31InterfaceLib.SetCameraStatusRequestMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraStatusRequestFlagModeType.CameraDiagnosticStatusRequest)
        Me.CloseCameraInterface()

    End Sub
    ''' <summary>
    ''' Opens only when no handle is held, so nested callers share one handle. The result is true
    ''' when a handle is held and this call reported no error; when a handle is already open it is
    ''' true without any library call.
    ''' </summary>
    Private Function OpenCameraInterface() As Boolean
        Dim iErrorCode As Integer = 0
        If (m_hCameraInterface = IntPtr.Zero) Then
            iErrorCode = ZALDETIA_iMX31InterfaceLib.OpenCameraInterface(m_strLocalIPAddr, m_strDeviceIPAddr, _
                                                                   0, m_hCameraInterface)
        End If
        ' And evaluates both sides; a failed open leaves the handle at zero, so the result is
        ' false.
        Return ((m_hCameraInterface <> IntPtr.Zero) And (iErrorCode = 0))
    End Function
    ''' <summary>
    ''' The handle is zeroed even if the close reports an error, so the next OpenCameraInterface
    ''' makes a new connection; the result is true when nothing was open.
    ''' </summary>
    Private Function CloseCameraInterface() As Boolean
        Dim iErrorCode As Integer = 0
        If (m_hCameraInterface <> IntPtr.Zero) Then
            iErrorCode = ZALDETIA_iMX31InterfaceLib.CloseCameraInterface(m_hCameraInterface)
            m_hCameraInterface = IntPtr.Zero
        End If
        Return ((m_hCameraInterface = IntPtr.Zero) And (iErrorCode = 0))
    End Function

    ''' <summary>
    ''' The write counter is read with Interlocked because it can be advanced by another thread
    ''' through nextImageDataWriteIndex.
    ''' </summary>
    Public Function getImageDataWriteIndex() As Integer
        Return (Interlocked.Read(m_arrImageDataWR) And m_ImageDataIndexMask)
    End Function
    ''' <summary>
    ''' Returns the slot after the increment; for example, counter 15 becomes 16 and slot 0 is
    ''' returned.
    ''' </summary>
    Public Function nextImageDataWriteIndex() As Integer
        Return (Interlocked.Increment(m_arrImageDataWR) And m_ImageDataIndexMask)
    End Function
    ''' <summary>
    ''' The read counter is changed only by the UI-thread paint path in this form, so plain
    ''' arithmetic is used.
    ''' </summary>
    Public Function getImageDataReadIndex() As Integer
        Return (m_arrImageDataRD And m_ImageDataIndexMask)
    End Function
    ''' <summary>
    ''' Called once, at the end of Invalidated, after every read of the current slot is done.
    ''' </summary>
    Public Function nextImageDataReadIndex() As Integer
        m_arrImageDataRD += 1
        Return (m_arrImageDataRD And m_ImageDataIndexMask)
    End Function
    ''' <summary>
    ''' Each refresh uses at most one row, so rows arriving faster than this timer ticks build up in
    ''' the ring.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If (getImageDataWriteIndex() <> getImageDataReadIndex()) Then
            ctlImagePicture.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Uses the oldest pending ring row: scope trace, focus score, the four tap statistics, then
    ''' one bitmap row. The read index is advanced last. Any invalidation of the picture box runs
    ''' this, not only Timer1.
    ''' </summary>
    Private Sub ctlImagePicture_Invalidated(ByVal sender As Object, ByVal e As InvalidateEventArgs) Handles ctlImagePicture.Invalidated

        Dim nBMPRowoffset As Integer
        Dim rectImg As Rectangle
        Dim bmpImageDataPtr As System.Drawing.Imaging.BitmapData
        ' Improved performance code
        Dim bytePixel As Byte
        Dim uRowIndex As Integer
        Dim ptr As IntPtr
        Dim nTapPixelIndex As Integer
        Dim i, j, nScaledPixel As Integer

        Dim dPixelMaxValue As Double
        Dim dPixelMinValue As Double

        ' With nothing pending the handler does nothing, and the bitmap keeps its last content.
        If getImageDataWriteIndex() <> getImageDataReadIndex() Then
            If (m_bWarpImageData) Then
                ' The row is copied first so that scaling does not change the ring data read
                ' below.
                Array.Copy(m_arrImageData, (getImageDataReadIndex() * m_nImageSizeInBytes), m_arrGainWarpedImage, 0, m_nImageSizeInBytes)

                ' Bytes 0 to 24 pass to the scope unchanged.
                For j = 25 To m_nImageSizeInBytes - 1
                    ' Fixed-point multiply: a pixel of 100 with an entry of 98980 gives 9,898,000
                    ' >> 16 = 151; a pixel of 200 gives 302, which is clamped to 255.
                    nScaledPixel = ((Convert.ToInt32(m_arrGainWarpedImage(j)) * m_arrGainWarpTable(j)) >> 16)
                    If (nScaledPixel > 255) Then
                        nScaledPixel = 255
                    End If
                    m_arrGainWarpedImage(j) = Convert.ToByte(nScaledPixel)
                Next

                ctlOScopeDisplay.UpdateScopeEx(m_arrGainWarpedImage, 0)
            Else
                ' Unwarped case: the scope reads straight from the ring at the current slot's
                ' offset.
                ctlOScopeDisplay.UpdateScopeEx(m_arrImageData, getImageDataReadIndex() * m_nImageSizeInBytes)
            End If

            If (m_bDisplayFocusScore = True) Then

                Dim strPixelData() As Byte

                Dim dCurrentFocus As Double
                dCurrentFocus = 0.0#


                Dim iZoomWindowLeftPixel As Integer
                Dim iZoomWindowRightPixel As Integer
                Dim iPixelRangeAvail

                iZoomWindowLeftPixel = 0
                iZoomWindowRightPixel = 0

                ' If the scope reports a zoom window, only that span is scored. For example, left
                ' 1000 and right 1200 copy 200 bytes starting at slot offset + 1000.
                If ctlOScopeDisplay.GetZoomWindowParameters(iZoomWindowLeftPixel, iZoomWindowRightPixel) = True Then

                    iPixelRangeAvail = iZoomWindowRightPixel - iZoomWindowLeftPixel
                    ' The VB bound gives 201 bytes for a 200-pixel span; the copy and the count
                    ' passed on both use 200.
                    ReDim strPixelData(iPixelRangeAvail)
                    Array.Copy(m_arrImageData, (getImageDataReadIndex() * m_nImageSizeInBytes) + iZoomWindowLeftPixel, strPixelData, 0, iPixelRangeAvail)

                    dCurrentFocus = FocusMeasurementTool.EvaluateFocus(strPixelData, iPixelRangeAvail, 1)

                Else

                    Dim arrRowPixels() As Byte
                    Dim offsetForImageMiddle As Integer

                    ReDim arrRowPixels(m_nImageSizeInBytes - 1)
                    offsetForImageMiddle = 0

                    ' The row's pixels after the 22-byte header land at the start of arrRowPixels,
                    ' and the score covers those 8170 pixels.
                    Array.Copy(m_arrImageData, (getImageDataReadIndex() * m_nImageSizeInBytes) + m_nOffsetToFirstPixel, arrRowPixels, _
                        0, (m_nImageSizeInBytes - m_nOffsetToFirstPixel))

                    dCurrentFocus = FocusMeasurementTool.EvaluateFocus(arrRowPixels, m_nImageSizeInBytes - m_nOffsetToFirstPixel, 1)

                End If

                ' Stores the newest score, then averages slots 0 to 3. After the first row the
                ' average is that score / 4, because the other slots are still 0.
                m_arrImageFocusScore(m_nImageFocusScoreIndex) = dCurrentFocus
                dCurrentFocus = 0.0#
                Dim iCurrentScoreIdx As Integer

                For iCurrentScoreIdx = 0 To FocusScoreArraySize - 1
                    dCurrentFocus += m_arrImageFocusScore(iCurrentScoreIdx)
                Next

                dCurrentFocus /= Convert.ToDouble(FocusScoreArraySize)
                m_nImageFocusScoreIndex += 1
                ' And 3 wraps the index from 3 back to 0.
                m_nImageFocusScoreIndex = m_nImageFocusScoreIndex And (FocusScoreArraySize - 1)

                ' The averaged score is shown multiplied by 100.
                lblFocusScore.Text = (dCurrentFocus * 100.0#).ToString("#####.#")

            End If

            Dim dTapSampleCount As Double
            Dim dPixelValueSum As Double
            Dim dComputedPixelValue As Double

            dTapSampleCount = 0.0# : dPixelValueSum = 0.0#
            dPixelMaxValue = 0.0# : dPixelMinValue = 256
            dComputedPixelValue = 0.0#

            dTapSampleCount = 0.0# : dPixelValueSum = 0.0#
            dPixelMaxValue = 0.0# : dPixelMinValue = 256

            ' Taps 1 and 2 are the even and odd bytes of 3968 to 4095; taps 3 and 4 are the even
            ' and odd bytes of 4096 to 4223. Each tap has 64 samples, so the divisor below is
            ' never 0. The offsets are within the ring row being shown.
            nTapPixelIndex = &HF80
            While (nTapPixelIndex <= &HFFF)
                dComputedPixelValue = Convert.ToDouble(m_arrImageData(getImageDataReadIndex() * m_nImageSizeInBytes + nTapPixelIndex))
                dPixelValueSum += dComputedPixelValue
                If (dComputedPixelValue > dPixelMaxValue) Then
                    dPixelMaxValue = dComputedPixelValue
                End If
                If (dComputedPixelValue < dPixelMinValue) Then
                    dPixelMinValue = dComputedPixelValue
                End If
                dTapSampleCount += 1.0#
                nTapPixelIndex += 2
            End While
            ' 64 samples per tap; max starts at 0 and min at 256, so the first sample sets both.
            dPixelValueSum /= dTapSampleCount
            ListView1.Items(0).SubItems(1).Text = dPixelValueSum.ToString("0.00")
            ListView1.Items(1).SubItems(1).Text = dPixelMaxValue.ToString("0.0")
            ListView1.Items(2).SubItems(1).Text = dPixelMinValue.ToString("0.0")


            dTapSampleCount = 0.0# : dPixelValueSum = 0.0#
            dPixelMaxValue = 0.0# : dPixelMinValue = 256

            ' Odd bytes of the same range go to column 2.
            nTapPixelIndex = &HF80 + 1
            While (nTapPixelIndex <= &HFFF)
                dComputedPixelValue = Convert.ToDouble(m_arrImageData(getImageDataReadIndex() * m_nImageSizeInBytes + nTapPixelIndex))
                dPixelValueSum += dComputedPixelValue
                If (dComputedPixelValue > dPixelMaxValue) Then
                    dPixelMaxValue = dComputedPixelValue
                End If
                If (dComputedPixelValue < dPixelMinValue) Then
                    dPixelMinValue = dComputedPixelValue
                End If
                dTapSampleCount += 1.0#
                nTapPixelIndex += 2
            End While
            dPixelValueSum /= dTapSampleCount
            ListView1.Items(0).SubItems(2).Text = dPixelValueSum.ToString("0.00")
            ListView1.Items(1).SubItems(2).Text = dPixelMaxValue.ToString("0.0")
            ListView1.Items(2).SubItems(2).Text = dPixelMinValue.ToString("0.0")

            dTapSampleCount = 0.0# : dPixelValueSum = 0.0#
            dPixelMaxValue = 0.0# : dPixelMinValue = 256

            ' Even bytes 4096 to 4222 go to column 3, and the odd ones after this loop go to
            ' column 4.
            nTapPixelIndex = &H1000
            While (nTapPixelIndex <= &H107F)
                dComputedPixelValue = Convert.ToDouble(m_arrImageData(getImageDataReadIndex() * m_nImageSizeInBytes + nTapPixelIndex))
                dPixelValueSum += dComputedPixelValue
                If (dComputedPixelValue > dPixelMaxValue) Then
                    dPixelMaxValue = dComputedPixelValue
                End If
                If (dComputedPixelValue < dPixelMinValue) Then
                    dPixelMinValue = dComputedPixelValue
                End If
                dTapSampleCount += 1.0#
                nTapPixelIndex += 2
            End While
            dPixelValueSum /= dTapSampleCount
            ListView1.Items(0).SubItems(3).Text = dPixelValueSum.ToString("0.00")
            ListView1.Items(1).SubItems(3).Text = dPixelMaxValue.ToString("0.0")
            ListView1.Items(2).SubItems(3).Text = dPixelMinValue.ToString("0.0")


            dTapSampleCount = 0.0# : dPixelValueSum = 0.0#
            dPixelMaxValue = 0.0# : dPixelMinValue = 256

            nTapPixelIndex = &H1000 + 1
            While (nTapPixelIndex <= &H107F)
                dComputedPixelValue = Convert.ToDouble(m_arrImageData(getImageDataReadIndex() * m_nImageSizeInBytes + nTapPixelIndex))
                dPixelValueSum += dComputedPixelValue
                If (dComputedPixelValue > dPixelMaxValue) Then
                    dPixelMaxValue = dComputedPixelValue
                End If
                If (dComputedPixelValue < dPixelMinValue) Then
                    dPixelMinValue = dComputedPixelValue
                End If
                dTapSampleCount += 1.0#
                nTapPixelIndex += 2
            End While
            dPixelValueSum /= dTapSampleCount
            ListView1.Items(0).SubItems(4).Text = dPixelValueSum.ToString("0.00")
            ListView1.Items(1).SubItems(4).Text = dPixelMaxValue.ToString("0.0")
            ListView1.Items(2).SubItems(4).Text = dPixelMinValue.ToString("0.0")

            rectImg = New Rectangle(0, 0, m_ImageBMP.Width, m_ImageBMP.Height)

            ' The whole bitmap is locked and copied out and back so that one managed array can be
            ' written with plain indexes.
            bmpImageDataPtr = m_ImageBMP.LockBits(rectImg, Imaging.ImageLockMode.ReadWrite, m_ImageBMP.PixelFormat)

            ptr = bmpImageDataPtr.Scan0

            Marshal.Copy(ptr, m_rgbValues, 0, m_NbrOfBytesInBMP)

            uRowIndex = m_nCurrentImageRow
            ' Row r starts at r * 24576 bytes; for example, row 5 starts at byte 122,880.
            nBMPRowoffset = (m_nCurrentImageRow * m_ImageBMP.Width * 3)
            For i = 0 To m_nImageSizeInBytes - 1
                bytePixel = m_arrImageData(getImageDataReadIndex _
                                                    * m_nImageSizeInBytes + i)
                ' The same byte goes into blue, green and red, so each pixel is gray at the
                ' camera's value.
                m_rgbValues(nBMPRowoffset) = bytePixel
                m_rgbValues(nBMPRowoffset + 1) = bytePixel
                m_rgbValues(nBMPRowoffset + 2) = bytePixel
                nBMPRowoffset += 3
            Next

            ' Copies the whole buffer back before UnlockBits so the edited row is kept in the
            ' bitmap.
            Marshal.Copy(m_rgbValues, 0, ptr, m_NbrOfBytesInBMP)

            m_ImageBMP.UnlockBits(bmpImageDataPtr)
            ' After row 127 the next row written is 0, so new rows overwrite the oldest at a
            ' moving position rather than scrolling.
            m_nCurrentImageRow += 1
            If (m_nCurrentImageRow >= m_ImageBMP.Height) Then
                m_nCurrentImageRow = 0
            End If
            ' Marks the row as used; the next Timer1 tick repaints again if more rows are waiting.
            nextImageDataReadIndex()
        End If

    End Sub

    Private Sub ctlImagePicture_MouseEnter(ByVal sender As Object, _
    ByVal e As EventArgs) Handles ctlImagePicture.MouseEnter
        'Make cursor crossed.
        Cursor = Cursors.Cross
    End Sub

    Private Sub ctlImagePicture_MouseLeave(ByVal sender As Object, _
      ByVal e As EventArgs) Handles ctlImagePicture.MouseLeave
        'Clear label text in upperleft corner screen.
        lblPixelX.Text = ""
        lblPixelY.Text = ""
        'Make cursor default.
        Cursor = Cursors.Default
    End Sub

    Private Sub ctlImagePicture_MouseMove(ByVal sender As Object, _
      ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlImagePicture.MouseMove
        Dim iX, iY As Integer

        ' Get the pixel coordinates of the point in the PictureBox
        ' that the mouse just moved to.
        iX = Math.Floor(CDbl(m_nImageSizeInBytes) / _
                                CDbl(ctlImagePicture.ClientSize.Width) * e.Location.X)
        ' Same scaling for height against the 128 bitmap rows.
        iY = Math.Floor(CDbl(m_NbrOfRowsinBMP) / _
                        CDbl(ctlImagePicture.ClientSize.Height) * e.Location.Y)

        ' If we're over the bitmap, display the mouse position and
        ' the color of the pixel.
        If (iX >= 0 And iY > 0 And _
              iX < m_nImageSizeInBytes And iY < m_NbrOfRowsinBMP) Then
            ' Display the mouse position and the pixel color.
            lblPixelX.Text = "X: " & iX.ToString

            ' lblPixelY shows the green value of the pixel under the cursor, which is the camera
            ' byte for these gray rows; row 0 is excluded by the test above.
            If (m_ImageAccessMutex.WaitOne(10, False)) Then
                lblPixelY.Text = "Y: " & m_ImageBMP.GetPixel _
                             (iX, iY).G.ToString
                m_ImageAccessMutex.ReleaseMutex()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Listening is stopped for the duration and restarted if it was on. With
    ''' bSaveSingleScanDataOnly false the bitmap is written to filename; in both cases the newest
    ''' ring row is written as &lt;name&gt;_scan.csv in the same folder. An empty filename saves
    ''' nothing.
    ''' </summary>
    Private Sub SaveImage(ByVal filename As String, ByVal bSaveSingleScanDataOnly As Boolean)
        Dim bRestartImageData As Boolean = m_bListenEnabled
        If bRestartImageData Then
            StopListening()
        End If

        ' Is the directory used to save the images valid?
        If String.IsNullOrEmpty(m_strImageSaveDirectory) Or Not Directory.Exists(m_strImageSaveDirectory) Then
            ' Fallback used when no valid folder is remembered; it is replaced just below by the
            ' folder of the given filename.
            m_strImageSaveDirectory = My.Application.Info.DirectoryPath
        End If

        Try

            If String.IsNullOrEmpty(filename) = False Then
                'Collect the directory path from the long filename
                m_strImageSaveDirectory = System.IO.Path.GetDirectoryName(filename)

                If bSaveSingleScanDataOnly = False Then
                    'Save the 2D image.
                    m_ImageBMP.Save(filename)
                End If

                Dim strOnlyScanDataFilename As String = System.IO.Path.GetFileNameWithoutExtension(filename) + "_scan.csv"
                strOnlyScanDataFilename = m_strImageSaveDirectory + "\" + strOnlyScanDataFilename

                Dim swTextFile As IO.StreamWriter
                swTextFile = New IO.StreamWriter(File.Open(strOnlyScanDataFilename, IO.FileMode.Create))

                Dim iImageIndex As Integer
                Dim iPixelIndex As Integer
                ' The newest row is the slot before the write index, wrapping to 15. For example,
                ' write counter 33 gives slot 1, so slot 0 is written.
                iImageIndex = getImageDataWriteIndex() - 1
                If (iImageIndex < 0) Then
                    iImageIndex = m_ImageDataRows - 1
                End If
                For iPixelIndex = 0 To m_nImageSizeInBytes - 1
                    ' One decimal byte value per line, 8192 lines.
                    swTextFile.WriteLine(m_arrImageData(iImageIndex * m_nImageSizeInBytes + iPixelIndex))
                Next
                swTextFile.Close()

            End If
        Catch ex As Exception
            ' Any exception from saving or writing is shown in a box, and listening is still
            ' restarted below.
            MessageBox.Show("ERROR during SaveImage() caught exceptione: " + ex.ToString(), "Camera Image Viewer")
        Finally
        End Try

        If bRestartImageData Then
            StartListening()
        End If
    End Sub
    ''' <summary>
    ''' A new dialog starts with an empty FileName, so cancelling leaves it empty and nothing is
    ''' saved.
    ''' </summary>
    Private Sub btnSaveImage_Click_1(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles btnSaveImage.Click

        Dim saveFileDlg As SaveFileDialog

        ' Is the directory used to save the images valid?
        If (String.IsNullOrEmpty(m_strImageSaveDirectory) _
                Or (Directory.Exists(m_strImageSaveDirectory) = False)) Then
            m_strImageSaveDirectory = My.Application.Info.DirectoryPath
        End If

        saveFileDlg = New SaveFileDialog
        Try
            saveFileDlg.InitialDirectory = m_strImageSaveDirectory
            saveFileDlg.Filter = "PNG File (*.png)|*.png"
            saveFileDlg.ShowDialog()
            If String.IsNullOrEmpty(saveFileDlg.FileName) = False Then

                'Collect the directory path from the long filename
                m_strImageSaveDirectory = System.IO.Path.GetDirectoryName(saveFileDlg.FileName)
                SaveImage(saveFileDlg.FileName, False)

            End If

        Catch ex As Exception
            MessageBox.Show("ERROR caught exceptione: " + ex.ToString(), "Camera Image Viewer")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Turning illumination on also reloads the refresh countdown to 5000 / 150 = 33 ticks, about 5
    ''' s, even when the handle cannot be opened, so the next try comes 5 s later.
    ''' </summary>
    Private Sub SetIlluminationState(ByVal bOnState As Boolean)
        ' The countdown is reloaded before the open is tried, so a failed open does not bring the
        ' count to 0 on the next tick.
        If (bOnState = True) Then m_nCtlTimerTicksToIlluminationRefresh = Convert.ToUInt32(5000.0# / ctlDataRxTimer.Interval)
        ' The handle is left open here; callers that need it closed call CloseCameraInterface, and
        ' the next OpenCameraInterface reuses it.
        If (OpenCameraInterface()) Then
            Dim illuminationMode As Integer = 0
            If (bOnState = True) Then
                illuminationMode = 1
            End If

            ZALDETIA_iMX31InterfaceLib.SetCameraIlluminationMode(m_hCameraInterface, illuminationMode)

        End If

    End Sub

    ''' <summary>
    ''' The flag and the listener are dropped first, so the data-rx timer stops its checks before
    ''' the camera is told to stop sending.
    ''' </summary>
    Private Sub StopListening()
        m_bListenEnabled = False

        'Delete UDP listener object if present.
        If (m_CameraImageUDPListner IsNot Nothing) Then
            m_CameraImageUDPListner.Dispose()
            m_CameraImageUDPListner = Nothing
        End If

        If (OpenCameraInterface()) Then

            Dim TxImageDestIPAddress() As Byte
            Dim ImageAcquireData As ZALDETIA_iMX31InterfaceLib.IMAGE_ACQUIRE_DATA

            ImageAcquireData = New ZALDETIA_iMX31InterfaceLib.IMAGE_ACQUIRE_DATA
            ' Transmit disabled; the other fields are still filled with the multicast destination,
            ' the image port and a 30 ms period.
            ImageAcquireData.btEnableImageTx = 0
            ImageAcquireData.btIPMessageType = 1

            TxImageDestIPAddress = System.Text.Encoding.UTF8.GetBytes(m_strCameraMultiCastIPAddr)
            ' The destination is sent as text in a zero-filled fixed buffer of IPADDR_STRING_SIZE
            ' bytes, so shorter text ends in zeros; text longer than the buffer makes Array.Copy
            ' throw.
            ImageAcquireData.arrDestIPAddr = New Byte(ZALDETIA_iMX31InterfaceLib.IPADDR_STRING_SIZE - 1) {}
            Array.Clear(ImageAcquireData.arrDestIPAddr, 0, ZALDETIA_iMX31InterfaceLib.IPADDR_STRING_SIZE)
            System.Array.Copy(TxImageDestIPAddress, ImageAcquireData.arrDestIPAddr, TxImageDestIPAddress.Length)
            ImageAcquireData.nDestinationPort = m_n8KCameraImageDataPort
            ImageAcquireData.nUpdatePeriodInMSec = 30

            ZALDETIA_iMX31InterfaceLib.SetCameraTransmitImageDataMode(m_hCameraInterface, ImageAcquireData)

            ' Tachometer switched to the external source when image output stops.
            ZALDETIA_iMX31InterfaceLib.SetCameraTachometerSource(m_hCameraInterface, m_CameraLineRate, ZALDETIA_iMX31InterfaceLib.TachometerSourceType.ExternalTachometer)
            SetIlluminationState(False)

            CloseCameraInterface()
        End If
        ' The button label changes even when the handle could not be opened.
        btnListen.Text = "Start Image Display"
    End Sub
    ''' <summary>
    ''' Sets the listening flag, then, only if the handle opens: no status requests, a simulated
    ''' tachometer, transmit enabled to the chosen destination, illumination on, a new listener, the
    ''' Save button enabled and the handle closed.
    ''' </summary>
    Private Sub StartListening()

        m_bListenEnabled = True

        'Command Camera to output imaging data.
        If (OpenCameraInterface()) Then

            ' Status requests are turned off while rows are streaming; FormClosing turns
            ' diagnostic requests back on.
            ZALDETIA_iMX31InterfaceLib.SetCameraStatusRequestMode(m_hCameraInterface, _
                ZALDETIA_iMX31InterfaceLib.CameraStatusRequestFlagModeType.NoCameraStatusRequest)
            ZALDETIA_iMX31InterfaceLib.SetCameraTachometerSource(m_hCameraInterface, _
                                                            m_CameraLineRate, _
                                                            ZALDETIA_iMX31InterfaceLib.TachometerSourceType.SimulateAt10KHz)

            Dim TxImageDestIPAddress() As Byte
            Dim ImageAcquireData As ZALDETIA_iMX31InterfaceLib.IMAGE_ACQUIRE_DATA
            ImageAcquireData = New ZALDETIA_iMX31InterfaceLib.IMAGE_ACQUIRE_DATA
            If (m_bUseUDPMultiCast = True) Then
                ImageAcquireData.btEnableImageTx = 1
                ImageAcquireData.btIPMessageType = 1
                TxImageDestIPAddress = System.Text.Encoding.UTF8.GetBytes(m_strCameraMultiCastIPAddr)
                ImageAcquireData.arrDestIPAddr = New Byte(ZALDETIA_iMX31InterfaceLib.IPADDR_STRING_SIZE - 1) {}
            Else
                ImageAcquireData.btEnableImageTx = 1
                ' Message type 0 with this PC's own address as destination for unicast, and type 1
                ' with the group address for multicast.
                ImageAcquireData.btIPMessageType = 0
                TxImageDestIPAddress = System.Text.Encoding.UTF8.GetBytes(m_strLocalIPAddr)
                ImageAcquireData.arrDestIPAddr = New Byte(ZALDETIA_iMX31InterfaceLib.IPADDR_STRING_SIZE - 1) {}
            End If

            Array.Clear(ImageAcquireData.arrDestIPAddr, 0, ZALDETIA_iMX31InterfaceLib.IPADDR_STRING_SIZE)
            Array.Copy(TxImageDestIPAddress, ImageAcquireData.arrDestIPAddr, TxImageDestIPAddress.Length)
            ImageAcquireData.nDestinationPort = m_n8KCameraImageDataPort
            ImageAcquireData.nUpdatePeriodInMSec = 30

            ZALDETIA_iMX31InterfaceLib.SetCameraTransmitImageDataMode(m_hCameraInterface, ImageAcquireData)

            'Create UDP Packet arrival async. listener.
            SetIlluminationState(True)
            ' Called while already listening (after Save Focus Images), the listener held is closed first.
            If (m_CameraImageUDPListner IsNot Nothing) Then m_CameraImageUDPListner.Dispose()

            If (m_bUseUDPMultiCast = True) Then
                ' Multicast listener: joined to the group address on the image port.
                m_CameraImageUDPListner = New UDPListner(Me, m_strLocalIPAddr, _
                                                         m_strCameraMultiCastIPAddr, m_n8KCameraImageDataPort, _
                                                         True, m_bUseUDPMultiCast)
            Else
                ' Unicast listener: given the camera's address as the source to receive from.
                m_CameraImageUDPListner = New UDPListner(Me, m_strLocalIPAddr, _
                                                         m_strDeviceIPAddr, m_n8KCameraImageDataPort, _
                                                         True, m_bUseUDPMultiCast)
            End If

            ' SpinUp is called only after the camera has been told where to send.
            m_CameraImageUDPListner.SpinUp()

            btnSaveImage.Enabled = True
            btnListen.Text = "Stop Image Display"
            CloseCameraInterface()

        End If
    End Sub
    ''' <summary>
    ''' Toggles on the listening flag; the button text is set by StopListening and StartListening.
    ''' </summary>
    Private Sub btnListen_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles btnListen.Click
        ctlOScopeDisplay.Enabled = True
        If (m_bListenEnabled) Then
            StopListening()
        Else
            StartListening()
        End If
    End Sub
    ''' <summary>
    ''' For a chosen .png or .bmp, writes &lt;name&gt;_histo.csv beside it: 256 lines of "value,
    ''' percent" for the red channel over the first four rows at most. For example, 8192 of 32768
    ''' pixels at value 10 gives a line of 10, 25.
    ''' </summary>
    Private Sub CreateHistogramToolStripMenuItem_Click_1(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles CreateHistogramToolStripMenuItem.Click
        Dim openFileDlg As OpenFileDialog
        openFileDlg = New OpenFileDialog


        ' Is the directory used to save the images valid?
        If (String.IsNullOrEmpty(m_strImageSaveDirectory) _
                Or (Directory.Exists(m_strImageSaveDirectory) = False)) Then
            m_strImageSaveDirectory = My.Application.Info.DirectoryPath
        End If

        openFileDlg.InitialDirectory = m_strImageSaveDirectory
        openFileDlg.Filter = "PNG File (*.png)|*.png|BMP File (*.bmp)|*.bmp"

        If (openFileDlg.ShowDialog() = DialogResult.OK) Then
            If String.IsNullOrEmpty(openFileDlg.FileName) = False Then

                'Collect the directory path from the long filename
                m_strImageSaveDirectory = System.IO.Path.GetDirectoryName(openFileDlg.FileName)

                Dim comparisonToPerform As System.Globalization.CultureInfo
                Dim strFileNameForHistogramData As String
                strFileNameForHistogramData = openFileDlg.FileName
                ' An empty name gives the invariant culture, so the extension test ignores case
                ' the same way on every system locale.
                comparisonToPerform = New System.Globalization.CultureInfo("", False)
                If (strFileNameForHistogramData.EndsWith(".png", True, comparisonToPerform) Or _
                    strFileNameForHistogramData.EndsWith(".bmp", True, comparisonToPerform)) Then
                    ' Removes the four-character extension before adding the suffix.
                    strFileNameForHistogramData = strFileNameForHistogramData.Remove(strFileNameForHistogramData.Length - 4, 4)
                    strFileNameForHistogramData = strFileNameForHistogramData + "_histo.csv"

                    Try

                        Cursor.Current = Cursors.WaitCursor

                        Dim swHistoDataFile As IO.StreamWriter
                        swHistoDataFile = New IO.StreamWriter(File.Open(strFileNameForHistogramData, IO.FileMode.Create))

                        Dim imageDataFromDisk As Bitmap
                        imageDataFromDisk = Image.FromFile(openFileDlg.FileName)
                        Dim pixelDetail As Integer
                        ' Bound 256 gives 257 counters; red values 0 to 255 index them directly.
                        Dim histoDataForEachPixelValue(256) As Integer
                        For pixelDetail = 0 To 255
                            histoDataForEachPixelValue(pixelDetail) = 0
                        Next

                        'Gather histogram data for each possible pixel value.
                        Dim x, y, maxY, maxX, totalPixels As Integer

                        'Only process first four rows of bitmap.
                        maxY = imageDataFromDisk.Height - 1
                        If (maxY > 3) Then
                            maxY = 3
                        End If
                        maxX = imageDataFromDisk.Width - 1
                        For y = 0 To maxY
                            For x = 0 To maxX
                                Dim pixelRGBValue As Color
                                Dim pixelData As Integer

                                pixelRGBValue = imageDataFromDisk.GetPixel(x, y)
                                pixelData = pixelRGBValue.R
                                histoDataForEachPixelValue(pixelData) += 1
                            Next
                        Next
                        ' Divisor is width times the rows actually scanned, so a 2-row image uses
                        ' 2 * width.
                        totalPixels = (imageDataFromDisk.Width * (maxY + 1))

                        For pixelDetail = 0 To 255
                            swHistoDataFile.WriteLine(pixelDetail & ", " & _
                                    ((histoDataForEachPixelValue(pixelDetail) * 100.0#) / totalPixels))

                        Next

                        swHistoDataFile.Close()
                        imageDataFromDisk.Dispose()

                    Catch ex As Exception
                        Cursor.Current = Cursors.Default
                        MessageBox.Show("ERROR caught exceptione: " + ex.ToString(), "Camera Image Viewer")

                    Finally
                        Cursor.Current = Cursors.Default
                    End Try
                Else
                    MessageBox.Show("Error: Must select a filename with the extension '.bmp' or '.png'")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' While listening: at a count of 0, toggles the indicator and sets the count to 1; at 1 or 2,
    ''' increments it; above 2, shows red. From the starting value 1, red appears on the third tick
    ''' with no reset. It also counts down to the next illumination refresh.
    ''' </summary>
    Private Sub ctlDataRxTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ctlDataRxTimer.Tick
        Const kiWaitForDataRxCount As Integer = 0
        Const kiNbrOfRetriesBeforeDisplayingNoData As Integer = 2
        If (m_bListenEnabled = True) Then
            If (m_nNoImageDataRxCount = kiWaitForDataRxCount) Then
                m_nNoImageDataRxCount += 1
                m_nLastImageColor = (m_nLastImageColor Xor 1)
                If (m_nLastImageColor = 0) Then
                    ctlImageDataRx.BackColor = Color.Transparent
                Else
                    ctlImageDataRx.BackColor = Color.LightGreen
                End If

            ElseIf (m_nNoImageDataRxCount > kiNbrOfRetriesBeforeDisplayingNoData) Then
                ctlImageDataRx.BackColor = Color.Red
            Else
                m_nNoImageDataRxCount += 1
            End If

            ' SetIlluminationState(True) reloads this count, so it never goes below 0.
            m_nCtlTimerTicksToIlluminationRefresh -= 1
            If (m_nCtlTimerTicksToIlluminationRefresh = 0) Then
                SetIlluminationState(True)
            End If
        Else
            ctlImageDataRx.BackColor = Color.Transparent
        End If

    End Sub

    ''' <summary>
    ''' Steps the focus from start to finish, in thousandths of an inch, and saves the newest row at
    ''' each step. Listening is stopped for the dialogs, started again for the sweep, and restarted
    ''' at the end if it was on at entry.
    ''' </summary>
    Private Sub SaveFocusImagesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) _
                    Handles SaveFocusImagesToolStripMenuItem.Click

        Dim bRestartImageData As Boolean = m_bListenEnabled

        If bRestartImageData Then
            StopListening()
        End If

        Dim frmGatherData As ImageGatherDataForm
        frmGatherData = New ImageGatherDataForm()

        If (frmGatherData.ShowDialog() <> DialogResult.OK) Then
            frmGatherData.Dispose()
            Return
        End If

        Dim nRetCode As Integer

        Dim nStartFocusPositionVal As UInt32
        Dim nFinishFocusPositionVal As UInt32
        Dim nFocusStepSize As UInt32
        Dim nNextLikelyFocusVal As UInt32
        Dim nPrevMeasFocusVal As UInt32

        ' Inches become thousandths, rounded; for example, 10 to 12 in with a 0.5 in step gives
        ' 10000 to 12000 in steps of 500, five positions.
        nStartFocusPositionVal = Convert.ToUInt32(frmGatherData.m_dStartFocusPositionInInches * 1000.0#)
        nFinishFocusPositionVal = Convert.ToUInt32(frmGatherData.m_dFinishFocusPositionInInches * 1000.0#)
        nFocusStepSize = Convert.ToUInt32(frmGatherData.m_dFocusStepSizeInInches * 1000.0#)
        frmGatherData.Dispose()

        nNextLikelyFocusVal = nStartFocusPositionVal

        Dim SaveFolderDialog As FolderBrowserDialog
        SaveFolderDialog = New FolderBrowserDialog()
        Try
            SaveFolderDialog.RootFolder = Environment.SpecialFolder.Personal
            SaveFolderDialog.ShowNewFolderButton = True
            SaveFolderDialog.Description = "Select the directory in which to save the focus images."
            ' Cancelling the folder dialog returns here before the sweep.
            If (SaveFolderDialog.ShowDialog() <> DialogResult.OK) Then
                Return
            End If

            If String.IsNullOrEmpty(SaveFolderDialog.SelectedPath) = False Then
                'Collect the directory path.
                m_strImageSaveDirectory = SaveFolderDialog.SelectedPath

            Else
                m_strImageSaveDirectory = My.Application.Info.DirectoryPath
            End If

        Catch ex As Exception
            MessageBox.Show("ERROR caught exceptione: " + ex.ToString(), "Camera Image Viewer")
            m_strImageSaveDirectory = My.Application.Info.DirectoryPath
        Finally
        End Try

        Me.Cursor = Cursors.WaitCursor

        'Ensure That Camera's illumination is non-zero
        If (m_bListenEnabled = False) Then
            StartListening()
        End If
        OpenCameraInterface()
        SetIlluminationState(True)

        ' nRetCode still holds its default 0 here, so the sweep always runs.
        If (nRetCode = 0) Then
            For nNextLikelyFocusVal = nStartFocusPositionVal _
                            To nFinishFocusPositionVal Step nFocusStepSize

                ' Illumination is turned on again at each step, which also reloads the refresh
                ' countdown.
                SetIlluminationState(True)
                nRetCode = ZALDETIA_iMX31InterfaceLib.MoveToFSMPositionInMilliInch(m_hCameraInterface, _
                                                            nNextLikelyFocusVal)

                If (nRetCode = 0) Then
                    ' 80 ms wait after a move before the position is read back.
                    Threading.Thread.Sleep(80)

                    nRetCode = ZALDETIA_iMX31InterfaceLib.ReportFSMPosition(m_hCameraInterface, nPrevMeasFocusVal)

                    'We have successfully move the FSM, now save the image data file to the disk drive.
                    Dim strOutputFileName As String
                    ' Name carries the requested and the reported positions; SaveImage writes only
                    ' the _scan.csv for it, and stops and restarts listening around each save.
                    strOutputFileName = m_strImageSaveDirectory + "\\f" + nNextLikelyFocusVal.ToString() _
                    + "_" + nPrevMeasFocusVal.ToString + ".png"
                    SaveImage(strOutputFileName, True)
                End If
            Next
        End If
        ' Illumination off and handle closed after the sweep, whether or not each move succeeded.
        SetIlluminationState(False)
        CloseCameraInterface()

        If (bRestartImageData) Then
            StartListening()
        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Enables the manual focus and far-working-distance inputs; they are on only in fixed focus
    ''' mode.
    ''' </summary>
    Private Sub SetFocusControlsMode(ByVal bEnable As Boolean)
        ctlSetFocusBtn.Enabled = bEnable
        ctlSetFWDBtn.Enabled = bEnable
        txtFocusDist.Enabled = bEnable
        txtFWD.Enabled = bEnable
    End Sub
    Private Sub SetVideoGainControlsMode(ByVal bEnable As Boolean)
        ctlSetVideoGainBtn.Enabled = bEnable
        txtFixedGain.Enabled = bEnable
    End Sub

    ''' <summary>
    ''' Runs on every change of this radio button, checked or unchecked, and each run sends
    ''' requested focus mode.
    ''' </summary>
    Private Sub ctlRangerFocusBtn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ctlRangerFocusBtn.CheckedChanged
        SetFocusControlsMode(False)

        OpenCameraInterface()
        ZALDETIA_iMX31InterfaceLib.SetCameraFocusMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraFocusModeType.RequestedFocusMode)
        CloseCameraInterface()
        m_bCameraFixedFocusMode = False

    End Sub

    ''' <summary>
    ''' Runs on every change of this radio button and sends fixed focus mode each time.
    ''' </summary>
    Private Sub ctlFixedFocusBtn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ctlFixedFocusBtn.CheckedChanged
        SetFocusControlsMode(True)

        OpenCameraInterface()
        ZALDETIA_iMX31InterfaceLib.SetCameraFocusMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraFocusModeType.FixedFocusMode)
        CloseCameraInterface()
        m_bCameraFixedFocusMode = True

    End Sub

    ''' <summary>
    ''' Disables the fixed-gain inputs and sends gain-compensation mode on every change of this
    ''' radio button.
    ''' </summary>
    Private Sub ctlCompVideoGain_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ctlCompVideoGain.CheckedChanged
        SetVideoGainControlsMode(False)

        OpenCameraInterface()
        ZALDETIA_iMX31InterfaceLib.SetCameraVideoGainMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraVideoGainModeType.GainCompensationMode)
        CloseCameraInterface()

    End Sub

    Private Sub ctlFixedVideoGain_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ctlFixedVideoGain.CheckedChanged
        SetVideoGainControlsMode(True)

        OpenCameraInterface()
        ZALDETIA_iMX31InterfaceLib.SetCameraVideoGainMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraVideoGainModeType.FixedGainMode)
        CloseCameraInterface()

    End Sub

    ''' <summary>
    ''' Parses inches into thousandths (for example, 42.5 gives 42500). Text that is not a number,
    ''' or a negative one, fails the conversion and shows the error. Sets the gain mode to match the
    ''' checkbox, moves, then reads back the position.
    ''' </summary>
    Private Sub ctlSetFocusBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlSetFocusBtn.Click
        Dim uiFocusDistanceInMils As UInt32 = 0
        Try
            uiFocusDistanceInMils = Convert.ToUInt32(Convert.ToDouble(txtFocusDist.Text) * 1000.0#)
        Catch ex As Exception
            MessageBox.Show("Error: Unable to convert focus distance to a valid unsigned numeric value.", "Camera Image Viewer")
            Return
        End Try
        ' Upper limit of 150 inches.
        If (uiFocusDistanceInMils > 150000) Then
            MessageBox.Show("Error: Focus distance cannot exceed 150 inches.", "Camera Image Viewer")
            Return
        End If

        Dim retCode As Integer = 0
        Dim nPrevMeasFocusVal As UInt32 = 0

        If (ctlUseGainCompensation.Checked = True) Then
            OpenCameraInterface()
            ZALDETIA_iMX31InterfaceLib.SetCameraVideoGainMode(m_hCameraInterface, _
                    ZALDETIA_iMX31InterfaceLib.CameraVideoGainModeType.GainCompensationMode)
            CloseCameraInterface()
        Else
            OpenCameraInterface()
            ZALDETIA_iMX31InterfaceLib.SetCameraVideoGainMode(m_hCameraInterface, _
                    ZALDETIA_iMX31InterfaceLib.CameraVideoGainModeType.FixedGainMode)
            CloseCameraInterface()
        End If

        OpenCameraInterface()
        If (ctlUseGainCompensation.Checked = True) Then
            retCode = ZALDETIA_iMX31InterfaceLib.MoveToFSMPositionInMilliInchWithGainCompensation( _
                         m_hCameraInterface, _
                         uiFocusDistanceInMils)

        Else
            retCode = ZALDETIA_iMX31InterfaceLib.MoveToFSMPositionInMilliInch(m_hCameraInterface, _
                        uiFocusDistanceInMils)
        End If
        If (retCode = 0) Then
            ' 80 ms wait before the position is read back, as in the focus sweep.
            Threading.Thread.Sleep(80)

            retCode = ZALDETIA_iMX31InterfaceLib.ReportFSMPosition( _
                                m_hCameraInterface, nPrevMeasFocusVal)
            lblCurrentFSMPos.Text = String.Format("FSM Pos: {0} counts", nPrevMeasFocusVal)
            lblFSMPosition.Text = String.Format("FSM Position: {0} counts", nPrevMeasFocusVal)
        End If
        CloseCameraInterface()

    End Sub

    Private Sub txtFocusDist_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtFocusDist.KeyUp
        If e.KeyValue = Keys.Enter Then
            ctlSetFocusBtn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Sends the validated far working distance and mirrors it, in inches, into the box that
    ''' ComputeAndMoveToFocusDistance reads.
    ''' </summary>
    Private Sub ctlSetFWDBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlSetFWDBtn.Click
        Dim uiCameraFWDInMils As UInt32 = 0
        If (ValidateCameraFWD(txtFWD.Text, uiCameraFWDInMils) <> True) Then
            Return
        End If

        Dim retCode As Integer = 0
        OpenCameraInterface()
        retCode = ZALDETIA_iMX31InterfaceLib.SetCameraFarWorkingDistance(m_hCameraInterface, uiCameraFWDInMils)
        CloseCameraInterface()
        m_nCameraFarWorkingDistInMils = uiCameraFWDInMils
        txtCameraFWDInInch.Text = (m_nCameraFarWorkingDistInMils / 1000.0#).ToString()
    End Sub
    Private Sub txtFWD_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtFWD.KeyUp
        If e.KeyValue = Keys.Enter Then
            ctlSetFWDBtn.PerformClick()
        End If
    End Sub

    Private Sub ctlSetVideoGainBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlSetVideoGainBtn.Click
        Dim uiVideoGainValue As UInt32 = 0
        Try
            ' Whole numbers only; a decimal point or a negative value fails the conversion and
            ' shows the error.
            uiVideoGainValue = Convert.ToUInt32(txtFixedGain.Text)
        Catch ex As Exception
            MessageBox.Show("Error: Unable to convert camera's video gain to a valid unsigned numeric value.", "Camera Image Viewer")
            Return
        End Try

        If (uiVideoGainValue > 255) Then
            MessageBox.Show("Error: Camera video gain cannot exceed 255.", "Camera Image Viewer")
            Return
        End If

        Dim retCode As Integer = 0
        OpenCameraInterface()
        retCode = ZALDETIA_iMX31InterfaceLib.SetCameraFixedGainValue(m_hCameraInterface, uiVideoGainValue)
        CloseCameraInterface()
    End Sub

    Private Sub txtFixedGain_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtFixedGain.KeyUp
        If e.KeyValue = Keys.Enter Then
            ctlSetVideoGainBtn.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Returns False after showing a message if the text is not a non-negative number or exceeds
    ''' 150 inches; otherwise returns True with the value in thousandths, rounded.
    ''' </summary>
    Private Function ValidateCameraFWD(ByVal value As String, ByRef cameraFWDInMils As UInt32) As Boolean
        Try
            cameraFWDInMils = Convert.ToUInt32(Convert.ToDouble(value) * 1000.0#)
        Catch ex As Exception
            MessageBox.Show("Error: Unable to convert camera's far working distance to a valid unsigned numeric value.", _
                            "Camera Image Viewer")
            Return False
        End Try

        If (cameraFWDInMils > 150000) Then
            MessageBox.Show("Error: Camera far working distance cannot exceed 150 inches.", "Camera Image Viewer")

            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Accepts -65 to 65 degrees inclusive.
    ''' </summary>
    Private Function ValidateCameraReadAngle(ByVal value As String, ByRef cameraReadAngleInDegrees As Double) As Boolean
        Try
            cameraReadAngleInDegrees = Convert.ToDouble(value)
        Catch ex As Exception
            MessageBox.Show("Error: Unable to convert read angle to a valid numeric value.", _
                            "Camera Image Viewer")
            Return False
        End Try

        If ((cameraReadAngleInDegrees > 65.0#) Or (cameraReadAngleInDegrees < -65.0#)) Then
            MessageBox.Show("Error: Box read angle must be in range of -65 to 65 degrees.", "Camera Image Viewer")

            Return False
        Else
            Return True
        End If


    End Function
    ''' <summary>
    ''' Parses txtBoxHtInInches.Text and limits the result to 65 inches (65000 thousandths).
    ''' </summary>
    Private Function ValidateBoxHeight(ByVal value As String, ByRef boxHeightInMils As UInt32) As Boolean
        Try
            boxHeightInMils = Convert.ToUInt32(Convert.ToDouble(txtBoxHtInInches.Text) * 1000.0#)
        Catch ex As Exception
            MessageBox.Show("Error: Unable to convert box height to a valid unsigned numeric value.", _
                            "Camera Image Viewer")
            Return False
        End Try

        If ((boxHeightInMils > 65000) Or (boxHeightInMils < 0)) Then
            MessageBox.Show("Error: Box height must be in range of 0 to 65 inches.", "Camera Image Viewer")

            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Validates and sends the far working distance, validates the box height, forces fixed focus
    ''' mode, validates the angle, then moves to the computed focus and shows the resulting position
    ''' and height. An invalid height or angle stops the steps at that point, after the earlier
    ''' commands have already been sent.
    ''' </summary>
    Private Sub ComputeAndMoveToFocusDistance()
        Dim retCode As Integer = 0
        Dim uiCameraFWDInMils As UInt32 = 0

        If (ValidateCameraFWD(txtCameraFWDInInch.Text, uiCameraFWDInMils) <> True) Then
            Return
        End If

        OpenCameraInterface()
        retCode = ZALDETIA_iMX31InterfaceLib.SetCameraFarWorkingDistance(m_hCameraInterface, uiCameraFWDInMils)
        CloseCameraInterface()
        m_nCameraFarWorkingDistInMils = uiCameraFWDInMils
        txtFWD.Text = (m_nCameraFarWorkingDistInMils / 1000.0#).ToString()

        Dim uiBoxHeightInMils As UInt32 = 0
        If (ValidateBoxHeight(txtBoxHtInInches.Text, uiBoxHeightInMils) <> True) Then
            Return
        End If

        'First and foremost, we gotta ensure that the Fixed Focus mode is enabled...
        SetFocusControlsMode(True)
        OpenCameraInterface()
        ZALDETIA_iMX31InterfaceLib.SetCameraFocusMode(m_hCameraInterface, ZALDETIA_iMX31InterfaceLib.CameraFocusModeType.FixedFocusMode)
        CloseCameraInterface()
        m_bCameraFixedFocusMode = True

        Dim dBoxReadAngleInDegrees As Double = 0.0#
        If (ValidateCameraReadAngle(txtReadAngle.Text, dBoxReadAngleInDegrees) <> True) Then
            Return
        End If

        Dim iCameraLocalFocusDist As Double
        Dim uiCameraLocalFocusDistInMils As UInt32
        Dim uiCameraPrevFSMMeasurement As UInt32 = 0
        ' Division binds before subtraction: focus = FWD - height / cos(angle). For example,
        ' 120000 and 55000 at 0 degrees give 65000; at 30 degrees, 55000 / 0.866 = 63509, giving
        ' 56491.
        iCameraLocalFocusDist = m_nCameraFarWorkingDistInMils - uiBoxHeightInMils / _
                                    Math.Cos((dBoxReadAngleInDegrees * Math.PI) / 180.0#)
        ' The check is on the Double, before conversion, so a height larger than the distance is
        ' refused rather than wrapped.
        If ((iCameraLocalFocusDist > 150000) Or (iCameraLocalFocusDist < 0)) Then
            MessageBox.Show("Error: Resulting focus distance must be in range of 0 to 150 inches.", _
                            "Camera Image Viewer")
            Return
        End If

        If (ctlUseGainCompensation.Checked = True) Then
            OpenCameraInterface()
            ZALDETIA_iMX31InterfaceLib.SetCameraVideoGainMode(m_hCameraInterface, _
                    ZALDETIA_iMX31InterfaceLib.CameraVideoGainModeType.GainCompensationMode)
            CloseCameraInterface()
        Else
            OpenCameraInterface()
            ZALDETIA_iMX31InterfaceLib.SetCameraVideoGainMode(m_hCameraInterface, _
                    ZALDETIA_iMX31InterfaceLib.CameraVideoGainModeType.FixedGainMode)
            CloseCameraInterface()
        End If

        ' Rounded to the nearest thousandth of an inch.
        uiCameraLocalFocusDistInMils = Convert.ToUInt32(iCameraLocalFocusDist)
        OpenCameraInterface()
        If (ctlUseGainCompensation.Checked = True) Then
            retCode = ZALDETIA_iMX31InterfaceLib.MoveToFSMPositionInMilliInchWithGainCompensation( _
                         m_hCameraInterface, _
                         uiCameraLocalFocusDistInMils)
        Else
            retCode = ZALDETIA_iMX31InterfaceLib.MoveToFSMPositionInMilliInch( _
                            m_hCameraInterface, _
                            uiCameraLocalFocusDistInMils)
        End If
        CloseCameraInterface()

        Dim dCameraZPoseInInches As Double
        If (retCode = 0) Then
            OpenCameraInterface()
            retCode = ZALDETIA_iMX31InterfaceLib.ReportFSMPosition( _
                                m_hCameraInterface, uiCameraPrevFSMMeasurement)
            CloseCameraInterface()
            lblCurrentFSMPos.Text = String.Format("FSM Position: {0} counts", uiCameraPrevFSMMeasurement)
            lblFSMPosition.Text = String.Format("FSM Position: {0} counts", uiCameraPrevFSMMeasurement)

            'Camera height = (cam left to ground dist + fsm focus dist) * CosAng + cam center to left)
            'Use a box height of 55 inches, with a box read angle of 0 degrees, the calculated estimated camera height should be 110.2 inch.
            dCameraZPoseInInches = ((iCameraLocalFocusDist * Math.Cos((dBoxReadAngleInDegrees * Math.PI) / 180.0#)) + uiBoxHeightInMils) / 1000.0#
            lblVerticalHt.Text = String.Format("Camera Z Pose: {0} inches", (dCameraZPoseInInches).ToString("0.00"))
            txtFocusDist.Text = (uiCameraLocalFocusDistInMils / 1000.0#).ToString()

        End If

    End Sub

    Private Sub SetBoxHtBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SetBoxHtBtn.Click
        ComputeAndMoveToFocusDistance()
    End Sub
    Private Sub SetReadAngleBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SetReadAngleBtn.Click
        ComputeAndMoveToFocusDistance()
    End Sub
    ''' <summary>
    ''' A step that would pass 150 inches or go below 0 is ignored rather than clamped; the sum is
    ''' formed as Long, so a negative result compares correctly. For example, 500 with a step of
    ''' -1000 leaves 500.
    ''' </summary>
    Private Sub AdjustBoxHeightAndSetFocus(ByVal heightStepValueInMils As Integer)
        Dim uiBoxHeightInMils As UInt32 = 0
        If (ValidateBoxHeight(txtBoxHtInInches.Text, uiBoxHeightInMils) <> True) Then
            Return
        End If

        If (heightStepValueInMils >= 0) Then
            If (uiBoxHeightInMils + heightStepValueInMils <= 150000) Then
                uiBoxHeightInMils += heightStepValueInMils
            End If
        Else
            If (uiBoxHeightInMils + heightStepValueInMils >= 0) Then
                uiBoxHeightInMils += heightStepValueInMils
            End If
        End If
        ' Writes the value back with two decimals, then recomputes the focus from the updated box.
        txtBoxHtInInches.Text = (Convert.ToDouble(uiBoxHeightInMils) / 1000.0#).ToString("0.00")
        ComputeAndMoveToFocusDistance()
    End Sub
    ''' <summary>
    ''' Same step rule applied to the far working distance; for example, 149950 + 100 = 150050
    ''' exceeds the limit, so the value stays 149950.
    ''' </summary>
    Private Sub AdjustConveyorFarDistanceAndSetFocus(ByVal farDistStepValueInMils As Integer)
        Dim uiConveyorFarDistInMils As UInt32 = 0
        If (ValidateCameraFWD(txtCameraFWDInInch.Text, uiConveyorFarDistInMils) <> True) Then
            Return
        End If

        If (farDistStepValueInMils >= 0) Then
            If (uiConveyorFarDistInMils + farDistStepValueInMils <= 150000) Then
                uiConveyorFarDistInMils += farDistStepValueInMils
            End If
        Else
            If (uiConveyorFarDistInMils + farDistStepValueInMils >= 0) Then
                uiConveyorFarDistInMils += farDistStepValueInMils
            End If
        End If
        txtCameraFWDInInch.Text = (Convert.ToDouble(uiConveyorFarDistInMils) / 1000.0#).ToString("0.00")
        ComputeAndMoveToFocusDistance()
    End Sub

    ''' <summary>
    ''' An increase is ignored past 65 degrees and a decrease is ignored below 0, so these buttons
    ''' cannot reach the negative angles that typed values down to -65 allow.
    ''' </summary>
    Private Sub AdjustReadAngleAndSetFocus(ByVal angleStepValueInDegrees As Double)

        Dim dReadAngleInDegrees As Double = 0.0#

        If (ValidateCameraReadAngle(txtReadAngle.Text, dReadAngleInDegrees) <> True) Then
            Return
        End If

        If (angleStepValueInDegrees >= 0.0#) Then
            If (dReadAngleInDegrees + angleStepValueInDegrees <= 65.0#) Then
                dReadAngleInDegrees += angleStepValueInDegrees
            End If
        Else
            If (dReadAngleInDegrees + angleStepValueInDegrees >= 0.0#) Then
                dReadAngleInDegrees += angleStepValueInDegrees
            End If
        End If
        txtReadAngle.Text = dReadAngleInDegrees.ToString("0.00")
        ComputeAndMoveToFocusDistance()
    End Sub

    Private Sub GetCameraVideoGainTable()
        Dim LOCAL_BUFFER_SIZE As Integer = 2048
        ' The bound gives 2049 bytes; 2048 are requested and written out.
        Dim arrLocalBuffer(LOCAL_BUFFER_SIZE) As Byte
        Dim strOutputFileName

        ' Is the directory used to save the images valid?
        If (String.IsNullOrEmpty(m_strImageSaveDirectory) _
                Or (Directory.Exists(m_strImageSaveDirectory) = False)) Then
            m_strImageSaveDirectory = My.Application.Info.DirectoryPath
        End If

        ' Named after the camera address so tables from different cameras do not overwrite each
        ' other.
        strOutputFileName = m_strImageSaveDirectory + "\VideoGainTable_" + m_strDeviceIPAddr + ".txt"

        ' If the handle cannot be opened, nothing is written and no message appears.
        If (OpenCameraInterface()) Then
            ZALDETIA_iMX31InterfaceLib.GetCameraVideoGainTable(m_hCameraInterface, arrLocalBuffer, LOCAL_BUFFER_SIZE)
            CloseCameraInterface()

            ' Is the directory used to save the images valid?
            If (String.IsNullOrEmpty(m_strImageSaveDirectory) _
                    Or (Directory.Exists(m_strImageSaveDirectory) = False)) Then
                m_strImageSaveDirectory = My.Application.Info.DirectoryPath
            End If


            Try

                Dim swTextFile As IO.StreamWriter
                swTextFile = New IO.StreamWriter(File.Open(strOutputFileName, IO.FileMode.Create))
                Dim i As Integer
                For i = 0 To LOCAL_BUFFER_SIZE - 1
                    ' One decimal byte per line, 2048 lines.
                    swTextFile.WriteLine(arrLocalBuffer(i))
                Next
                swTextFile.Close()
                MessageBox.Show("Saved Camera Video Gain Table data in file: '" + strOutputFileName + "'", _
                                "Camera Image Viewer")

            Catch Ex As Exception
                MessageBox.Show("ERROR during GetCameraVideoGainTable() caught exceptione: " + Ex.ToString(), _
                                "Camera Image Viewer")
            Finally
            End Try

        End If
    End Sub

    Private Sub GetCameraHeaderTable()
        Dim LOCAL_BUFFER_SIZE As Integer = 2048
        ' The bound gives 2049 bytes; 2048 are requested and written out.
        Dim arrHeaderTableBuffer(LOCAL_BUFFER_SIZE) As Byte
        Dim strOutputFileName

        ' Is the directory used to save the images valid?
        If (String.IsNullOrEmpty(m_strImageSaveDirectory) _
                Or (Directory.Exists(m_strImageSaveDirectory) = False)) Then
            m_strImageSaveDirectory = My.Application.Info.DirectoryPath
        End If

        ' Written to the current save folder, named after the camera address.
        strOutputFileName = m_strImageSaveDirectory + "\HeaderTable_" + m_strDeviceIPAddr + ".txt"

        If (OpenCameraInterface()) Then
            ' The handle is closed before the file is written, so a file error cannot leave it
            ' open.
            ZALDETIA_iMX31InterfaceLib.GetCameraHeaderTable(m_hCameraInterface, arrHeaderTableBuffer, LOCAL_BUFFER_SIZE)
            CloseCameraInterface()

            Try

                Dim swTextFile As IO.StreamWriter
                swTextFile = New IO.StreamWriter(File.Open(strOutputFileName, IO.FileMode.Create))
                Dim i As Integer
                For i = 0 To LOCAL_BUFFER_SIZE - 1
                    swTextFile.WriteLine(arrHeaderTableBuffer(i))
                Next
                swTextFile.Close()
                MessageBox.Show("Saved Camera Header Table data in file: '" + strOutputFileName + "'", _
                                "Camera Image Viewer")

            Catch Ex As Exception
                MessageBox.Show("ERROR during GetCameraHeaderTable() caught exceptione: " + Ex.ToString(), _
                                "Camera Image Viewer")
            Finally
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Despite the button names, these four adjust the far working distance, by 1 inch (1000) or
    ''' 0.1 inch (100).
    ''' </summary>
    Private Sub LargeDecBoxHtBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LargeDecBoxHtBtn.Click
        AdjustConveyorFarDistanceAndSetFocus(-1000)

    End Sub

    Private Sub SmallDecBoxHtBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SmallDecBoxHtBtn.Click
        AdjustConveyorFarDistanceAndSetFocus(-100)

    End Sub
    Private Sub SmallIncBoxHtBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SmallIncBoxHtBtn.Click
        AdjustConveyorFarDistanceAndSetFocus(100)

    End Sub
    Private Sub LargeIncBoxHtBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LargeIncBoxHtBtn.Click
        AdjustConveyorFarDistanceAndSetFocus(1000)

    End Sub

    ''' <summary>
    ''' Read angle steps of 1 or 0.25 degrees.
    ''' </summary>
    Private Sub LargeDecBoxAngleBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LargeDecBoxAngleBtn.Click
        AdjustReadAngleAndSetFocus(-1.0#)

    End Sub

    Private Sub SmallDecBoxAngleBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SmallDecBoxAngleBtn.Click
        AdjustReadAngleAndSetFocus(-0.25#)

    End Sub
    Private Sub SmallIncBoxAngleBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SmallIncBoxAngleBtn.Click
        AdjustReadAngleAndSetFocus(0.25#)

    End Sub

    Private Sub LargeIncBoxAngleBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LargeIncBoxAngleBtn.Click
        AdjustReadAngleAndSetFocus(1.0#)

    End Sub

    ''' <summary>
    ''' Enter in any of the three geometry boxes recomputes and moves the focus.
    ''' </summary>
    Private Sub txtBoxHtInInches_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBoxHtInInches.KeyUp

        If e.KeyValue = Keys.Enter Then
            ComputeAndMoveToFocusDistance()
        End If
    End Sub

    Private Sub txtCameraFWDInInch_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtCameraFWDInInch.KeyUp
        If e.KeyValue = Keys.Enter Then
            ComputeAndMoveToFocusDistance()
        End If
    End Sub

    Private Sub txtReadAngle_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtReadAngle.KeyUp
        If e.KeyValue = Keys.Enter Then
            ComputeAndMoveToFocusDistance()
        End If
    End Sub

    Private Sub ctlGetVideoGainTableBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlGetVideoGainTableBtn.Click
        GetCameraVideoGainTable()
    End Sub

    Private Sub ctlGetHeaderTableBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlGetHeaderTableBtn.Click
        GetCameraHeaderTable()
    End Sub

    ''' <summary>
    ''' Sets the radio that matches the checkbox; a change of Checked fires that radio's handler,
    ''' which sends the gain mode.
    ''' </summary>
    Private Sub GainTabPage_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles GainTabPage.Enter
        If (ctlUseGainCompensation.Checked = True) Then
            ctlCompVideoGain.Checked = True
        Else
            ctlFixedVideoGain.Checked = True
        End If
    End Sub

End Class
