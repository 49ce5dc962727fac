// Stands in for item.ControllerCore.ProfiBusTelegramType: the Profibus telegram layouts.
namespace item.ControllerCore
{
    public enum ProfiBusTelegramType
    {
        Off = 0,
        Standard1,
        Standard2,
        Standard3,
        VelocityControl,
        Lenze1,
        Lenze2,
        Lenze3,
        Free,
    }
}
