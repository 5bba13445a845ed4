/*
 * Conveyor kinds; Belt is zero, so an unset field of this enum reads as Belt.
 */
namespace ZALDETIA.AV6010.InstallApp
{
    public enum TunnelConveyorType
    {
        Belt = 0,
        Roller,
        TiltTray
    }
}
