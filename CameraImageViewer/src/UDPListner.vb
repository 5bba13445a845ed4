' Receives fixed-size image frames over UDP on a background thread and copies each one into the
' viewer form's shared buffer at the form's current write index. The constructor only stores
' settings; SpinUp starts the thread, which binds the socket, joins a multicast group when asked
' to, and loops on Receive. Dispose closes the socket to break that blocking Receive and then
' waits for the thread. The listen flag, expected size, buffer, write index and no-data counter
' all live on the form and are read or written from this thread.
Imports System.Net.Sockets
Imports System.Threading

Public Class UDPListner

    Implements IDisposable

#Region "Member Variables"

    Private _main As frmImageViewer
    Private _listener As UdpClient
    Private _thread As Thread
    Private m_strUDPServerIPAddr As String
    Private m_nServerPort As Int32 = 11000
    Private m_strLocalIPAddr As String

    Private m_bMultiCastPort As Boolean = False
    Private m_bRangeDataPort As Boolean = False

    Private m_UDPServerIPAddr As System.Net.IPAddress
    Private m_groupEP As System.Net.IPEndPoint
    Private graphicStopWatch As Stopwatch

#End Region

#Region "UDPListner() and Dispose() Methods"

    Public Sub New(ByVal main As frmImageViewer, ByVal LocalIPAddr As String, ByVal UDPPortIPAddr As String, ByVal UDPPortNbr As Int32, _
        ByVal bRangeDataPort As Boolean, ByVal bMultiCastPort As Boolean)
        m_strLocalIPAddr = LocalIPAddr
        m_strUDPServerIPAddr = UDPPortIPAddr
        m_nServerPort = UDPPortNbr
        m_bMultiCastPort = bMultiCastPort
        m_bRangeDataPort = bRangeDataPort

        ' Assign member variables.
        _main = main

        graphicStopWatch = New Stopwatch()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the socket ends the blocking Receive, so the thread leaves and the port is free.
        If _listener IsNot Nothing Then _listener.Close()
        ' Join returns after at most 1000 ms whether or not the thread has ended.
        If _thread IsNot Nothing Then _thread.Join(1000)

        System.GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "SpinUp() and ThreadEntryPoint() Methods"

    Public Sub SpinUp()
        _thread = New Thread(New ThreadStart(AddressOf ThreadEntryPoint))
        _thread.Priority = ThreadPriority.AboveNormal
        _thread.Start()

    End Sub

    Protected Sub ThreadEntryPoint()
        Dim bExit As Boolean = False

        Try
            Dim localIP As System.Net.IPAddress = System.Net.IPAddress.Parse(m_strLocalIPAddr)
            Dim localIPEP As New System.Net.IPEndPoint(localIP, m_nServerPort)

            ' Binds to the given local address and port. If the port is already in use, this
            ' raises a SocketException that is handled below.
            _listener = New UdpClient(localIPEP)

            _listener.Client.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, _
                    Net.Sockets.SocketOptionName.ReceiveBuffer, 10000)

            m_UDPServerIPAddr = System.Net.IPAddress.Parse(m_strUDPServerIPAddr)
            If (m_bMultiCastPort) Then
                _listener.JoinMulticastGroup(m_UDPServerIPAddr, localIP)
            End If
            m_groupEP = New System.Net.IPEndPoint(m_UDPServerIPAddr, m_nServerPort)

            Do While (Not bExit)
                ' Blocks until a datagram arrives and replaces localIPEP with the sender's
                ' endpoint. bExit is never set, so the loop ends only through an exception, such
                ' as the one raised when Dispose closes the socket.
                Dim arrReceiveData() As Byte = _listener.Receive(localIPEP)
                If (_main.m_bListenEnabled) Then
                    ' Only a datagram exactly one frame long is stored. With a frame size of 1000
                    ' bytes and a write index of 2, the bytes land at offset 2000 of the shared
                    ' array.
                    If (arrReceiveData.Length = _main.m_nImageSizeInBytes) Then
                        _main.m_nNoImageDataRxCount = 0

                        Array.Copy(arrReceiveData, 0, _
                                   _main.m_arrImageData, _main.getImageDataWriteIndex * _main.m_nImageSizeInBytes, _
                                  _main.m_nImageSizeInBytes)

                        ' Advances the slot only after the copy is complete.
                        _main.nextImageDataWriteIndex()
                    Else
                        MessageBox.Show("ERROR: Received image of length " & arrReceiveData.Length.ToString & _
                                        " expected " & _main.m_nImageSizeInBytes.ToString & " bytes.", "Camera Image Viewer")
                        Diagnostics.Trace.Assert(False, "Message of incorrect length received")
                    End If

                End If

            Loop

        Catch socketEx As SocketException
            Console.WriteLine(socketEx.ToString())

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Camera Image Viewer")

        Finally
            If _listener IsNot Nothing Then
                _listener.Close()
                _listener = Nothing
            End If
            m_groupEP = Nothing
        End Try
        ' Runs after every exit from the thread, including an error exit, and leaves the form's
        ' no-data counter at 10.
        _main.m_nNoImageDataRxCount = 10
    End Sub

#End Region

End Class
