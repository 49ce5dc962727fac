/*
 * Holds the safety limits as DoubleData: decelerations for emergency, end switch and position area
 * cases, and positive and negative drive limits. It also holds overrun protection and contouring
 * error limits, position area bounds, and torque setup and override. Contouring error thresholds,
 * a response delay, and movement and movement status entries complete it.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Safety
{
    public class SafetyParameters
    {
        public DoubleData EmergencyDeceleration { get; set; }
        public DoubleData EndSwitchDeceleration { get; set; }
        public DoubleData PositionAreaDeceleration { get; set; }
        public DoubleData DriveLimitPositive { get; set; }
        public DoubleData DriveLimitNegative { get; set; }
        public DoubleData OverrunProtectionLimit { get; set; }
        public DoubleData ContouringErrorLimit { get; set; }
        public DoubleData PositionAreaMinimum { get; set; }
        public DoubleData PositionAreaMaximum { get; set; }
        public DoubleData TorqueSetup { get; set; }
        public DoubleData TorqueOverride { get; set; }
        public DoubleData ContouringErrorPositiveThreshold { get; set; }
        public DoubleData ContouringErrorNegativeThreshold { get; set; }
        public DoubleData ContouringErrorResponseDelay { get; set; }
        public IntData MovementStatus { get; set; }
        public IntData Movement { get; set; }
    }
}
