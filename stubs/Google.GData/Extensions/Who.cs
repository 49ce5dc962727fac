// Stands in for Google Data API's Who (a retired Google service): an event participant.
namespace Google.GData.Extensions
{
    public class Who
    {
        public string Email { get; set; } = "";
        public AttendeeStatus Attendee_Status { get; set; }

        /// <summary>gd:attendeeStatus of a participant.</summary>
        public class AttendeeStatus
        {
            public string Value { get; set; } = "";
        }
    }
}
