' Binds a native routine that scores the focus of a raw image byte buffer with the given width and
' height.
Imports System.Runtime.InteropServices

Public Class FocusMeasurementTool

    Declare Auto Function EvaluateFocus Lib "FocusMeasurement.dll" Alias "EvaluateFocus" (<MarshalAs(UnmanagedType.LPArray)> ByVal hImageData() As Byte, ByVal imageWidthInPixels As Integer, ByVal imageHeightInPixels As Integer) As Double

End Class
