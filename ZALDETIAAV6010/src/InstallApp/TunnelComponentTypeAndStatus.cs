/*
 * Tunnel hardware kinds and calibration outcomes; the zero values, Photoeye and NotCalibrated, are
 * what an unset field of each enum holds.
 */
namespace ZALDETIA.AV6010.InstallApp
{
    public enum TunnelComponentType
    {
        Photoeye = 0,
        Conveyor,
        Ranger,
        Camera,
        LightCurtain
    }

    public enum TunnelComponentStatus
    {
        NotCalibrated = 0,
        CalibrationPass,
        CalibrationFail
    }
}
