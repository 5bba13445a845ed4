/*
 * Declares a P/Invoke binding to the EvaluateFocus export of FocusMeasurement.dll, which takes raw
 * image bytes with width and height and returns a double.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

namespace ZALDETIA.AV6010.EdgeBasedFocusQualityDLLLayer
{
    [SuppressUnmanagedCodeSecurity]
    internal sealed class EdgeBasedFocusQualityDLLLayer
    {
        [DllImport("FocusMeasurement.dll", EntryPoint = "EvaluateFocus")]
        internal static extern Double EvaluateFocus(byte[] btImageData, Int32 nImageWidthInBytes, Int32 nImageHeightInBytes);

        private EdgeBasedFocusQualityDLLLayer()
        {
        }
    }
}
