namespace item.FenriVo.Models.DataObjects
{
    public class IntData : NumericalData<int>
    {
        public IntData()
        {
            Values = new BitValues(() => (uint)Value, value => Value = (int)(uint)value);
            PropertyChanged += (sender, e) =>
            {
                if (e.PropertyName == nameof(Value))
                    OnPropertyChanged(nameof(Values));
            };
        }

        /// <summary>
        /// The bits of the value (bit 0 the lowest); a change of the value is also one of Values.
        /// </summary>
        public BitValues Values { get; private set; }
    }
}
