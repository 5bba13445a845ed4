' Declares the native camera-control calls and the data they exchange. OpenCameraInterface returns
' a handle through its ByRef hCamera argument. Every other function takes that handle, so the
' interface must be opened first and released with CloseCameraInterface at the end. The enums hold
' the integer codes that the mode setters accept, and IMAGE_ACQUIRE_DATA is the fixed-layout
' record for image transmission settings. Each function returns an Integer status.
Imports System.Runtime.InteropServices

Public Class ZALDETIA_iMX31InterfaceLib
    ''' <summary>
    ''' Sets the marshaled length of arrDestIPAddr. A dotted-quad IPv4 address of up to 15
    ''' characters plus a terminating zero fits in it.
    ''' </summary>
    Public Const IPADDR_STRING_SIZE As UInteger = 16
    ' The ints iMX31Interface.dll takes for each mode.
    Public Enum CameraFocusModeType
        RequestedFocusMode = 0
        FixedFocusMode = 1
    End Enum
    ''' <summary>
    ''' Codes for the nGainMode argument of SetCameraVideoGainMode.
    ''' </summary>
    Public Enum CameraVideoGainModeType
        GainCompensationMode = 0
        FixedGainMode = 1
    End Enum
    Public Enum CameraStatusRequestFlagModeType
        NoCameraStatusRequest = 0
        CameraDiagnosticStatusRequest = 1
    End Enum
    ''' <summary>
    ''' Codes for the nTachSource argument of SetCameraTachometerSource.
    ''' </summary>
    Public Enum TachometerSourceType
        ExternalTachometer = 0
        SimulateAt10KHz = 1
    End Enum
    ''' <summary>
    ''' Sequential layout keeps the fields in their declared order for the native side.
    ''' arrDestIPAddr should be assigned an array of IPADDR_STRING_SIZE bytes before the record is
    ''' passed.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure IMAGE_ACQUIRE_DATA
        Public btEnableImageTx As Byte
        Public btIPMessageType As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=IPADDR_STRING_SIZE)> _
        Public arrDestIPAddr() As Byte
        Public nDestinationPort As UInteger
        Public nUpdatePeriodInMSec As UShort
    End Structure

    ''' <summary>
    ''' LPStr sends both addresses as ANSI text regardless of the Auto charset. hCamera receives the
    ''' handle that the other calls take.
    ''' </summary>
    Declare Auto Function OpenCameraInterface Lib "iMX31Interface.dll" Alias "OpenCameraInterface" (<MarshalAs(UnmanagedType.LPStr)> ByVal strLocalIPAddr As String, <MarshalAs(UnmanagedType.LPStr)> ByVal strDeviceIPAddr As String, ByVal bUseMsgType62Mode As Integer, ByRef hCamera As IntPtr) As Integer
    ''' <summary>
    ''' Takes the handle returned by OpenCameraInterface.
    ''' </summary>
    Declare Auto Function CloseCameraInterface Lib "iMX31Interface.dll" Alias "CloseCameraInterface" (ByVal hCamera As IntPtr) As Integer

    ''' <summary>
    ''' Takes the position in counts, whereas the MilliInch variants take thousandths of an inch.
    ''' </summary>
    Declare Auto Function MoveToFSMPosition Lib "iMX31Interface.dll" Alias "MoveToFSMPosition" (ByVal hCamera As IntPtr, ByVal FSMPositionInCounts As UInteger) As Integer
    ''' <summary>
    ''' Writes the current position, in counts, into the ByRef argument.
    ''' </summary>
    Declare Ansi Function ReportFSMPosition Lib "iMX31Interface.dll" Alias "ReportFSMPosition" (ByVal hCamera As IntPtr, ByRef FSMPositionInCounts As UInteger) As Integer

    ''' <summary>
    ''' Takes thousandths of an inch, so a 60.25 inch target is passed as 60250.
    ''' </summary>
    Declare Ansi Function MoveToFSMPositionInMilliInch Lib "iMX31Interface.dll" Alias "MoveToFSMPositionInMilliInch" (ByVal hCamera As IntPtr, ByVal uFSMPositionInMilliInch As UInteger) As Integer
    Declare Ansi Function MoveToFSMPositionInMilliInchWithGainCompensation Lib "iMX31Interface.dll" Alias "MoveToFSMPositionInMilliInchWithGainCompensation" (ByVal hCamera As IntPtr, ByVal uFSMPositionInMilliInch As UInteger) As Integer

    Declare Auto Function SetCameraIlluminationMode Lib "iMX31Interface.dll" Alias "SetCameraIlluminationMode" (ByVal hCamera As IntPtr, ByVal nIllumMode As Integer) As Integer
    Declare Auto Function SetCameraTachometerSource Lib "iMX31Interface.dll" Alias "SetCameraTachometerSource" (ByVal hCamera As IntPtr, ByVal lineRate As UInteger, ByVal nTachSource As Integer) As Integer
    ''' <summary>
    ''' Passing ByRef gives the native side a pointer to the sequentially laid out record.
    ''' </summary>
    Declare Auto Function SetCameraTransmitImageDataMode Lib "iMX31Interface.dll" Alias "SetCameraTransmitImageDataMode" (ByVal hCamera As IntPtr, ByRef imageAcquireData As IMAGE_ACQUIRE_DATA) As Integer

    ''' <summary>
    ''' Mils are thousandths of an inch, the same unit used by the MilliInch moves.
    ''' </summary>
    Declare Auto Function SetCameraFarWorkingDistance Lib "iMX31Interface.dll" Alias "SetCameraFarWorkingDistance" (ByVal hCamera As IntPtr, ByVal uCameraFWDInMils As UInteger) As Integer

    Declare Auto Function SetCameraVideoGainMode Lib "iMX31Interface.dll" Alias "SetCameraVideoGainMode" (ByVal hCamera As IntPtr, ByVal nGainMode As Integer) As Integer
    Declare Auto Function SetCameraFixedGainValue Lib "iMX31Interface.dll" Alias "SetCameraFixedGainValue" (ByVal hCamera As IntPtr, ByVal cameraGainValue As UInteger) As Integer

    ''' <summary>
    ''' cameraFocusMode takes a CameraFocusModeType code.
    ''' </summary>
    Declare Auto Function SetCameraFocusMode Lib "iMX31Interface.dll" Alias "SetCameraFocusMode" (ByVal hCamera As IntPtr, ByVal cameraFocusMode As Integer) As Integer
    ''' <summary>
    ''' cameraStatusRequestMode takes a CameraStatusRequestFlagModeType code.
    ''' </summary>
    Declare Auto Function SetCameraStatusRequestMode Lib "iMX31Interface.dll" Alias "SetCameraStatusRequestMode" (ByVal hCamera As IntPtr, ByVal cameraStatusRequestMode As Integer) As Integer

    ''' <summary>
    ''' The caller allocates headerTableData and passes its length in nHeaderTableSizeInBytes. The
    ''' two should agree so the native side stays within the buffer.
    ''' </summary>
    Declare Auto Function GetCameraHeaderTable Lib "iMX31Interface.dll" Alias "GetCameraHeaderTable" (ByVal hCamera As IntPtr, <MarshalAs(UnmanagedType.LPArray)> ByVal headerTableData() As Byte, ByVal nHeaderTableSizeInBytes As Integer) As Integer
    ''' <summary>
    ''' Uses the same buffer-and-length convention as GetCameraHeaderTable.
    ''' </summary>
    Declare Auto Function GetCameraVideoGainTable Lib "iMX31Interface.dll" Alias "GetCameraVideoGainTable" (ByVal hCamera As IntPtr, <MarshalAs(UnmanagedType.LPArray)> ByVal videoGainTableData() As Byte, ByVal nGainTableSizeInBytes As Integer) As Integer

End Class
