/*
 * Holds the analog input settings as one data object per value, grouped by the suffix In0, In1 or
 * In2. Only the In0 group has position scale, filter time and save-zero entries; In1 and In2 carry
 * just torque scale, speed scale and offset.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.IO
{
    public class AnalogInput
    {
        public DoubleData TorqueScaleIn0 { get; set; }
        public DoubleData SpeedScaleIn0 { get; set; }
        public DoubleData PositionScaleIn0 { get; set; }
        public DoubleData FilterTimeIn0 { get; set; }
        public DoubleData OffsetIn0 { get; set; }
        public DoubleData SaveZeroIn0 { get; set; }

        public DoubleData TorqueScaleIn1 { get; set; }
        public DoubleData SpeedScaleIn1 { get; set; }
        public DoubleData OffsetIn1 { get; set; }

        public DoubleData TorqueScaleIn2 { get; set; }
        public DoubleData SpeedScaleIn2 { get; set; }
        public DoubleData OffsetIn2 { get; set; }
    }
}
