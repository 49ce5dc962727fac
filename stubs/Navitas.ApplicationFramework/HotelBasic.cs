// Stands in for Navitas.ApplicationFramework's HotelBasic: a hotel segment.
namespace Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments
{
    public class HotelBasic : SegmentBasic
    {
    }
}
