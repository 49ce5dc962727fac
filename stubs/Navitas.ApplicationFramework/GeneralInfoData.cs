// Stands in for Navitas.ApplicationFramework's general info response of the retrieved booking.
namespace Navitas.ApplicationFramework.Models.GDS.Responses.GeneralInfo
{
    public class GeneralInfoData
    {
        public string RecordLocator { get; set; }
        public bool TicketNumbersExist { get; set; }
    }
}
