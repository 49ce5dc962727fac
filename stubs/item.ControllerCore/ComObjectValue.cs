// Stands in for item.ControllerCore.ComObjectValue: one controller object's value and limits.
using System;

namespace item.ControllerCore
{
    public class ComObjectValue
    {
        public ComObjectValue(ComObjectType id, object value)
        {
            ID = id;
            Value = value;
            VariableType = value?.GetType() ?? typeof(object);
        }

        public ComObjectType ID { get; private set; }

        public object Value { get; set; }

        public Type VariableType { get; set; }

        public double MinValue { get; set; } = double.MinValue;

        public double MaxValue { get; set; } = double.MaxValue;

        public long iMinValue { get; set; } = int.MinValue;

        public long iMaxValue { get; set; } = int.MaxValue;

        public T GetValue<T>() => (T)Convert.ChangeType(Value, typeof(T));
    }
}
