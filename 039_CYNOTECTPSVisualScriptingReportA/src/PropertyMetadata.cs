/*
 * Looks up display metadata for a report property by matching its declaring type and name against
 * a list deserialized from an embedded XML resource. The list is loaded lazily on the first
 * eligible lookup and kept in a static field for later calls; XmlUtils does the deserialization.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack {

    /// <summary>
    /// Metadata for one of the selectable report items (properties). Items are read
    /// from the PropertyMetadata.xml embedded resource.
    /// </summary>
    public class PropertyMetadata {
        public  string ClassName      { get; set; }
        public  string PropertyName   { get; set; }

        public  string PropertyType   { get; set; }
        
        public  PropertyUnit PropertyUnit { get; set; }
        public  bool RequiresPlan     { get; set; }
        public  bool RequiresImage    { get; set; }
        public  bool RequiresBeam { get; set; }
        public  int Precision         { get; set; }

        /// <summary>
        /// Returns null at once for property types other than double, float and VVector, before
        /// touching the resource; otherwise returns the first entry whose ClassName equals the
        /// declaring type's full name and whose PropertyName equals the property name, or null.
        /// </summary>
        public static PropertyMetadata FindFromPropertyList (PropertyInfoEx pinfo) {
            var t = pinfo.PropertyType;
            if (t != typeof(double) && t != typeof(float) && t!= typeof(VVector))
                return null;

            // Read the embedded properties resource file.
            if (sm_propertyMetadas == null) {
                using (var resFile = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("CYNOTEC.TPS.VisualScripting.ReportActionPack.PropertyMetadata.xml"))
                    sm_propertyMetadas = XmlUtils.ReadFromXmlStream<PropertyMetadata[]>(resFile);
            }

            for (int i = 0; i < sm_propertyMetadas.Length; i++) {
                var pm = sm_propertyMetadas[i];
                Type cl = pinfo.PropertyInfo.DeclaringType;
                if (cl.FullName == pm.ClassName && pinfo.Name  == pm.PropertyName) 
                    return pm;
            }

            return null;
        }

        /// <summary>
        /// Cache shared across all lookups; null until the first eligible lookup fills it.
        /// </summary>
        static PropertyMetadata[] sm_propertyMetadas;
    }

    /// <summary>
    /// Helper class for reading XML streams.
    /// </summary>
    public static class XmlUtils {
        /// <summary>
        /// Deserializes the whole stream as T with XmlSerializer and casts the result; the reader
        /// is disposed, but closing the stream stays with the caller.
        /// </summary>
        public static T ReadFromXmlStream<T>(Stream stream) {
            T data = default(T);
            using (var reader = XmlReader.Create(stream)) {
                var serializer = new XmlSerializer(typeof(T));
                var obj = serializer.Deserialize(reader);
                data = (T)obj;
            }
            return data;
        }

    }
}
