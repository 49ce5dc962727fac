using System;
using System.Collections.Generic;

namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// Values of one controller object by index; user edits are kept in Changes until they are
    /// written, values read from the controller come in through RefreshValue.
    /// </summary>
    public abstract class ArrayData<T> : DataObject where T : struct, IComparable, IFormattable, IConvertible, IComparable<T>, IEquatable<T>
    {
        private readonly Dictionary<int, T> _values = new Dictionary<int, T>();

        protected ArrayData(NumericalData<T> value)
        {
            Element = value;
            Values = new ArrayValues(this);
        }

        /// <summary>
        /// The single value object the array is read and written through.
        /// </summary>
        public NumericalData<T> Element { get; private set; }

        public ArrayValues Values { get; private set; }

        public IDictionary<int, T> Changes { get; } = new Dictionary<int, T>();

        protected void RefreshValue(int index, T value)
        {
            lock (Changes)
            {
                _values[index] = value;
            }
            OnPropertyChanged(nameof(Values));
        }

        public class ArrayValues
        {
            private readonly ArrayData<T> _owner;

            internal ArrayValues(ArrayData<T> owner)
            {
                _owner = owner;
            }

            public T this[int index]
            {
                get
                {
                    lock (_owner.Changes)
                    {
                        return _owner._values.TryGetValue(index, out var value) ? value : default(T);
                    }
                }
                set
                {
                    lock (_owner.Changes)
                    {
                        _owner._values[index] = value;
                        _owner.Changes[index] = value;
                        _owner.HasChanged = true;
                    }
                    _owner.OnPropertyChanged(nameof(Values));
                }
            }
        }
    }
}
