// Stands in for Navitas.ApplicationFramework's web-services GDS session: works on the bookings and queues of a GDSHost.
using System.Collections.Generic;
using Navitas.ApplicationFramework.Models.General;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks;
using Navitas.ApplicationFramework.Shared;

namespace Navitas.ApplicationFramework.GDS
{
    public class WebServicesGDS : IGDS
    {
        internal readonly GDSHost Host;
        internal APICredentials Credentials;
        internal string OfficeID;
        internal HostQueue Queue;
        internal HostBooking Booking;
        internal readonly List<GeneralRmk> PendingRemarks = new List<GeneralRmk>();

        public WebServicesGDS(string gdsName, GDSHost host)
        {
            GDSName = gdsName;
            Host = host;
            SessionTransactions = new SessionTransactions(this);
            HostTransactions = new HostTransactions();
            QueueTransactions = new QueueTransactions(this);
            BookingFileTransactions = new BookingFileTransactions(this);
            GeneralInfoTransactions = new GeneralInfoTransactions(this);
            RemarkTransactions = new RemarkTransactions(this);
            EmailTransactions = new EmailTransactions(this);
            TicketTransactions = new TicketTransactions(this);
        }

        public string GDSName { get; }
        public SessionTransactions SessionTransactions { get; }
        public HostTransactions HostTransactions { get; }
        public QueueTransactions QueueTransactions { get; }
        public BookingFileTransactions BookingFileTransactions { get; }
        public GeneralInfoTransactions GeneralInfoTransactions { get; }
        public RemarkTransactions RemarkTransactions { get; }
        public EmailTransactions EmailTransactions { get; }
        public TicketTransactions TicketTransactions { get; }

        public void TurnOnWebServicesMode(APICredentials credentials)
        {
            Credentials = credentials;
            OfficeID = credentials.APIMainID;
        }

        public void CleanUpGDS()
        {
            Credentials = null;
            Queue = null;
            Booking = null;
            PendingRemarks.Clear();
        }

        /// <summary>Records the host's answer to the last transaction and returns whether it succeeded.</summary>
        internal bool Answer(bool ok, string rawResponse)
        {
            HostTransactions.LastStructuredResponse = new StructuredResponse { RawResponse = rawResponse };
            if (!ok)
            {
                HostTransactions.LastStructuredResponse.ErrorMessages.Add(rawResponse);
            }
            return ok;
        }
    }
}
