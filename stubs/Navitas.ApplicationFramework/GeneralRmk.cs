// Stands in for Navitas.ApplicationFramework's GeneralRmk: one general remark of a booking.
namespace Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks
{
    public class GeneralRmk
    {
        public string QualifierFirst { get; set; }
        public string OrigData { get; set; }
    }
}
