// Stands in for Navitas.ApplicationFramework's remark transactions: reads the booking's general remarks and adds new ones until the booking is ended.
using System.Collections.Generic;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks;

namespace Navitas.ApplicationFramework.GDS
{
    public class RemarkTransactions
    {
        private readonly WebServicesGDS gds;

        internal RemarkTransactions(WebServicesGDS gds)
        {
            this.gds = gds;
        }

        public List<GeneralRmk> GetGeneralRemarks()
        {
            return gds.Booking == null ? new List<GeneralRmk>() : new List<GeneralRmk>(gds.Booking.Remarks);
        }

        public bool SendGeneralRemark(string qualifierFirst, string qualifierSecond, string text)
        {
            if (gds.Booking == null)
            {
                return gds.Answer(false, "NO BOOKING RETRIEVED");
            }
            gds.PendingRemarks.Add(new GeneralRmk { QualifierFirst = qualifierFirst, OrigData = text });
            return gds.Answer(true, "REMARK ADDED");
        }
    }
}
