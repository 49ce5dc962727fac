using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models
{
    /// <summary>
    /// What the main window shows of the controller: connection, status and lock words, enable type, movement and whether valid data is loaded.
    /// </summary>
    public class StatusModel
    {
        public IntData ConnectionStatus { get; set; }

        public BoolData HasValidData { get; set; }

        public UIntData StatusWord { get; set; }

        public UIntData ControllerLockStatus { get; set; }

        public UIntData ClearanceTypeSelector { get; set; }

        public UIntData DigitalInputs { get; set; }

        public IntData Movement { get; set; }

        public IntData MovementStatus { get; set; }

        public ProductData ProductData { get; set; }
    }
}
