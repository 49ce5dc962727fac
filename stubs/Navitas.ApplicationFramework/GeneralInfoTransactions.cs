// Stands in for Navitas.ApplicationFramework's general info transactions on the retrieved booking.
using Navitas.ApplicationFramework.Models.GDS.Responses.GeneralInfo;

namespace Navitas.ApplicationFramework.GDS
{
    public class GeneralInfoTransactions
    {
        private readonly WebServicesGDS gds;

        internal GeneralInfoTransactions(WebServicesGDS gds)
        {
            this.gds = gds;
        }

        public GeneralInfoData GetGeneralInfo()
        {
            return new GeneralInfoData
            {
                RecordLocator = gds.Booking?.RecordLocator,
                TicketNumbersExist = gds.Booking != null && gds.Booking.TicketNumbers.Count > 0
            };
        }
    }
}
