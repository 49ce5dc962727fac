// Stands in for the ItinToX API (a remote service): takes the itinerary of the retrieved booking and records it as sent.
using System.Collections.Generic;
using System.Linq;
using ItinToXAPI.Models;
using Navitas.ApplicationFramework.GDS;

namespace ItinToXAPI
{
    public class API
    {
        /// <summary>Every itinerary the service has handed over, in order.</summary>
        public static readonly List<SentItinerary> Sent = new List<SentItinerary>();

        private readonly IGDS gds;
        private string customisationMode;

        public API(IGDS gds)
        {
            this.gds = gds;
        }

        public void ActivateCustomisationLogic(string mode)
        {
            customisationMode = mode;
        }

        public bool SendItinerary(PNRItinDetailsModel details)
        {
            HostBooking booking = gds.BookingFileTransactions.CurrentBookingFile;
            if (booking == null)
            {
                details.Error = "NO BOOKING RETRIEVED";
                return false;
            }
            if (!details.EmailAddresses.Any(e => e.Contains("@")))
            {
                details.Error = "NO EMAIL ADDRESS TO SEND ITINERARY TO";
                return false;
            }
            Sent.Add(new SentItinerary { RecordLocator = booking.RecordLocator, CustomisationMode = customisationMode, Details = details });
            return true;
        }
    }
}
