/*
 * P/Invoke declarations for two CameraPoseUtility.dll exports: registering a progress callback,
 * and computing a camera pose from a native handle and an input parameter file name passed as
 * ANSI.
 */
using System;
using System.Runtime.InteropServices;

namespace ZALDETIA.AV6010.InstallApp
{
    class CameraPoseUtilLibWrapper
    {
        [DllImport("CameraPoseUtility.dll",
        EntryPoint = "SetProgressCallbackFn",
        CharSet = CharSet.Ansi)]
        public static extern void SetProgressCallbackFn(FPTR_Progress pFN); 

        [DllImport("CameraPoseUtility.dll",
        EntryPoint = "ComputeCameraPose",
        CharSet = CharSet.Ansi)]
        public static extern int ComputeCameraPose(IntPtr hThis, string strInputParamFilename);
    }
}
