/*
 * A bool DataObject; assigning an equal value changes nothing and raises no event.
 */
namespace item.FenriVo.Models.DataObjects
{
    public class BoolData : DataObject
    {
        private bool _value;

        public bool Value
        {
            get { return _value; }
            set { SetValue(ref _value, value, nameof(Value)); }
        }
    }
}
