// Stands in for com.TheSilentGroup.Fluorine.ASObject (Fluorine AMF remoting): an ActionScript object as a Hashtable.
using System.Collections;

namespace com.TheSilentGroup.Fluorine
{
    public class ASObject : Hashtable
    {
        public ASObject() { }

        public ASObject(string typeName) { TypeName = typeName; }

        public ASObject(IDictionary values) : base(values) { }

        /// <summary>ActionScript class alias of the object; null for an anonymous object.</summary>
        public string TypeName { get; set; }
    }
}
