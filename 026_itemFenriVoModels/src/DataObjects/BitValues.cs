using System;

namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// The bits of an integer value: reading gives one bit, writing one bit sets the value with
    /// only that bit changed.
    /// </summary>
    public class BitValues
    {
        private readonly Func<ulong> _get;
        private readonly Action<ulong> _set;

        public BitValues(Func<ulong> get, Action<ulong> set)
        {
            _get = get;
            _set = set;
        }

        public bool this[int bit]
        {
            get { return ((_get() >> bit) & 1) != 0; }
            set { _set(value ? _get() | (1UL << bit) : _get() & ~(1UL << bit)); }
        }
    }
}
