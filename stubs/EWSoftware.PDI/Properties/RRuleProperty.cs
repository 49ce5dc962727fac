// Stands in for EWSoftware PDI's RRuleProperty: one RRULE and its Recurrence.
namespace EWSoftware.PDI.Properties
{
    public class RRuleProperty
    {
        public RRuleProperty(Recurrence recurrence) { Recurrence = recurrence; }
        public Recurrence Recurrence { get; set; }
    }
}
