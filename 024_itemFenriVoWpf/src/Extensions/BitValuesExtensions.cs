using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Wpf
{
    public static class BitValuesExtensions
    {
        /// <summary>
        /// The 32 bits as one number, bit 0 the lowest.
        /// </summary>
        public static int GetBitmask(this BitValues values)
        {
            int mask = 0;
            for (int bit = 0; bit < 32; bit++)
            {
                if (values[bit])
                    mask |= 1 << bit;
            }
            return mask;
        }
    }
}
