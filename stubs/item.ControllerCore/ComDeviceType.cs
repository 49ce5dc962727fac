// Stands in for item.ControllerCore.ComDeviceType: the connection kinds to a controller.
namespace item.ControllerCore
{
    public enum ComDeviceType
    {
        Any = 0,
        DiscoverFirst,
        Usb,
        USB = Usb,
        Serial,
        COM = Serial,
        UDP,
        TCP_IP,
        LAB,
    }
}
