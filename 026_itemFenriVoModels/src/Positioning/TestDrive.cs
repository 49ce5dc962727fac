/*
 * Gathers the data objects used by a test drive: connection status and product data, speed and
 * torque values, and arrays for target position, speed, acceleration, deceleration and jerk-free
 * settings. It adds a position control word and end speed, movement entries, and the position
 * range with the current position and a direction flag.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Positioning
{
    public class TestDrive
    {
        public IntData ConnectionStatus { get; set; }
        public ProductData ProductData { get; set; }
        public DoubleData RevDistance { get; set; }
        /// <summary>
        /// MaximumSpeed and MaximalSpeed are two separate entries; nothing in this class links
        /// them.
        /// </summary>
        public DoubleData MaximumSpeed { get; set; }
        public DoubleData MaximumDistance { get; set; }
        public DoubleData MaximalSpeed { get; set; }
        public DoubleData Speed { get; set; }
        public DoubleData SpeedAcceleration { get; set; }
        public DoubleData StartingTorque { get; set; }
        public DoubleData Torque { get; set; }
        public DoubleData TorqueLimit { get; set; }
        public DoubleData ActualTorque { get; set; }
        /// <summary>
        /// Target position and the ramp settings are arrays, while PositionSpeedMaximum and
        /// PositionEndSpeed hold single values.
        /// </summary>
        public DoubleArrayData TargetPosition { get; set; }
        public DoubleArrayData PositionSpeed { get; set; }
        public DoubleData PositionSpeedMaximum { get; set; }
        public UIntData PositionControlword { get; set; }
        public DoubleData PositionEndSpeed { get; set; }
        public DoubleArrayData PositionAcceleration { get; set; }
        public DoubleArrayData PositionDeceleration { get; set; }
        public DoubleArrayData PositionJerkFree { get; set; }
        public IntData Movement { get; set; }
        public IntData MovementStatus { get; set; }
        public DoubleData MinimumPosition { get; set; }
        public DoubleData MaximumPosition { get; set; }
        public DoubleData CurrentPosition { get; set; }
        public BoolData IsDirectionInverted { get; set; }
    }
}
