// Stands in for Navitas.ApplicationFramework's TicketArrangement of a booking.
namespace Navitas.ApplicationFramework.Models.GDS.BookingFile.Tickets
{
    public class TicketArrangement
    {
        public string Type { get; set; }
    }
}
