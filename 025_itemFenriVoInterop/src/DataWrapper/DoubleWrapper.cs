/*
 * Holds one double controller object. ReadValues copies the value and the controller limits from a
 * ComObjectValue, and WriteChanges sends the current Value back under the same id.
 */
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class DoubleWrapper : DoubleData, IDataWrapper
    {
        internal new ComObjectType ObjectId { get; private set; }

        ComObjectType IDataWrapper.ObjectId => ObjectId;

        internal DoubleWrapper(ComObjectType objectId) => ObjectId = objectId;

        void IDataWrapper.WriteChanges(IControllerCore objectService) => objectService.WriteComObject(ObjectId, Value);

        void IDataWrapper.ReadValues(ComObjectValue source)
        {
            // IsRefreshing is true only while the read values are assigned, and HasChanged is
            // cleared at the end, so a freshly loaded value is not left marked as a change.
            IsRefreshing = true;
            
            Value = source.GetValue<double>();
            VolatileValue = Value;
            ControllerMinimum = source.MinValue;
            ControllerMaximum = source.MaxValue;

            HasChanged = false;
            IsRefreshing = false;
        }

        /// <summary>
        /// Frontend limits are set separately from the controller limits, which ReadValues replaces
        /// on every read.
        /// </summary>
        internal void SetFrontendMinimum(double? minimum) => FrontendMinimum = minimum;

        internal void SetFrontendMaximum(double? maximum) => FrontendMaximum = maximum;
    }
}
