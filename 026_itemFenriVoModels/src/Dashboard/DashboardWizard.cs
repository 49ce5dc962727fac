using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Dashboard
{
    /// <summary>
    /// The overview's state: whether the controller still needs its initial operation (0) and the connection status.
    /// </summary>
    public class DashboardWizard
    {
        public IntData InitializationState { get; set; }

        public IntData ConnectionStatus { get; set; }
    }
}
