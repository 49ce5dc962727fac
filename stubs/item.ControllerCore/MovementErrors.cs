// Stands in for item.ControllerCore.MovementErrors: movement status values that report a limit stop.
namespace item.ControllerCore
{
    public enum MovementErrors
    {
        HardLimit = 10,
        SoflLimit = 11,
        ExternalSoftwareLimit = 12,
    }
}
