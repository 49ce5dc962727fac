/*
 * Describes a safety module with data objects: connection status, type, revision, serial number as
 * text, an unsigned status word, the inputs and a tolerance value.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Safety
{
    public class SafetyModule
    {
        public IntData ConnectionStatus { get; set; }
        public IntData Type { get; set; }
        public IntData Revision { get; set; }
        public StringData Serial { get; set; }
        public UIntData Status { get; set; }
        public IntData Inputs { get; set; }
        public DoubleData Tolerance { get; set; }
    }
}
