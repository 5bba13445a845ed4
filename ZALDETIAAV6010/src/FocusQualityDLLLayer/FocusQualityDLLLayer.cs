/*
 * Declares managed copies of the structures exchanged with the native FocusQualityTool.dll, plus
 * the two entry points that take them by reference. A caller fills an FQT_DATA, including its
 * image buffer, and passes it to FQT_MeasureSTD. A standard-deviation-versus-distance table in
 * FQT_FOCUS_DISTANCE_DATA goes to FQT_FindFocusDist. Because each struct uses sequential layout,
 * field order, types and fixed array sizes must match the native definitions exactly. The class
 * cannot be instantiated and only groups these declarations.
 */
using System;
using System.Runtime.InteropServices;

namespace ZALDETIA.AV6010.FocusQualityDLLLayer
{
    /// <summary>
    /// Skips the runtime's unmanaged-code permission stack walk on each call into the DLL.
    /// </summary>
    [System.Security.SuppressUnmanagedCodeSecurity]
    public sealed class FocusQualityDLLLayer
    {
        /// <summary>
        /// The private constructor prevents instances; everything here is a nested type or a static
        /// extern.
        /// </summary>
        private FocusQualityDLLLayer()
        {
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct FQT_DATA
        {
            public int Status;
            public FQT_IMAGE_DATA ImageData;
            /// <summary>
            /// ByValArray with SizeConst embeds exactly three elements inline, so this array must
            /// be allocated with that length before the struct is passed in.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3)]
            public FQT_PATTERN_DATA[] PatternData; //This is a fixed size array
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3)]
            public FQT_FOCUS_DATA[] FocusData; //This is a fixed size array
            public int PatternNumFound;
            public int lensFocalLengthInMM;
            public double nearWorkingDistanceInInches;
            public int cameraDPIAtNearWorkingDistance;
            public double farWorkingDistanceInInches;
            public int cameraDPIAtFarWorkingDistance;
        };

        [StructLayout(LayoutKind.Sequential)]
        public struct FQT_FOCUS_DATA
        {
            public double Stdev;
            public double Mean;
        };

        [StructLayout(LayoutKind.Sequential)]
        public struct FQT_IMAGE_DATA
        {
            /// <summary>
            /// The 8192-byte buffer sits inline, so every FQT_DATA passed by ref carries it in
            /// full.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8192)]
            public Byte[] Image; // The data is at most 8KByte
            public int nLen;
            public int PatternNum;
        };

        [StructLayout(LayoutKind.Sequential)]
        public struct FQT_PATTERN_DATA
        {
            public int Status;
            public int EdgeNum;
            public int StartEdge;
            public int StopEdge;
            public int EdgeGap; //In pixels
            public int SpaceAvgGray; //Space Average Gray Level
            public int BarAvgGray; //Bar Average Gray Level
        };

        [StructLayout(LayoutKind.Sequential)]
        public struct FQT_STDEV_DIST_DATA
        {
            public int nNum;
            /// <summary>
            /// Stdev and Distance are parallel inline arrays of 128 entries each and must be
            /// allocated at that length.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 128)]
            public double[] Stdev;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 128)]
            public int[] Distance;
        };

        [StructLayout(LayoutKind.Sequential)]
        public struct FQT_FOCUSED_DIST_DATA
        {
            public int Status;
            public double FocusedDist;
        };

        [StructLayout(LayoutKind.Sequential)]
        public struct FQT_FOCUS_DISTANCE_DATA
        {
            public FQT_STDEV_DIST_DATA StdevDist;
            public FQT_FOCUSED_DIST_DATA FocusedDist;
        };


        /// <summary>
        /// The DLL is resolved by name when first called, and a missing DLL surfaces then as
        /// DllNotFoundException.
        /// </summary>
        [DllImport("FocusQualityTool.dll")]
        internal static extern void FQT_MeasureSTD(ref FQT_DATA FQTData);

        [DllImport("FocusQualityTool.dll")]
        internal static extern void FQT_FindFocusDist(ref FQT_FOCUS_DISTANCE_DATA FQT_FocusDistData);
    }
}
