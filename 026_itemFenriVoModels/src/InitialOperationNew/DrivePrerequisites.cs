using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.InitialOperationNew
{
    /// <summary>
    /// The inputs the drive checks before it may move: lock and status words, safety module (FSM) type, status and inputs, digital inputs.
    /// </summary>
    public class DrivePrerequisites
    {
        public UIntData StatusWord { get; set; }

        public UIntData ControllerLockStatus { get; set; }

        public UIntData DigitalInputs { get; set; }

        public IntData FsmType { get; set; }

        public UIntData FsmStatus { get; set; }

        public UIntData FsmInputs { get; set; }

        public ProductData ProductData { get; set; }
    }
}
