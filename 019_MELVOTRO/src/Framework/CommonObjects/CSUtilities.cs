using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.framework.commonObjects
{
    /// <summary>
    /// Conversions the automation engines need on data that arrives as plain object arrays.
    /// </summary>
    public class CSUtilities
    {
        /// <summary>
        /// Keeps the ASObject elements of the array, in order; null gives null.
        /// </summary>
        public List<ASObject> convertObjectArrayToASObjectArray(object[] value)
        {
            if (value == null) return null;
            List<ASObject> list = new List<ASObject>();
            foreach (object o in value)
            {
                if (o is ASObject) list.Add((ASObject)o);
            }
            return list;
        }
    }
}
