/*
 * Holds eight ramp settings as DoubleData. Torque rise and torque reduction each have a negative
 * counterpart. Speed regulation acceleration and deceleration each also have a negative
 * counterpart.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Motor
{
    public class Platform
    {
        public DoubleData TorqueRise { get; set; }
        public DoubleData TorqueNegativeRise { get; set; }
        public DoubleData TorqueReduction { get; set; }
        public DoubleData TorqueNegativeReduction { get; set; }
        public DoubleData SpeedRegulationAcceleration { get; set; }
        public DoubleData SpeedRegulationDeceleration { get; set; }
        public DoubleData SpeedRegulationNegativeAcceleration { get; set; }
        public DoubleData SpeedRegulationNegativeDeceleration { get; set; }
    }
}
