using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.InitialOperationNew
{
    /// <summary>
    /// The device the connection runs over (a ComDeviceType value) and its status.
    /// </summary>
    public class Connection
    {
        public IntData ConnectionDevice { get; set; }

        public IntData ConnectionStatus { get; set; }
    }
}
