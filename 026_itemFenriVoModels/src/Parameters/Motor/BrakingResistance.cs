/*
 * Holds a single setting, the external braking resistance, as an IntData object.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Motor
{
    public class BrakingResistance
    {
        public IntData ExternalBrakingResistance { get; set; }
    }
}
