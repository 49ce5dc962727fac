/*
 * Combines two integer objects, a high and a low 32-bit half, into one 64-bit Value, and
 * recomputes it whenever either half reports a Value change.
 */
using System.ComponentModel;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class LongWrapper : LongData
    {
        public LongWrapper(IntData high, IntData low) : base(high, low)
        {
            high.PropertyChanged += SourcePropertyChanged;
            low.PropertyChanged += SourcePropertyChanged;
        }

        private void SourcePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only notifications for a property named Value trigger the recompute; other property
            // changes of either half are ignored.
            if (e.PropertyName == nameof(Value))
            {
                // The low word is zero-extended before adding, so high 1 with low -1 gives
                // 8589934591, not 4294967295.
                var highValue = (long)High.Value << 32;
                long lowValue = (uint)Low.Value;
                Value = highValue + lowValue;
            }
        }
    }
}
