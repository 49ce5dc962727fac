// Stands in for Navitas.ApplicationFramework's basic booking segment; other kinds (rail, misc.) are plain SegmentBasic.
using System;
using System.Xml.Serialization;

namespace Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments
{
    [XmlInclude(typeof(FlightBasic)), XmlInclude(typeof(HotelBasic)), XmlInclude(typeof(CarBasic))]
    public class SegmentBasic
    {
        public DateTime StartDate { get; set; }

        public bool IsPast => StartDate.Date < DateTime.Today;
    }
}
