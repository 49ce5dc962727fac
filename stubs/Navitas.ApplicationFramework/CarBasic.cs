// Stands in for Navitas.ApplicationFramework's CarBasic: a car segment.
namespace Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments
{
    public class CarBasic : SegmentBasic
    {
    }
}
