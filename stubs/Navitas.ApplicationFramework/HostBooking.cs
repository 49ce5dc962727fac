// Stands in for a booking (PNR) stored on the GDS host.
using System.Collections.Generic;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.ContactData;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Tickets;

namespace Navitas.ApplicationFramework.GDS
{
    public class HostBooking
    {
        public string RecordLocator { get; set; }
        public List<SegmentBasic> Segments { get; set; } = new List<SegmentBasic>();
        public List<GeneralRmk> Remarks { get; set; } = new List<GeneralRmk>();
        public List<Email> Emails { get; set; } = new List<Email>();
        public List<TicketArrangement> TicketArrangements { get; set; } = new List<TicketArrangement>();
        public List<string> TicketNumbers { get; set; } = new List<string>();
        public string ReceivedFrom { get; set; }
    }
}
