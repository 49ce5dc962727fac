// Stands in for the ItinToX API's record of one itinerary sent.
using ItinToXAPI.Models;

namespace ItinToXAPI
{
    public class SentItinerary
    {
        public string RecordLocator { get; set; }
        public string CustomisationMode { get; set; }
        public PNRItinDetailsModel Details { get; set; }
    }
}
