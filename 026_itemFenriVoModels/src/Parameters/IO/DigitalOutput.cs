/*
 * Holds the digital output settings: a usage word, then groups for torque comparison, position
 * distance, target comparison, position triggers and contouring error, plus an IOPinUsed entry.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.IO
{
    public class DigitalOutput
    {
        public UIntData DigitalOutputUsage { get; set; }

        public DoubleData ComparisonMomentTorque { get; set; }
        public DoubleData ComparisonMomentNoticeWindow { get; set; }
        public DoubleData ComparisonMomentResponseDelay { get; set; }

        public DoubleData PositionPositiveDistance { get; set; }
        public DoubleData PositionNegativeDistance { get; set; }
        public DoubleData PositionResponseDelay { get; set; }

        public DoubleData ComparisonTargetTorque { get; set; }
        public DoubleData ComparisonTargetNoticeWindow { get; set; }
        public DoubleData ComparisonTargetResponseDelay { get; set; }
        public DoubleData ComparisonTargetThreshold { get; set; }

        /// <summary>
        /// The left and right position triggers are arrays, while every other entry here holds a
        /// single value.
        /// </summary>
        public DoubleArrayData PositionTriggerLeft { get; set; }
        public DoubleArrayData PositionTriggerRight { get; set; }

        /// <summary>
        /// These three contouring error entries have the same names as three entries in
        /// SafetyParameters.
        /// </summary>
        public DoubleData ContouringErrorPositiveThreshold { get; set; }
        public DoubleData ContouringErrorNegativeThreshold { get; set; }
        public DoubleData ContouringErrorResponseDelay { get; set; }

        public IntData IOPinUsed { get; set; }
    }
}
