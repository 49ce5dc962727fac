// Stands in for EWSoftware PDI's VAlarm: the alarm's action and trigger.
using EWSoftware.PDI.Properties;

namespace EWSoftware.PDI.Objects
{
    public class VAlarm
    {
        internal VAlarm(IcsComponent a, IcsComponent calendar, DateTimeProperty start, DateTimeProperty end)
        {
            Action = new TextProperty(a.Line("ACTION")?.Value);
            Trigger = new TriggerProperty(a.Line("TRIGGER"), calendar, start, end);
        }

        public TextProperty Action { get; }
        public TriggerProperty Trigger { get; }
    }
}
