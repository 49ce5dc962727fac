// Stands in for DDay.iCal's ContentLine: the name and raw value a property was read from.
namespace DDay.iCal.DataTypes
{
    public class ContentLine
    {
        public ContentLine(string name, string value) { Name = name; Value = value; }
        public string Name { get; }
        public string Value { get; }
    }
}
