// Stands in for EWSoftware PDI's VEvent: the VEVENT properties callers read; absent ones are empty property objects.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using EWSoftware.PDI.Properties;

namespace EWSoftware.PDI.Objects
{
    public class VEvent
    {
        internal VEvent(IcsComponent e, IcsComponent calendar)
        {
            Summary = new TextProperty(e.Line("SUMMARY")?.Text);
            Location = new TextProperty(e.Line("LOCATION")?.Text);
            Description = new TextProperty(e.Line("DESCRIPTION")?.Text);
            UniqueId = new TextProperty(e.Line("UID")?.Value);
            Classification = new TextProperty(e.Line("CLASS")?.Value ?? "PUBLIC");
            Transparency = new TransparencyProperty(string.Equals(e.Line("TRANSP")?.Value, "TRANSPARENT", StringComparison.OrdinalIgnoreCase));
            int.TryParse(e.Line("SEQUENCE")?.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, out int seq);
            Sequence = new IntegerProperty(seq);
            StartDateTime = new DateTimeProperty(e.Line("DTSTART"), calendar);
            EndDateTime = new DateTimeProperty(e.Line("DTEND"), calendar);
            TimeSpan? duration = IcsReader.Duration(e.Line("DURATION")?.Value);
            // RFC 5545 lets DURATION take the place of DTEND, so the end is made from DTSTART plus
            // the duration; for example, 20240101T090000 with PT30M ends at 09:30.
            if (EndDateTime.Value == null && StartDateTime.Value != null && duration.HasValue) EndDateTime = StartDateTime.Plus(duration.Value);
            LastModified = new DateTimeProperty(e.Line("LAST-MODIFIED"), calendar);
            RecurrenceId = new DateTimeProperty(e.Line("RECURRENCE-ID"), calendar);
            foreach (var x in e.All("EXDATE"))
                foreach (string v in x.Value.Split(','))
                {
                    var one = new IcsLine { Name = x.Name, Value = v };
                    foreach (var p in x.Parameters) one.Parameters[p.Key] = p.Value;
                    ExceptionDates.Add(new DateTimeProperty(one, calendar));
                }
            RecurrenceRules = e.All("RRULE").Select(r => new RRuleProperty(new Recurrence(r.Value, calendar))).ToList();
            Alarms = e.Components("VALARM").Select(a => new VAlarm(a, calendar, StartDateTime, EndDateTime)).ToList();
        }

        public TextProperty Summary { get; }
        public TextProperty Location { get; }
        public TextProperty Description { get; }
        public TextProperty UniqueId { get; }
        public TextProperty Classification { get; }
        public TransparencyProperty Transparency { get; }
        public IntegerProperty Sequence { get; }
        public DateTimeProperty StartDateTime { get; }
        public DateTimeProperty EndDateTime { get; }
        public DateTimeProperty LastModified { get; }
        public DateTimeProperty RecurrenceId { get; }
        public List<DateTimeProperty> ExceptionDates { get; } = new List<DateTimeProperty>();
        public List<RRuleProperty> RecurrenceRules { get; }
        public List<VAlarm> Alarms { get; }
    }
}
