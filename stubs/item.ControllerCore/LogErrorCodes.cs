// Stands in for item.ControllerCore.LogErrorCodes: the result of a command sent to the controller.
namespace item.ControllerCore
{
    public enum LogErrorCodes
    {
        NoError = 0,
        NotConnected,
        CommandFailed,
    }
}
