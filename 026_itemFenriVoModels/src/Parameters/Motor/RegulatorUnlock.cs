/*
 * Pairs the product data with an unsigned UnlockSelector value.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Motor
{
    public class RegulatorUnlock
    {
        public UIntData UnlockSelector { get; set; }
        public ProductData ProductData { get; set; }
    }
}
