using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Interop
{
    /// <summary>
    /// Holds the controller's Ethernet settings as separate wrapped values, one per setting, so
    /// each can be read or written on its own. Properties start null until assigned, so callers
    /// must set or check each one before use.
    /// </summary>
    public class Ethernet
    {
        /// <summary>
        /// Property representing the Controller > Ethernet Connection Status
        /// </summary>
        public IntData ConnectionStatus { get; set; }

        /// <summary>
        /// Property representing the Controller > Ethernet Config Setting
        /// </summary>
        public IntData EthernetConfig { get; set; }

        /// <summary>
        /// Property representing the Controller > Ethernet IP
        /// </summary>
        public StringData EthernetIP { get; set; }

        /// <summary>
        /// Property representing the Controller > Ethernet Subnet Mask
        /// </summary>
        public StringData EthernetSubnetMask { get; set; }

        /// <summary>
        /// Property representing the Controller > Ethernet Gateway
        /// </summary>
        public StringData EthernetGateway { get; set; }

        /// <summary>
        /// Property representing the Controller > Ethernet Port
        /// </summary>
        public IntData EthernetPort { get; set; }

        /// <summary>
        /// Property representing the Controller > Ethernet Time Out
        /// </summary>
        public DoubleData EthernetTimeOut { get; set; }
    }
}
