/*
 * Pairs the product data with a single IntData entry that reports whether power factor control is
 * active.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Motor
{
    public class PowerFactorControl
    {
        public ProductData ProductData { get; set; }
        public IntData IsPfcActive { get; set; }
    }
}
