// Stands in for Navitas.ApplicationFramework's booking file transactions: retrieving the booking at the head of the queue.
namespace Navitas.ApplicationFramework.GDS
{
    public class BookingFileTransactions
    {
        private readonly WebServicesGDS gds;

        internal BookingFileTransactions(WebServicesGDS gds)
        {
            this.gds = gds;
        }

        public HostBooking CurrentBookingFile => gds.Booking;

        public bool RetrieveCurrentBookingFile()
        {
            gds.Booking = null;
            gds.PendingRemarks.Clear();
            if (gds.Queue == null || gds.Queue.RecordLocators.Count == 0)
            {
                return gds.Answer(false, "NOT IN QUEUE OR QUEUE EMPTY");
            }
            string recordLocator = gds.Queue.RecordLocators[0];
            gds.Booking = gds.Host.Bookings.Find(b => b.RecordLocator == recordLocator);
            return gds.Answer(gds.Booking != null, (gds.Booking == null ? "NO RECORD " : "") + recordLocator);
        }
    }
}
