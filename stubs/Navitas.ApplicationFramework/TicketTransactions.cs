// Stands in for Navitas.ApplicationFramework's ticket transactions: the retrieved booking's ticket arrangements.
using System.Collections.Generic;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Tickets;

namespace Navitas.ApplicationFramework.GDS
{
    public class TicketTransactions
    {
        private readonly WebServicesGDS gds;

        internal TicketTransactions(WebServicesGDS gds)
        {
            this.gds = gds;
        }

        public List<TicketArrangement> GetTicketArrangements()
        {
            return gds.Booking == null ? new List<TicketArrangement>() : new List<TicketArrangement>(gds.Booking.TicketArrangements);
        }
    }
}
