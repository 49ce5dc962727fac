// Stands in for item.ControllerCore.ComStatus: the connection state of a controller.
namespace item.ControllerCore
{
    public enum ComStatus
    {
        Undefined = 0,
        Offline,
        Connecting,
        InProgress,
        Connected,
    }
}
