/*
 * Holds three brake settings as DoubleData: the unlock delay, the lock delay and the automatic
 * brake value.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Motor
{
    public class MotorBrake
    {
        public DoubleData DelayBrakeUnlocked { get; set; }
        public DoubleData DelayBrakeLocked { get; set; }
        public DoubleData AutomaticBrake { get; set; }
    }
}
