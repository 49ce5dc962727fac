// Stands in for Google Data API's EventEntry (a retired Google service): an event built locally before it is sent.
using System.Collections.Generic;
using Google.GData.Client;
using Google.GData.Extensions;

namespace Google.GData.Calendar
{
    public class EventEntry : AtomEntry
    {
        public List<When> Times { get; } = new List<When>();
        public List<Where> Locations { get; } = new List<Where>();
        public List<Reminder> Reminders { get; } = new List<Reminder>();
        public List<Who> Participants { get; } = new List<Who>();
        public Recurrence Recurrence { get; set; }
        public OriginalEvent OriginalEvent { get; set; }
        public Reminder Reminder { get; set; }
        public Transparency EventTransparency { get; set; } = new Transparency();
        public Visibility EventVisibility { get; set; } = new Visibility();
        public EventStatus Status { get; set; } = new EventStatus();
        public GCalUid Uid { get; set; } = new GCalUid();
        public string EventId { get; set; } = "";

        /// <summary>gd:transparency of an event.</summary>
        public class Transparency
        {
            public string Value { get; set; } = "";
        }

        /// <summary>gd:visibility of an event.</summary>
        public class Visibility
        {
            public string Value { get; set; } = "";
        }

        /// <summary>gd:eventStatus of an event.</summary>
        public class EventStatus
        {
            public string Value { get; set; } = "";
        }
    }
}
