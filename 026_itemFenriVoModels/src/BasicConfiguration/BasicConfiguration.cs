/*
 * Holds the selected linear unit, motor, gear box and limit switch as IntData, together with the
 * control bits, the system maximum speed and the current product data.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models
{
    public class BasicConfiguration
    {
        public IntData SelectedLinearUnit { get; set; }

        public IntData SelectedMotor { get; set; }

        public IntData SelectedGearBox { get; set; }

        public IntData SelectedLimitSwitch { get; set; }

        public UIntData ControlBits { get; set; }

        public DoubleData MaximumSpeedSystem { get; set; }

        public ProductData CurrentProductData { get; set; }
    }
}
