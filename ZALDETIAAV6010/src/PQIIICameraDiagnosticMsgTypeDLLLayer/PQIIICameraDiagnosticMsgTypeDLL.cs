/*
 * Declares the native entry points of iMX31Interface.dll used to drive a camera and its FSM mirror
 * over the network. OpenCameraInterface writes a handle into its ref argument; every other call
 * takes that handle, and CloseCameraInterface releases it. Every function returns an int, and
 * reads such as position, distance and FSM status come back through ref parameters.
 */
using System;
using System.Runtime.InteropServices;

namespace ZALDETIA.AV6010.PQIIICameraDiagnosticMsgTypeDLLLayer
{
    /// <summary>
    /// Skips the runtime's security stack walk on each call into the native library.
    /// </summary>
    [System.Security.SuppressUnmanagedCodeSecurity]
    internal sealed class PQIIICameraDiagnosticMsgTypeDLL
    {
        /// <summary>
        /// Sequential layout keeps the fields in the declared order for the native side; the struct
        /// is passed by reference to SetCameraTransmitImageDataMode.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct IMAGE_ACQUIRE_DATA
        {
            public byte btEnableImageTx;
            public byte btIPMessageType;
            /// <summary>
            /// Marshaled inline as exactly IPADDR_STRING_SIZE bytes rather than as a pointer to an
            /// array.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = IPADDR_STRING_SIZE)]
            public byte[] arrDestIPAddr;
            public UInt32 nDestinationPort;
            public UInt16 nUpdatePeriodInMSec;
        }

        /// <summary>
        /// A private constructor leaves the static extern methods as the only way to use this
        /// class.
        /// </summary>
        private PQIIICameraDiagnosticMsgTypeDLL()
        {
            // Prevents instantiation of an object of this class            
        }

        /// <summary>
        /// Must be a compile-time constant, because the MarshalAs SizeConst above reads it.
        /// </summary>
        public const int IPADDR_STRING_SIZE = 16;

        /// <summary>
        /// Strings go to native code as null-terminated ANSI text; the handle written into hCamera
        /// must be kept for all later calls.
        /// </summary>
        [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
        internal static extern int OpenCameraInterface([MarshalAs(UnmanagedType.LPStr)] String strLocalIPAddr, [MarshalAs(UnmanagedType.LPStr)] String strDeviceIPAddr, int bUseMsgType62Mode, ref IntPtr hCamera);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int CloseCameraInterface(IntPtr hCamera);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int MoveToFSMPosition(IntPtr hCamera, uint uFSMMirrorPositionInCounts);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int MoveToFSMPositionInMilliInchWithGainCompensation(IntPtr hCamera, uint uFSMPositionInMilliInch);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int MoveToFSMPositionInMilliInch(IntPtr hCamera, uint uFSMPositionInMilliInch);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int ReportFSMPosition(IntPtr hCamera, ref uint uFSMPositionInCounts);

	    /// <summary>
	    /// Converts a mirror position in counts to a distance in mils, written to the ref argument.
	    /// </summary>
	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int ComputeDistanceFromCounts(IntPtr hCamera, uint uFSMPositionInCounts, ref uint uFSMPositionInMils);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraIlluminationMode(IntPtr hCamera, int nIllumMode);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraFixedGainValue(IntPtr hCamera, uint cameraGainValue);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraVideoGainMode(IntPtr hCamera, int nGainMode);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraDigitalZoomMode(IntPtr hCamera, int cameraDigZoomMode);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraFocusMode(IntPtr hCamera, int cameraFocusMode);        

        [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraTachometerSource(IntPtr hCamera, UInt32 AcquisitionRate, int nTachSource);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraImageTrigger(IntPtr hCamera);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraEnvironmentGainCompensationFactors(IntPtr hCamera, uint gainScale, int gainOffset);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraFarWorkingDistance(IntPtr hCamera, uint uCameraFWDInMils);

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraStatusRequestMode(IntPtr hCamera, int statusRequestMode);

        /// <summary>
        /// The caller owns the buffer; [In,Out] copies native writes back to it, and the size
        /// argument tells the native side how many bytes it may fill.
        /// </summary>
        [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int GetCameraHeaderTable(IntPtr hCamera, [In,Out] byte[] headerTableData, int nHeaderTableSizeInBytes);        

	    [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int SetCameraTransmitImageDataMode(IntPtr hCamera, ref IMAGE_ACQUIRE_DATA imageAcquireData);

        [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
        internal static extern int SetCameraLPI(IntPtr hCamera, UInt32 uCameraLPI);


        /// <summary>
        /// Fills both ref ints with the FSM's communication and PWM status; ResetFSMStatus below
        /// clears that status.
        /// </summary>
        [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int GetFSMStatus(IntPtr hCamera, ref int CommunicationStatus, ref int PWMStatus);	    

        [DllImport("iMX31Interface.dll", CharSet = CharSet.Ansi)]
	    internal static extern int ResetFSMStatus(IntPtr hCamera);
    }
}
