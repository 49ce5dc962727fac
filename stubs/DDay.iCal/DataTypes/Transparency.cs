// Stands in for DDay.iCal's Transparency enumeration (TRANSP).
namespace DDay.iCal.DataTypes
{
    public enum Transparency
    {
        Opaque, Transparent
    }
}
