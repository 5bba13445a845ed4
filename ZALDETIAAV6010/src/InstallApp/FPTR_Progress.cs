namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Progress callback for camera pose computation; the percentage and message describe the step
    /// reached by the ComputeCameraPose whose GCHandle is passed in.
    /// </summary>
    public delegate void FPTR_Progress(System.IntPtr hComputeCameraPose, int nPercentComplete, string strProgressMsg);
}
