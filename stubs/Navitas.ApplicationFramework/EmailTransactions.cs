// Stands in for Navitas.ApplicationFramework's email transactions: the retrieved booking's email entries.
using System.Collections.Generic;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.ContactData;

namespace Navitas.ApplicationFramework.GDS
{
    public class EmailTransactions
    {
        private readonly WebServicesGDS gds;

        internal EmailTransactions(WebServicesGDS gds)
        {
            this.gds = gds;
        }

        public List<Email> GetEmails()
        {
            return gds.Booking == null ? new List<Email>() : new List<Email>(gds.Booking.Emails);
        }
    }
}
