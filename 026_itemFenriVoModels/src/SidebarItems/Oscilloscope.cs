/*
 * The signals an oscilloscope view can show: target and actual rotation, torque and position,
 * contouring error, digital inputs and three analog inputs. It also holds the nominal current, the
 * upper position limit and the product data. Each is a data object reference that stays null until
 * assigned.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.SidebarItems
{
    public class Oscilloscope
    {
        public DoubleData TargetRotation { get; set; }

        public DoubleData CurrentRotation { get; set; }

        public DoubleData TargetTorque { get; set; }

        public DoubleData CurrentTorque { get; set; }

        public DoubleData TargetPosition { get; set; }

        public DoubleData CurrentPosition { get; set; }

        public DoubleData ContouringError { get; set; }

        public UIntData DigitalInputs { get; set; }

        public DoubleData AnalogIn0 { get; set; }

        public DoubleData AnalogIn1 { get; set; }

        public DoubleData AnalogIn2 { get; set; }

        public DoubleData NominalCurrent { get; set; }

        public DoubleData PositionAreaMaximum { get; set; }

        public ProductData ProductData { get; set; }
    }
}
