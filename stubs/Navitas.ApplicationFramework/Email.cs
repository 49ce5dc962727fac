// Stands in for Navitas.ApplicationFramework's email contact entry of a booking.
namespace Navitas.ApplicationFramework.Models.GDS.BookingFile.ContactData
{
    public class Email
    {
        public string Type { get; set; }
        public string EmailAddress { get; set; }
    }
}
