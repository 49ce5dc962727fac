// Stands in for DDay.iCal's Event component: the VEVENT properties callers read. A missing DTEND or DURATION is worked out from the other.
using System;
using System.Globalization;
using System.Linq;
using DDay.iCal.DataTypes;

namespace DDay.iCal.Components
{
    public class Event
    {
        internal Event(IcsComponent e, IcsComponent calendar)
        {
            Summary = e.Line("SUMMARY")?.Text;
            Location = e.Line("LOCATION")?.Text;
            Description = e.Line("DESCRIPTION")?.Text;
            UID = e.Line("UID")?.Value;
            if (e.Line("CLASS") != null) Class = new TextValue(e.Line("CLASS").Value);
            if (e.Line("ORGANIZER") != null) Organizer = new Cal_Address(e.Line("ORGANIZER").Value);
            Attendee = e.All("ATTENDEE").Select(a => new Cal_Address(a.Value)).ToArray();
            int.TryParse(e.Line("SEQUENCE")?.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, out int seq);
            Sequence = seq;
            Transp = string.Equals(e.Line("TRANSP")?.Value, "TRANSPARENT", StringComparison.OrdinalIgnoreCase) ? Transparency.Transparent : Transparency.Opaque;
            DTStart = iCalDateTime.From(e.Line("DTSTART"), calendar);
            DTEnd = iCalDateTime.From(e.Line("DTEND"), calendar);
            Recurrence_ID = iCalDateTime.From(e.Line("RECURRENCE-ID"), calendar);
            Created = iCalDateTime.From(e.Line("CREATED"), calendar);
            Last_Modified = iCalDateTime.From(e.Line("LAST-MODIFIED"), calendar);
            TimeSpan? duration = IcsReader.Duration(e.Line("DURATION")?.Value);
            // DTEnd and Duration are derived from each other once, here, so setting DTStart, DTEnd
            // or Duration later changes nothing else, unlike DDay.iCal, whose DTEnd and Duration
            // setters recalculate the other times.
            if (duration.HasValue && DTStart != null && DTEnd == null) DTEnd = DTStart.Add(duration.Value);
            if (!duration.HasValue && DTStart != null && DTEnd != null) duration = DTEnd.UTC - DTStart.UTC;
            if (duration.HasValue) Duration = new Duration(duration.Value);
            RRule = e.All("RRULE").Select(r => new RecurrencePattern(r, calendar)).ToArray();
            ExDate = e.All("EXDATE").Select(x => new RecurrenceDates(x, calendar)).ToArray();
            Alarms = e.Components("VALARM").Select(a => new Alarm(a, calendar)).ToList();
        }

        public string Summary { get; set; }
        public string Location { get; set; }
        public string Description { get; set; }
        public string UID { get; set; }
        public TextValue Class { get; set; }
        public Cal_Address Organizer { get; set; }
        public Cal_Address[] Attendee { get; set; }
        public int Sequence { get; set; }
        public Transparency Transp { get; set; }
        public iCalDateTime DTStart { get; set; }
        public iCalDateTime DTEnd { get; set; }
        public Duration Duration { get; set; }
        public iCalDateTime Recurrence_ID { get; set; }
        public iCalDateTime Created { get; set; }
        public iCalDateTime Last_Modified { get; set; }
        public RecurrencePattern[] RRule { get; set; }
        public RecurrenceDates[] ExDate { get; set; }
        public System.Collections.Generic.List<Alarm> Alarms { get; }
        /// <summary>An event whose start is a date without a time lasts whole days.</summary>
        public bool IsAllDay { get { return DTStart != null && DTStart.IsDateOnly; } }
    }
}
