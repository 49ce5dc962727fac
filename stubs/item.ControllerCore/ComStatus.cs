// Stands in for item.ControllerCore.ComStatus: the connection state of a controller.
namespace item.ControllerCore
{
    public enum ComStatus
    {
        // The values are those of the connection status object: 0 not connected, 1 connected,
        // 2 connecting.
        Undefined = -1,
        Offline = 0,
        Connected = 1,
        InProgress = 2,
        Connecting = InProgress,
    }
}
