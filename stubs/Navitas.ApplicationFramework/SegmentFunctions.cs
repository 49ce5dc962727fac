// Stands in for Navitas.ApplicationFramework's SegmentFunctions: the retrieved booking's segments in date order.
using System.Collections.Generic;
using System.Linq;
using Navitas.ApplicationFramework.GDS;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments;

namespace Navitas.ApplicationFramework.Common.GDS.BookingFile.Segments
{
    public class SegmentFunctions
    {
        public List<SegmentBasic> GetAllSegmentsInDateOrderBasic(IGDS gds)
        {
            HostBooking booking = gds.BookingFileTransactions.CurrentBookingFile;
            return booking == null ? new List<SegmentBasic>() : booking.Segments.OrderBy(s => s.StartDate).ToList();
        }
    }
}
