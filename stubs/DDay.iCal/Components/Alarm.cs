// Stands in for DDay.iCal's Alarm component (VALARM): its action and trigger.
using DDay.iCal.DataTypes;

namespace DDay.iCal.Components
{
    public class Alarm
    {
        internal Alarm(IcsComponent a, IcsComponent calendar)
        {
            Action = a.Line("ACTION")?.Value ?? "";
            if (a.Line("TRIGGER") != null) Trigger = new Trigger(a.Line("TRIGGER"), calendar);
        }

        public string Action { get; set; }
        public Trigger Trigger { get; set; }
    }
}
