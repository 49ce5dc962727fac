// Stands in for item.ControllerCore.AnalogOutputUsageMode: what an analog output reports.
namespace item.ControllerCore
{
    public enum AnalogOutputUsageMode
    {
        Off = 0,
        SpeedReduction,
        Position,
        PositionErrorValue,
        PositionMinMax,
        PositionWarningEnvelope,
        PositionGeneral,
        PositionAligned,
        Speed,
        CoordinatedMovementStatus,
        MaxAppliedPhaseCurrent,
        Torque,
    }
}
