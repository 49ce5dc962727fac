// Stands in for DDay.iCal's Cal_Address: an ORGANIZER or ATTENDEE address such as "mailto:a@b.example".
namespace DDay.iCal.DataTypes
{
    public class Cal_Address
    {
        public Cal_Address(string value) { Value = value; }
        public string Value { get; set; }
        public override string ToString() { return Value; }
    }
}
