// Stands in for DDay.iCal's text property values (e.g. CLASS).
namespace DDay.iCal.DataTypes
{
    public class TextValue
    {
        public TextValue(string value) { Value = value; }
        public string Value { get; set; }
        public override string ToString() { return Value; }
    }
}
