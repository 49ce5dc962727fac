using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models
{
    /// <summary>
    /// The selected components (catalogue numbers, 0 for none) and the products applied to the controller.
    /// </summary>
    public class ComponentSelection
    {
        public IntData SelectedLinearUnit { get; set; }

        public IntData SelectedMotor { get; set; }

        public IntData SelectedGearBox { get; set; }

        public IntData SelectedLimitSwitch { get; set; }

        public IntData AxisApplicationType { get; set; }

        public IntData FsmType { get; set; }

        public IntData TechModule { get; set; }

        public BoolData ProdnosNotSaved { get; set; }

        public ProductData CurrentProductData { get; set; }

        public ProductData ProductData { get; set; }
    }
}
