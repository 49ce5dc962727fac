/*
 * Pairs the unlock selector word with the drive's product data; both start null.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.InitialOperationNew
{
    public class ControllerEnableSettings
    {
        public UIntData UnlockSelector { get; set; }

        public ProductData ProductData { get; set; }
    }
}
