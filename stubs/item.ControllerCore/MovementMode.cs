// Stands in for item.ControllerCore.MovementMode: the movement commands a controller runs.
namespace item.ControllerCore
{
    public enum MovementMode
    {
        NoMovement = 0,
        Stop,
        ReferenceDrive,
        RegulatorCalibration,
        MotorCalibration,
    }
}
