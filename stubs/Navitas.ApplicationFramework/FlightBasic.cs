// Stands in for Navitas.ApplicationFramework's FlightBasic: an air segment.
namespace Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments
{
    public class FlightBasic : SegmentBasic
    {
    }
}
