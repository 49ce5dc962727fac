// Stands in for the ItinToX API's PNRItinDetailsModel: how and to whom a booking's itinerary is sent.
using System.Collections.Generic;

namespace ItinToXAPI.Models
{
    public class PNRItinDetailsModel
    {
        public List<string> EmailAddresses { get; } = new List<string>();
        public string CCEmailAddress { get; set; }
        public string FromEmail { get; set; }
        public string AgentName { get; set; }
        public string TemplateName { get; set; }
        public string RemarkName { get; set; }
        public List<OutputType> OutputTypes { get; } = new List<OutputType>();
        public string EmailHeader { get; set; }
        public string EmailFooter { get; set; }
        public bool TimeFormatIs24Hrs { get; set; }
        public bool SendViaOutlook { get; set; }
        public bool OffersPlacedAbovePNRSegments { get; set; }
        public string TAGOfficeLocation { get; set; }
        public string Error { get; set; }
    }
}
