// Stands in for Navitas.ApplicationFramework's IGDS: one session with a reservation system (GDS).
using Navitas.ApplicationFramework.Models.General;

namespace Navitas.ApplicationFramework.GDS
{
    public interface IGDS
    {
        string GDSName { get; }
        SessionTransactions SessionTransactions { get; }
        HostTransactions HostTransactions { get; }
        QueueTransactions QueueTransactions { get; }
        BookingFileTransactions BookingFileTransactions { get; }
        GeneralInfoTransactions GeneralInfoTransactions { get; }
        RemarkTransactions RemarkTransactions { get; }
        EmailTransactions EmailTransactions { get; }
        TicketTransactions TicketTransactions { get; }
        void TurnOnWebServicesMode(APICredentials credentials);
        void CleanUpGDS();
    }
}
