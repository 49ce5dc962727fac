/*
 * Maps an integer controller object to a value with display translations. It only takes values in,
 * through ReadValues.
 */
using System.Collections.Generic;
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class EnumWrapper : EnumData, IDataWrapper
    {
        internal new ComObjectType ObjectId { get; private set; }

        ComObjectType IDataWrapper.ObjectId => ObjectId;

        internal EnumWrapper(ComObjectType objectId, IDictionary<int, string> translations) : base(translations) => ObjectId = objectId;

        void IDataWrapper.ReadValues(ComObjectValue source)
        {
            // Objects typed int are read as int, and any other variable type is read as uint and
            // then cast to int.
            if (source.VariableType == typeof(int))
                Value = source.GetValue<int>();
            else
                Value = (int) source.GetValue<uint>();
        }
        
        void IDataWrapper.WriteChanges(IControllerCore objectService)
        {
        }
    }
}
