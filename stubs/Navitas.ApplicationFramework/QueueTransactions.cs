// Stands in for Navitas.ApplicationFramework's queue transactions on the GDS host's queues.
using System.Collections.Generic;
using System.Linq;
using Navitas.ApplicationFramework.Models.GDS.Queues;

namespace Navitas.ApplicationFramework.GDS
{
    public class QueueTransactions
    {
        private readonly WebServicesGDS gds;

        internal QueueTransactions(WebServicesGDS gds)
        {
            this.gds = gds;
        }

        public QueueCountData QueueCount(string queueNumber)
        {
            QueueCountData count = new QueueCountData();
            foreach (HostQueue queue in gds.Host.Queues.Where(q => q.OfficeID == gds.OfficeID && q.QueueNumber == queueNumber))
            {
                count.Categories.Add(new QueueCategory { CategoryId = queue.Category, NumInCategory = queue.RecordLocators.Count });
            }
            return count;
        }

        public bool SignIntoQueue(string queueNumber, string category)
        {
            gds.Queue = gds.Host.FindQueue(gds.OfficeID, queueNumber, category);
            return gds.Answer(gds.Queue != null, (gds.Queue == null ? "NO QUEUE " : "SIGNED INTO QUEUE ") + queueNumber + "C" + category);
        }

        /// <summary>Leaves the booking unchanged at the back of the queue; the next booking comes up.</summary>
        public void IgnoreOntoQueue()
        {
            if (gds.Booking != null && gds.Queue != null && gds.Queue.RecordLocators.Remove(gds.Booking.RecordLocator))
            {
                gds.Queue.RecordLocators.Add(gds.Booking.RecordLocator);
            }
            gds.Booking = null;
            gds.PendingRemarks.Clear();
        }

        public void IgnoreBookingFileAndExitQueue()
        {
            gds.Booking = null;
            gds.PendingRemarks.Clear();
            gds.Queue = null;
        }

        /// <summary>Saves the pending changes and takes the booking off the queue; with retrievePNR it stays retrieved.</summary>
        public bool EndBookingWhilstOnQueue(bool retrievePNR, string receivedFrom)
        {
            HostBooking booking = gds.Booking;
            if (booking == null)
            {
                return gds.Answer(false, "NO BOOKING RETRIEVED");
            }
            booking.Remarks.AddRange(gds.PendingRemarks);
            booking.ReceivedFrom = receivedFrom;
            gds.PendingRemarks.Clear();
            gds.Queue?.RecordLocators.Remove(booking.RecordLocator);
            if (!retrievePNR)
            {
                gds.Booking = null;
            }
            return gds.Answer(true, "END OF TRANSACTION COMPLETE - " + booking.RecordLocator);
        }

        public void RemoveFromQueue()
        {
            if (gds.Booking != null)
            {
                gds.Queue?.RecordLocators.Remove(gds.Booking.RecordLocator);
            }
            gds.Booking = null;
            gds.PendingRemarks.Clear();
        }

        public bool BounceToQueue(List<QueueBounceData> targets)
        {
            if (gds.Booking == null)
            {
                return gds.Answer(false, "NO BOOKING RETRIEVED");
            }
            foreach (QueueBounceData target in targets)
            {
                HostQueue queue = gds.Host.FindQueue(target.OfficeID ?? gds.OfficeID, target.QueueNumber, target.Category);
                if (queue == null)
                {
                    return gds.Answer(false, "NO QUEUE " + target.QueueNumber + "C" + target.Category);
                }
                queue.RecordLocators.Add(gds.Booking.RecordLocator);
            }
            return gds.Answer(true, "ON QUEUE");
        }
    }
}
