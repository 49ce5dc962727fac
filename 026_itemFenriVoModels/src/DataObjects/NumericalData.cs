using System;

namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// A number with the limits the controller reports and the tighter limits the front end sets;
    /// VolatileValue holds an edit that ApplyVolatileValue makes the value.
    /// </summary>
    public class NumericalData<T> : DataObject where T : struct, IComparable, IFormattable, IConvertible, IComparable<T>, IEquatable<T>
    {
        private T _value;
        private T _volatileValue;

        public T Value
        {
            get { return _value; }
            set { SetValue(ref _value, value, nameof(Value)); }
        }

        public T VolatileValue
        {
            get { return _volatileValue; }
            set
            {
                _volatileValue = value;
                OnPropertyChanged(nameof(VolatileValue));
            }
        }

        /// <summary>
        /// The physical unit the value is given in (e.g. "mm", "A"); empty for none.
        /// </summary>
        public string Unit { get; set; } = "";

        public T? ControllerMinimum { get; protected set; }

        public T? ControllerMaximum { get; protected set; }

        public T? FrontendMinimum { get; protected set; }

        public T? FrontendMaximum { get; protected set; }

        /// <summary>
        /// The tighter of the controller's and the front end's lower limit.
        /// </summary>
        public T? Minimum => Tighter(ControllerMinimum, FrontendMinimum, 1);

        public T? Maximum => Tighter(ControllerMaximum, FrontendMaximum, -1);

        public void ApplyVolatileValue()
        {
            Value = VolatileValue;
        }

        private static T? Tighter(T? controller, T? frontend, int sign)
        {
            if (controller == null) return frontend;
            if (frontend == null) return controller;
            return controller.Value.CompareTo(frontend.Value) * sign >= 0 ? controller : frontend;
        }

        public override string ToString() => Value.ToString();
    }
}
