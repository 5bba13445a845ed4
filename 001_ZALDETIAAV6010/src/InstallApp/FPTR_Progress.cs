using ZALDETIA.AV6010.AV6010Core;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Progress callback for camera pose computation; the percentage and message describe the step
    /// reached by the ComputeCameraPose passed in.
    /// </summary>
    public delegate void FPTR_Progress(ComputeCameraPose hComputeCameraPose, int nPercentComplete, string strProgressMsg);
}
