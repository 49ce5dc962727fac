/*
 * Holds one text value whose changes go through SetValue; ToString returns that value, null
 * included.
 */
namespace item.FenriVo.Models.DataObjects
{
    public class StringData : DataObject
    {
        private string _value;

        public string Value
        {
            get { return _value; }
            set { SetValue(ref _value, value, nameof(Value)); }
        }

        public override string ToString() => Value;
    }
}
