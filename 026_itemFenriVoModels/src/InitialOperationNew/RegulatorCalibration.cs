using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.InitialOperationNew
{
    /// <summary>
    /// Travel-range and motor calibration runs: their movement status, the motor identification status and the usable distance found.
    /// </summary>
    public class RegulatorCalibration
    {
        public IntData MovementStatus { get; set; }

        public IntData IdentMOKStatus { get; set; }

        public UIntData StatusWord { get; set; }

        public DoubleData UsableDistance { get; set; }

        public ProductData ProductData { get; set; }
    }
}
