/*
 * Gathers the reference run settings, which are the method, trigger, limit switch, configuration
 * word and I/O pin, along with the product data; each starts null.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.InitialOperationNew
{
    public class ReferenceDriveSettings
    {
        public IntData ReferenceMethod { get; set; }

        public IntData ReferenceTrigger { get; set; }

        public IntData CurrentLimitSwitch { get; set; }

        public UIntData ConfigWord224 { get; set; }

        public IntData IOPinUsed { get; set; }

        public ProductData ProductData { get; set; }
    }
}
