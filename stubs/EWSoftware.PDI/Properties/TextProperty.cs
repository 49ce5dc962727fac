// Stands in for EWSoftware PDI's text properties (SUMMARY, LOCATION, UID, CLASS ...): Value is Nothing when absent.
namespace EWSoftware.PDI.Properties
{
    public class TextProperty
    {
        public TextProperty(string value) { Value = value; }
        public string Value { get; set; }
        public override string ToString() { return Value; }
    }
}
