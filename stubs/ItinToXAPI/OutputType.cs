// Stands in for the ItinToX API's OutputType: one form the itinerary is produced in.
namespace ItinToXAPI.Models
{
    public class OutputType
    {
        public static readonly OutputType PDF = new OutputType("PDF");
        public static readonly OutputType Email = new OutputType("EMAIL");
        public static readonly OutputType ICS = new OutputType("ICS");

        public OutputType(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public override string ToString()
        {
            return Name;
        }
    }
}
