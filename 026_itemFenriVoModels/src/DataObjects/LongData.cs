namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// A 64-bit value made of a high and a low 32-bit word.
    /// </summary>
    public class LongData : DataObject
    {
        private long _value;

        public LongData(IntData high, IntData low)
        {
            High = high;
            Low = low;
        }

        public IntData High { get; private set; }

        public IntData Low { get; private set; }

        public long Value
        {
            get { return _value; }
            protected set
            {
                _value = value;
                OnPropertyChanged(nameof(Value));
            }
        }
    }
}
