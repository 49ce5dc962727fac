// Stands in for Navitas.ApplicationFramework's host transactions: the host's answer to the last request.
using Navitas.ApplicationFramework.Shared;

namespace Navitas.ApplicationFramework.GDS
{
    public class HostTransactions
    {
        public StructuredResponse LastStructuredResponse { get; internal set; } = new StructuredResponse();
    }
}
