// Stands in for the controller device: a plain controller that keeps the object values written to it.
using System.Collections.Generic;

namespace item.ControllerCore
{
    public class ControllerCore : IControllerCore
    {
        private readonly Dictionary<ComObjectType, ComObjectValue> _objects = new Dictionary<ComObjectType, ComObjectValue>();
        private readonly Dictionary<(ComObjectType, int), ComObjectValue> _indexed = new Dictionary<(ComObjectType, int), ComObjectValue>();

        public event ComObjectChangedHandler ComObjectChanged;

        /// <summary>
        /// The errors and warnings the controller has logged.
        /// </summary>
        public ErrorDump Errors { get; } = new ErrorDump();

        public string Name { get; set; } = "";

        public ComObjectValue GetComObjectValue(ComObjectType objectId)
        {
            lock (_objects)
            {
                return _objects.TryGetValue(objectId, out var value) ? value : new ComObjectValue(objectId, 0);
            }
        }

        public T GetComObjectValue<T>(ComObjectType objectId) => GetComObjectValue(objectId).GetValue<T>();

        /// <summary>
        /// Selects the index and reports the element it holds, as a change of the object.
        /// </summary>
        public ComObjectValue GetComObjectValue(ComObjectType indexId, int index, ComObjectType objectId)
        {
            ComObjectValue value;
            lock (_objects)
            {
                _objects[indexId] = new ComObjectValue(indexId, (uint)index);
                value = _indexed.TryGetValue((objectId, index), out var element) ? element : new ComObjectValue(objectId, 0);
            }
            ComObjectChanged?.Invoke(this, value);
            return value;
        }

        public void WriteComObject(ComObjectType objectId, object value)
        {
            lock (_objects)
            {
                _objects[objectId] = new ComObjectValue(objectId, value);
            }
            ComObjectChanged?.Invoke(this, GetComObjectValue(objectId));
        }

        public void WriteComObject(ComObjectType indexId, int index, ComObjectType objectId, object value)
        {
            lock (_objects)
            {
                _objects[indexId] = new ComObjectValue(indexId, (uint)index);
                _indexed[(objectId, index)] = new ComObjectValue(objectId, value);
            }
            ComObjectChanged?.Invoke(this, new ComObjectValue(objectId, value));
        }

        public ErrorDump ReadErrorBuffer()
        {
            var dump = new ErrorDump();
            lock (Errors)
            {
                dump.Errors.AddRange(Errors.Errors);
                dump.Warnings.AddRange(Errors.Warnings);
            }
            return dump;
        }

        public void ClearErrors()
        {
            lock (Errors)
            {
                Errors.Errors.Clear();
            }
        }
    }
}
