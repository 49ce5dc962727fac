/*
 * Holds the control loop settings for a drive: gain and time values for the current, speed and
 * position loops, dead ranges, correction speed, maximum acceleration and a movement entry. The
 * linear unit region adds the selected LinearUnit, positioning speed and ramp arrays, a maximum
 * distance, and a cycle time with a factor for each of the current, speed, position and
 * interpolator stages.
 */
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.InitialOperation;

namespace item.FenriVo.Models.Parameters.Motor
{ 
    public class Regulator
    {
        public ProductData ProductData { get; set; }

        public DoubleData CurrentGain { get; set; }
        public DoubleData CurrentTime { get; set; }
        public DoubleData SpeedControlGain { get; set; }
        public DoubleData SpeedControlTime { get; set; }
        public DoubleData SpeedActualFilter { get; set; }
        public DoubleData PositionControlGain { get; set; }
        public DoubleData DeadRangePositive { get; set; }
        public DoubleData DeadRangeNegative { get; set; }
        public DoubleData MaxCorrectionSpeed { get; set; }
        public DoubleData MaximumAcceleration { get; set; }
        public IntData Movement { get; set; }

        #region Linear units
        public IntData MovementStatus { get; set; }
        /// <summary>
        /// SelectedLinearUnit is the only member that is not a data object. Its type comes from the
        /// InitialOperation namespace, which is why that namespace is imported.
        /// </summary>
        public LinearUnit SelectedLinearUnit { get; set; }

        public DoubleData MaximumSpeed { get; set; }


        public DoubleArrayData PositionSpeed { get; set; }
        public DoubleArrayData PositionAcceleration { get; set; }
        public DoubleArrayData PositionDeceleration { get; set; }
        public DoubleData MaximumDistance { get; set; }

        /// <summary>
        /// Each stage's cycle time is a DoubleData, stored next to an unsigned UIntData factor for
        /// the same stage.
        /// </summary>
        public DoubleData CurrentCycleTime { get; set; }
        public UIntData CurrentCycleFactor { get; set; }
        public DoubleData SpeedCycleTime { get; set; }
        public UIntData SpeedCycleFactor { get; set; }
        public DoubleData PositionCycleTime { get; set; }
        public UIntData PositionCycleFactor { get; set; }
        public DoubleData InterpolatorCycleTime { get; set; }
        public UIntData InterpolatorCycleFactor { get; set; }
        #endregion
    }
}
