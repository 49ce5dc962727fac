using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.InitialOperationNew
{
    /// <summary>
    /// How the motor is mounted: the axis application, the motor's spot on the unit and whether its
    /// direction is inverted.
    /// </summary>
    public class MotorConfiguration
    {
        public IntData AxisApplicationType { get; set; }

        public IntData TransmissionPosition { get; set; }

        public BoolData IsDirectionInverted { get; set; }
    }
}
