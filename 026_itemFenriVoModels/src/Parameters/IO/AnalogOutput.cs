/*
 * Holds the settings for two analog outputs, numbered 0 and 1, each with an unsigned output
 * selection, a scale and a fixed voltage.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.IO
{
    public class AnalogOutput
    {
        public UIntData AnalogOut0 { get; set; }
        public UIntData AnalogOut1 { get; set; }
        public DoubleData ScaleOut0 { get; set; }
        public DoubleData ScaleOut1 { get; set; }
        public DoubleData FixedVoltage0 { get; set; }
        public DoubleData FixedVoltage1 { get; set; }
    }
}
