/*
 * Reads a value from an object by following a stored chain of reflected properties and fields,
 * then turns the result into display text plus a unit string. Two static dictionaries, filled
 * lazily and shared by all instances, cache which members are reachable from a root type and from
 * each member, with First()/Last() entries for ControlPoint collections. GetAvailableProperties
 * filters these lists for selection, and DeserializePathFromStringFormat resolves name tokens
 * against them. GetFormattedValue walks the path and records the plan, image and beam it passes
 * through, and FormatValue uses that context, unit metadata and treatment-unit precision.
 * RootTypeName and Properties let a path round-trip as a type name plus member names.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    [Serializable]
    public class PropertyPath
    {
        /// <summary>
        /// Fallback decimal places: MU values use 1 when the treatment unit's MU limit gives no
        /// precision, and operating-limit angles use 2 when the limit has no Precision.
        /// </summary>
        private const int
            m_defaultMUPrecision = 1,
            m_defaultOperatingLimitPrecision = 2;
        private const string MsVectorUnit = "mm";
        /// <summary>
        /// The three parent fields are context rebuilt on every GetFormattedValue call and are not
        /// serialized. Formatting of vectors, jaws, meterset values and angles reads them.
        /// </summary>
        [NonSerialized]
        private PlanSetup m_parentPlan = null;
        [NonSerialized]
        private Image m_parentImage = null;
        [NonSerialized]
        private Beam m_parentBeam = null;
        /// <summary>
        /// Defaults to object so that a parameterless instance still has a key for the root-type
        /// dictionary.
        /// </summary>
        private Type m_rootType = typeof(object);
        /// <summary>
        /// Ordered steps from the root type downward. The element at index i is resolved against
        /// the child list of the element at index i - 1.
        /// </summary>
        private List<PropertyInfoEx> m_path = new List<PropertyInfoEx>();
        /// <summary>
        /// Leaves the root type as object and the path empty. RootTypeName and then Properties must
        /// be assigned to give the instance a real path.
        /// </summary>
        public PropertyPath()
        {

        }
        /// <summary>
        /// Registers the root type's members and two levels of their children in the static caches,
        /// so GetAvailableProperties(Type) can list them. The path stays empty.
        /// </summary>
        public PropertyPath(Type rootType)
        {
            this.m_rootType = rootType;
            this.InitPropertyDictionaryForRootType();
        }
        /// <summary>
        /// Splits a dot-separated path such as "A.B.C" into tokens and resolves them in order,
        /// stopping at the first name that does not match.
        /// </summary>
        public PropertyPath(Type rootType, string propertyInfoString)
        {
            this.m_rootType = rootType;
            this.DeserializePathFromStringFormat(propertyInfoString.Split('.'));
        }
        /// <summary>
        /// Takes the given steps as they are. It neither resolves names nor registers the root type
        /// in the caches.
        /// </summary>
        public PropertyPath(Type rootType, IEnumerable<PropertyInfoEx> propertyInfos)
        {
            this.m_rootType = rootType;
            this.m_path = propertyInfos.ToList<PropertyInfoEx>();
        }
        public PropertyPath(Type rootType, IEnumerable<string> stringPath)
        {
            this.m_rootType = rootType;
            this.DeserializePathFromStringFormat(stringPath);
        }
        /// <summary>
        /// Setting a plan also replaces the image with the plan's structure-set image, or null when
        /// there is no structure set. A later Image or StructureSet step can override it again.
        /// </summary>
        private void SetParentPlan(PlanSetup ps)
        {
            this.m_parentPlan = ps;
            this.SetParentImage(ps.StructureSet != null ? ps.StructureSet.Image : null);
        }
        private void SetParentImage(Image image)
        {
            this.m_parentImage = image;
        }

        /// <summary>
        /// A beam sets all three contexts: the beam, its plan, and through the plan the image.
        /// </summary>
        private void SetParentBeam(Beam beam)
        {
            this.m_parentBeam = beam;
            this.SetParentPlan(beam.Plan);
        }

        /// <summary>
        /// Returns an empty FormattedValue for an empty path, for a null anywhere along the walk,
        /// or for an unknown AdditionalOperation. Otherwise it formats the final value using the
        /// last real member step.
        /// </summary>
        public PropertyPath.FormattedValue GetFormattedValue(object rootObject)
        {
            if (!this.m_path.Any<PropertyInfoEx>())
            {
                return new PropertyPath.FormattedValue(string.Empty);
            }
            // Context is cleared first so that nothing from an earlier call on another root object
            // leaks into this one.
            object value = rootObject;
            this.m_parentPlan = null;
            this.m_parentImage = null;
            this.m_parentBeam = null;
            PropertyInfoEx propertyInfoEx = null;
            // Context is taken from the object before its member is read, so a value read from a
            // beam's member still sees that beam. For example, a ControlPoint step sets its Beam,
            // which in turn sets that beam's Plan and the plan's image.
            foreach (PropertyInfoEx current in this.m_path)
            {
                if (value == null)
                {
                    return new PropertyPath.FormattedValue(string.Empty);
                }
                if (value is PlanSetup)
                    this.SetParentPlan(value as PlanSetup);
                if (value is Image)
                    this.SetParentImage(value as Image);
                if (value is StructureSet)
                    this.SetParentImage((value as StructureSet).Image);
                if (value is Beam)
                    this.SetParentBeam(value as Beam);
                if (value is ControlPoint)
                    this.SetParentBeam((value as ControlPoint).Beam);
                // First() and Last() entries pick an element from the current collection and do
                // not change propertyInfoEx. When a path ends in First(), the formatting metadata
                // comes from the collection member itself.
                if (current.AdditionalOperation != null)
                {
                    if (current.AdditionalOperation == "First()")
                    {
                        value = (value as System.Collections.IEnumerable).Cast<object>().FirstOrDefault<object>();
                        continue;
                    }
                    if (current.AdditionalOperation == "Last()")
                    {
                        value = (value as System.Collections.IEnumerable).Cast<object>().LastOrDefault<object>();
                        continue;
                    }
                    // Only First() and Last() are understood; any other operation text gives an
                    // empty result.
                    return new PropertyPath.FormattedValue(string.Empty);
                }
                else
                {
                    value = current.GetValue(value);
                    propertyInfoEx = current;
                }
            }
            return this.FormatValue(propertyInfoEx, value);
        }
        /// <summary>
        /// Converts each component separately, e.g. (10, -25, 3) mm becomes (1, -2.5, 0.3) cm.
        /// </summary>
        private static VVector MMtoCM(VVector v)
        {
            return new VVector(PropertyPath.MMtoCM(v.x), PropertyPath.MMtoCM(v.y), PropertyPath.MMtoCM(v.z));
        }
        private static double MMtoCM(double v)
        {
            return v * 0.1;
        }

        /// <summary>
        /// Produces text only when metadata exists with a needed unit, the required plan, image or
        /// beam are present, and an image is known. The DICOM point goes through the image's user
        /// transform with the plan, then to cm at 2 decimals: a user-space x of 123.456 mm becomes
        /// 12.3456 cm, shown as "12.35".
        /// </summary>
        private PropertyPath.FormattedValue FormatVVector(VVector v, PropertyInfoEx pinfo)
        {
            PropertyMetadata propertyMetadata = PropertyMetadata.FindFromPropertyList(pinfo);
            double roundingPrecision = 1.0;
            VVector vVector = v;
            if (propertyMetadata == null)
            {
                return new PropertyPath.FormattedValue(string.Empty);
            }
            if (propertyMetadata.PropertyUnit == PropertyUnit.NonNeeded)
            {
                return new PropertyPath.FormattedValue(string.Empty);
            }
            // Requirements from the metadata are checked against the context that
            // GetFormattedValue recorded; any missing parent gives an empty value rather than an
            // unconverted number.
            if (propertyMetadata.RequiresPlan && this.m_parentPlan == null || (propertyMetadata.RequiresImage && this.m_parentImage == null || propertyMetadata.RequiresBeam && this.m_parentBeam == null))
            {
                return new PropertyPath.FormattedValue(string.Empty);
            }
            if (this.m_parentImage != null)
            {
                vVector = PropertyPath.MMtoCM(this.m_parentImage.DicomToUser(v, this.m_parentPlan));
                roundingPrecision = 2.0;
                string x = PropertyPath.GetRounded(vVector.x, roundingPrecision);
                string y = PropertyPath.GetRounded(vVector.y, roundingPrecision);
                string z = PropertyPath.GetRounded(vVector.z, roundingPrecision);
                return new PropertyPath.FormattedValue("x: " + x + " y: " + y + " z: " + z, "cm");
            }
            return new PropertyPath.FormattedValue(string.Empty);
        }
        /// <summary>
        /// Only members whose name contains "JawPositions" are formatted, and only with a beam,
        /// which renders the rectangle itself. Other rectangles give an empty value.
        /// </summary>
        private static PropertyPath.FormattedValue FormatVRect(VRect<double> v, Beam beam, PropertyInfoEx pinfo)
        {
            if (beam != null && pinfo.Name.Contains("JawPositions"))
            {
                return new PropertyPath.FormattedValue(beam.JawPositionsToUserString(v), "cm");
            }
            return new PropertyPath.FormattedValue(string.Empty);
        }
        /// <summary>
        /// Tests the runtime type in a fixed order, and the order matters. Meterset, vector,
        /// rectangle and leaf arrays are handled first, then API objects by Id, then collections,
        /// then double or float through the metadata rules. Anything else uses ToString with no
        /// unit.
        /// </summary>
        private PropertyPath.FormattedValue FormatValue(PropertyInfoEx pinfo, object value)
        {
            if (value == null)
            {
                return new PropertyPath.FormattedValue(string.Empty);
            }
            Type type = value.GetType();
            // Decimal places come from the parent beam's treatment-unit MU limit when it has a
            // Precision, otherwise 1. For example, 123.456 with precision 1 gives "123.5" followed
            // by the meterset unit, which is also returned as Unit.
            if (type == typeof(MetersetValue))
            {
                MetersetValue ms = (MetersetValue)value;
                int roundPlaces = m_defaultMUPrecision;
                if (this.m_parentBeam.TreatmentUnit.OperatingLimits.MU != null && this.m_parentBeam.TreatmentUnit.OperatingLimits.MU.Precision.HasValue)
                {
                    roundPlaces = this.m_parentBeam.TreatmentUnit.OperatingLimits.MU.Precision.Value;
                }
                return new PropertyPath.FormattedValue(GetRounded(ms.Value, roundPlaces) + " " + ms.Unit, ms.Unit.ToString());
            }
            if (type == typeof(VVector))
            {
                return this.FormatVVector((VVector)value, pinfo);
            }
            if (type == typeof(VRect<double>))
            {
                return PropertyPath.FormatVRect((VRect<double>)value, this.m_parentBeam, pinfo);
            }
            // Leaf arrays are read as two rows, one per bank, with one column per leaf pair.
            // Leaves are numbered from 1 and each pair is on its own line, e.g. array[0,0] = -10
            // and array[1,0] = 10 give "1:[-10 10] ". Values stay in mm.
            if (type == typeof(float[,]))
            {
                if (pinfo.Name.Contains("LeafPositions"))
                {
                    float[,] array = (float[,])value;
                    StringBuilder stringBuilder = new StringBuilder();
                    for (int i = 0; i <= array.GetUpperBound(1); i++)
                    {
                        stringBuilder.AppendFormat("{0}:[{1} {2}] ", i + 1, array[0, i], array[1, i]).AppendLine();
                    }
                    return new PropertyPath.FormattedValue(stringBuilder.ToString(), "mm");
                }
                return new PropertyPath.FormattedValue(string.Empty);
            }
            // Any API object is shown only by its Id, which also applies to a path that stops at
            // an object rather than a scalar.
            if (typeof(ApiDataObject).IsAssignableFrom(type))
            {
                ApiDataObject apiDataObject = value as ApiDataObject;
                return new PropertyPath.FormattedValue((apiDataObject != null) ? apiDataObject.Id : string.Empty);
            }
            // string is excluded because it is enumerable over characters and must fall through to
            // ToString.
            if (type != typeof(string) && typeof(IEnumerable).IsAssignableFrom(type))
            {
                return this.FormatIEnumerable(pinfo, value as IEnumerable);
            }
            // float is widened to double so that both go through one metadata-driven path.
            if (type == typeof(double) || type == typeof(float))
            {
                return this.FormatDoubleOrFloat(pinfo, Convert.ToDouble(value));
            }
            return new PropertyPath.FormattedValue(value.ToString());
        }
        /// <summary>
        /// Joins API objects by Id with trailing spaces and strings with trailing newlines,
        /// skipping elements of any other kind. An empty collection gives an empty Value.
        /// </summary>
        private PropertyPath.FormattedValue FormatIEnumerable(PropertyInfoEx pinfo, IEnumerable ienumerable)
        {
            if (ienumerable == null)
            {
                return new PropertyPath.FormattedValue(string.Empty);
            }
            StringBuilder stringBuilder = new StringBuilder();
            foreach (object current in ienumerable)
            {
                if (current is ApiDataObject)
                {
                    stringBuilder.Append((current as ApiDataObject).Id + " ");
                }
                else
                {
                    if (current is string)
                    {
                        stringBuilder.Append((current as string) + "\n");
                    }
                }
            }
            return new PropertyPath.FormattedValue(stringBuilder.ToString());
        }
        /// <summary>
        /// Uses a fixed-point format whose decimals come from the limit's Precision, or 2 when it
        /// is null, and takes the unit from the limit. For example, 359.96 with precision 1 gives
        /// "360.0". Without a limit, the raw text is returned with unit "?".
        /// </summary>
        private PropertyPath.FormattedValue FormatOperatingLimitValue(double value, TreatmentUnitOperatingLimit limit)
        {
            if (limit != null)
            {
                string format = "F" + ((limit.Precision != null) ? limit.Precision.Value : m_defaultOperatingLimitPrecision);
                return new PropertyPath.FormattedValue(value.ToString(format), limit.UnitString);
            }
            return new PropertyPath.FormattedValue(value.ToString(), "?");
        }
        private PropertyPath.FormattedValue FormatDoubleOrFloat(PropertyInfoEx pinfo, double value)
        {
            // Doubles declared in CYNOTEC.TPS types must have metadata with a real unit to be shown.
            // Doubles from other types fall back to raw text with unit "?".
            bool declaredInTps = (pinfo.PropertyInfo as MemberInfo).DeclaringType.Namespace.Contains("CYNOTEC.TPS");
            // Metadata is looked up by member, and the same lookup decides in Filter whether a
            // member is offered at all.
            PropertyMetadata propertyMetadata = PropertyMetadata.FindFromPropertyList(pinfo);
            if (propertyMetadata == null)
            {
                if (declaredInTps)
                {
                    return new PropertyPath.FormattedValue(string.Empty);
                }
                return new PropertyPath.FormattedValue(value.ToString(), "?");
            }
            else
            {
                // A TPS member marked as needing no unit is hidden, just like one with no
                // metadata.
                if (declaredInTps && propertyMetadata.PropertyUnit == PropertyUnit.NonNeeded)
                {
                    return new PropertyPath.FormattedValue(string.Empty);
                }
                if (propertyMetadata.RequiresPlan && this.m_parentPlan == null || (propertyMetadata.RequiresImage && this.m_parentImage == null || propertyMetadata.RequiresBeam && this.m_parentBeam == null))
                {
                    return new PropertyPath.FormattedValue(string.Empty);
                }
                // Angle names are matched by substring before any unit handling. They use the
                // parent beam to convert to the user's angle scale, and the treatment unit's
                // matching limit for decimals and unit.
                if (pinfo.Name.Contains("CollimatorAngle"))
                {
                    return this.FormatOperatingLimitValue(this.m_parentBeam.CollimatorAngleToUser(value), this.m_parentBeam.TreatmentUnit.OperatingLimits.CollimatorAngle);
                }
                if (pinfo.Name.Contains("GantryAngle"))
                {
                    return this.FormatOperatingLimitValue(this.m_parentBeam.GantryAngleToUser(value), this.m_parentBeam.TreatmentUnit.OperatingLimits.GantryAngle);
                }
                if (pinfo.Name.Contains("PatientSupportAngle"))
                {
                    return this.FormatOperatingLimitValue(this.m_parentBeam.PatientSupportAngleToUser(value), this.m_parentBeam.TreatmentUnit.OperatingLimits.PatientSupportAngle);
                }
                // Millimetre values are always shown in cm at the metadata precision, e.g. 12.345
                // mm at precision 2 gives "1.23"; this early return means the Mm case below is
                // never reached.
                if (propertyMetadata.PropertyUnit == PropertyUnit.Mm)
                {
                    return new PropertyPath.FormattedValue(GetRounded(PropertyPath.MMtoCM(value), propertyMetadata.Precision), "cm");
                }
                // Chooses the unit text. Factor has none, and Percentage scales a fraction, so
                // 0.953 at precision 1 gives "95.3" with "%", while Percentage100 is already in
                // percent. Unit values not listed throw.
                string uniString = "?";
                switch (propertyMetadata.PropertyUnit)
                {
                    case PropertyUnit.Unknown:
                        uniString = "?";
                        break;
                    case PropertyUnit.Mm:
                        throw new ApplicationException("Internal error: unexpected PropertyUnit.Mm");
                    case PropertyUnit.Factor:
                        uniString = string.Empty;
                        break;
                    case PropertyUnit.Percentage:
                        uniString = "%";
                        value *= 100;
                        break;
                    case PropertyUnit.Percentage100:
                        uniString = "%";
                        break;
                    case PropertyUnit.Degree:
                        uniString = "deg";
                        break;
                    case PropertyUnit.Cm3:
                        uniString = "cm3";
                        break;
                    case PropertyUnit.Seconds:
                        uniString = "sec";
                        break;
                    case PropertyUnit.Megavolts:
                        uniString = "MeV";
                        break;
                    case PropertyUnit.AirKermaStrength:
                        uniString = "cGy*cm^2/h";
                        break;
                    default:
                        throw new ApplicationException("Internal error: unexpected PropertyUnit value");
                }
                return new PropertyPath.FormattedValue(GetRounded(value, propertyMetadata.Precision), uniString);
            }
        }

        /// <summary>
        /// Rounds half away from zero at nPlaces decimals, then formats with exactly that many. The
        /// 1e-10 term pushes products that fall just below .5 in binary back up. For example, -1.25
        /// at 1 place gives 12.5 + 0.5 + 1e-10, which floors to 13, so the result is "-1.3". Zero
        /// and negative zero become "0.0…".
        /// </summary>
        private static string GetRounded(double x, double nPlaces)
        {
            var pow = Math.Pow(10, nPlaces);
            var factor = 1e-10;

            if (x > 0.0)
                x = Math.Floor(x * pow + 0.5 + factor) / pow;
            else if (x < 0.0)
                x = -(Math.Floor(-x * pow + 0.5 + factor) / pow);
            else
                x = 0.0;

            return x.ToString("F" + nPlaces);
        }

        /// <summary>
        /// Returns a new list in input order, dropping members by three independent rules. A member
        /// only has to match one rule to be dropped.
        /// </summary>
        private static IEnumerable<PropertyInfoEx> Filter(PropertyInfoEx parent, IEnumerable<PropertyInfoEx> list, PropertyPath.SearchFilter filter)
        {
            List<PropertyInfoEx> retList = new List<PropertyInfoEx>();

            foreach (PropertyInfoEx property in list)
            {

                var propType = property.PropertyType;

                // TPS doubles and floats without metadata, or marked as needing no unit, are
                // dropped because FormatDoubleOrFloat would render them empty.
                if (propType == typeof(double) || propType == typeof(float))
                {
                    bool isType = (property.PropertyInfo as MemberInfo).DeclaringType.Namespace.Contains("CYNOTEC.TPS");

                    var metadata = PropertyMetadata.FindFromPropertyList(property);

                    if (isType && (metadata == null || metadata.PropertyUnit == PropertyUnit.NonNeeded))
                    {
                        continue;
                    }
                }

                // RemoveSimpleTypes keeps only members that can be stepped into further, so leaves
                // such as numbers, enums, text, dates and vectors are removed.
                if (filter == PropertyPath.SearchFilter.RemoveSimpleTypes && (propType.IsPrimitive || propType.IsEnum || propType == typeof(string) || propType == typeof(DateTime) || propType == typeof(VVector)))
                {
                    continue;
                }

                // Under a collection member, RemoveCollections keeps only the First()/Last()
                // entries. A null parent, as at the root, makes this rule inactive.
                if (filter == PropertyPath.SearchFilter.RemoveCollections && parent != null && typeof(IEnumerable).IsAssignableFrom(parent.PropertyType) &&
                   (property.AdditionalOperation == null)
                   )
                {
                    continue;
                }

                retList.Add(property);
            }
            return retList;
        }
        /// <summary>
        /// Returns a list of available properties for the given type.
        /// </summary>
        /// <param name="rootType"></param>
        /// <param name="filter"></param>
        /// <returns></returns>
        public static IEnumerable<PropertyInfoEx> GetAvailableProperties(Type rootType, PropertyPath.SearchFilter filter)
        {
            // Only root types already registered by InitPropertyDictionaryForRootType, through a
            // constructor or deserialization, return anything. Results are sorted by name before
            // filtering.
            if (!sm_rootTypeProperties.ContainsKey(rootType))
            {
                return Enumerable.Empty<PropertyInfoEx>();
            }

            return Filter(null, sm_rootTypeProperties[rootType].OrderBy(t => t.Name), filter);
        }
        public static IEnumerable<PropertyInfoEx> GetAvailableProperties(PropertyInfoEx pinfo, PropertyPath.SearchFilter filter)
        {
            // Builds the entry for pinfo and its children on demand. Members with no entry, such
            // as indexed, string, DateTime or Nullable ones, yield an empty list.
            UpdatePropertyDictionary(pinfo, true);
            if (!sm_propertyDictionary.ContainsKey(pinfo))
            {
                return Enumerable.Empty<PropertyInfoEx>();
            }

            return Filter(pinfo, sm_propertyDictionary[pinfo].OrderBy(t => t.Name), filter);
        }
        /// <summary>
        /// Construct the m_path from the specified path tokens as strings.
        /// </summary>
        /// <param name="stringPath"></param>
        private void DeserializePathFromStringFormat(IEnumerable<string> stringPath)
        {
            // Resolution depends on m_rootType at this moment, so the root type must be set before
            // tokens are assigned. New steps are appended to m_path.
            this.InitPropertyDictionaryForRootType();
            PropertyInfoEx propertyInfoEx;
            if (stringPath != null && stringPath.Any())
            {
                PropertyInfoEx[] rootTypeVisible = PropertyPath.sm_rootTypeProperties[this.m_rootType];

                // The first token is matched against the root type's members, including public
                // fields. If nothing matches, the path stays empty.
                propertyInfoEx = rootTypeVisible.Where(p => p.Name == stringPath.First()).SingleOrDefault();

                if (propertyInfoEx != null)
                {
                    m_path.Add(propertyInfoEx);

                    // Each added step gets its children and grandchildren cached, so the next
                    // token always finds a child list under the previous step.
                    UpdatePropertyDictionary(propertyInfoEx, recurse: true);
                    for (int i = 1; i < stringPath.Count(); ++i)
                    {
                        string current = stringPath.ElementAt(i);
                        // Later tokens are matched only among the children cached for the previous
                        // step. The first name that does not match ends the loop, and the prefix
                        // resolved so far is kept.
                        propertyInfoEx = sm_propertyDictionary[m_path[i - 1]].Where(p => p.Name == current).SingleOrDefault();
                        if (propertyInfoEx == null)
                        {
                            break;
                        }
                        m_path.Add(propertyInfoEx);

                        UpdatePropertyDictionary(propertyInfoEx, recurse: true);
                    }
                }
            }
        }
        /// <summary>
        /// Create the dictionary for the root type
        /// </summary>
        private void InitPropertyDictionaryForRootType()
        {
            // A null root type, e.g. from a RootTypeName that failed to load, is treated as
            // object.
            if (this.m_rootType == null)
            {
                this.m_rootType = typeof(object);
            }
            // Each root type is scanned once per process; later instances reuse the cached array.
            if (!PropertyPath.sm_rootTypeProperties.ContainsKey(this.m_rootType))
            {
                // For a generic collection root, the members of its element type are listed
                // instead. Indexers are skipped because they cannot be read without arguments, and
                // public fields are added after the properties.
                PropertyInfo[] properties = PropertyPath.GetGenericTypeIfIEnumerable(this.m_rootType).GetProperties();
                FieldInfo[] fields = PropertyPath.GetGenericTypeIfIEnumerable(this.m_rootType).GetFields();
                List<PropertyInfoEx> list = new List<PropertyInfoEx>();
                for (int i = 0; i < properties.Length; i++)
                {
                    PropertyInfo propertyInfo = properties[i];
                    if (!propertyInfo.GetIndexParameters().Any<ParameterInfo>())
                    {
                        list.Add(new PropertyInfoEx(propertyInfo));
                    }
                }
                for (int j = 0; j < fields.Length; j++)
                {
                    FieldInfo member = fields[j];
                    list.Add(new PropertyInfoEx(member));
                }
                PropertyPath.sm_rootTypeProperties.Add(this.m_rootType, list.ToArray());
                // Caches children for each root member and, since the inner calls do not recurse,
                // their children too, covering two levels below the root.
                PropertyPath.UpdatePropertyDictionary(list, recurse: true);
            }
        }
        /// <summary>
        /// If given type implements IEnumerable, the type marame of the first argument of IEnumerable will be returned
        /// if there are generic parameters. Otherwise this method simply returns the given Type.
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        public static Type GetGenericTypeIfIEnumerable(Type type)
        {
            // Returns the first element type found, e.g. Beam for List<Beam>. string and
            // non-generic types come back unchanged.
            Type result = type;
            IEnumerable<Type> parameterTypesOfImplementedIEnumerableInterfaces = PropertyPath.GetParameterTypesOfImplementedIEnumerableInterfaces(type);
            if (parameterTypesOfImplementedIEnumerableInterfaces.Any<Type>())
            {
                result = parameterTypesOfImplementedIEnumerableInterfaces.First<Type>();
            }
            return result;
        }
        /// <summary>
        /// Updates the property dictionary for each of the given properties.
        /// The property dictionary is a map from a property to the set of properties that are defined "beneath" the key property.
        /// </summary>
        /// <param name="propertyInfos"></param>
        /// <param name="recurse"></param>
        private static void UpdatePropertyDictionary(IEnumerable<PropertyInfoEx> propertyInfos, bool recurse)
        {

            foreach (PropertyInfoEx pi in propertyInfos)
            {
                UpdatePropertyDictionary(pi, recurse);
            }
        }
        /// <summary>
        /// Update the sm_propertyDictionary dictionary with an array of PropertyInfoEx instances for the given PropertyInfoEx object
        /// </summary>
        /// <param name="pinfo">the PropertyInfoEx to construct the dictionary for</param>
        private static void UpdatePropertyDictionary(PropertyInfoEx pinfo, bool recurse)
        {
            // Indexed members never get children, so a path cannot continue below them.
            if (pinfo.isIndexedProperty)
                return;
            Type InnerType = GetGenericTypeIfIEnumerable(pinfo.PropertyType);
            bool bisIEnumerble = PropertyPath.GetParameterTypesOfImplementedIEnumerableInterfaces(pinfo.PropertyType).Any<Type>();
            // Children are listed from the element type for collections. string, DateTime and
            // Nullable types are treated as leaves and get no entry. Only properties are listed
            // here, unlike the root scan, which also adds fields.
            bool IsNullableType = InnerType.IsGenericType && (InnerType.GetGenericTypeDefinition() == typeof(Nullable<>));

            if (InnerType != typeof(string) && InnerType != typeof(DateTime) && !IsNullableType)
            {
                PropertyInfo[] properties = InnerType.GetProperties();
                if (properties != null)
                {
                    List<PropertyInfoEx> list = (
                        from p in properties
                        select new PropertyInfoEx(p)).ToList<PropertyInfoEx>();
                    // For ControlPoint collections, two extra children copy the collection member
                    // and carry First() or Last(), which GetFormattedValue later applies to pick
                    // an element.
                    if (bisIEnumerble && InnerType == typeof(ControlPoint))
                    {
                        PropertyInfoEx pinfoFirst = new PropertyInfoEx(pinfo) { AdditionalOperation = "First()" };
                        PropertyInfoEx pinfoLast = new PropertyInfoEx(pinfo) { AdditionalOperation = "Last()" };
                        list.Add(pinfoFirst);
                        list.Add(pinfoLast);
                    }
                    // The first list stored for a member is kept, so repeated calls do not replace
                    // or duplicate entries.
                    if (!PropertyPath.sm_propertyDictionary.ContainsKey(pinfo))
                    {
                        PropertyPath.sm_propertyDictionary.Add(pinfo, list.ToArray<PropertyInfoEx>());
                    }
                    // Recursion goes only one level deeper, with recurse false, so each call
                    // caches at most two levels.
                    if (recurse)
                    {
                        PropertyPath.UpdatePropertyDictionary(list, false);
                    }
                }
            }
        }
        /// <summary>
        /// If the given type implements any interfaces that are IEnumerable (ie, like an array), the method will return the
        /// types that are being enumerated as a list. This is useful on types returned by "*.GetType()" in addition to 
        /// propertyinfo.PropertyType(). This method will search the heierarchy of the given type.
        /// </summary>
        /// <param name="inputType"></param>
        /// <returns></returns>
        private static IEnumerable<Type> GetParameterTypesOfImplementedIEnumerableInterfaces(Type inputType)
        {
            if (inputType == typeof(string)) // string is special and should be considered a value type and never enumerable
            {
                return new List<Type>();
            }
            // FindInterfaces returns the interfaces the type implements but not the type itself.
            // An interface type such as IEnumerable<T> is therefore added separately below.
            List<Type> list = inputType.FindInterfaces(delegate (Type t, object o)
            {
                return IsGenericIEnumerable(t);
            }, null).ToList<Type>();
            if (IsGenericIEnumerable(inputType))
            {
                list.Add(inputType);
            }
            // Takes the single type argument of each matching interface, e.g. Beam for each of
            // IEnumerable<Beam>, IList<Beam> and the rest. The result is a lazy sequence.
            return
                from t in list
                select t.GetGenericArguments().First<Type>();
        }
        /// <summary>
        /// Returns true if the type passed in implements IEnumerable and has one generic type associated with it
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        public static bool IsIEnumerable(Type type)
        {
            return GetParameterTypesOfImplementedIEnumerableInterfaces(type).Any<Type>();
        }
        /// <summary>
        /// Returns true if the type is <code>typeof(System.Collections.IEnumerable) and has one genertic parameter type<code>.
        /// This method is used internally to filter nodes from the tree that are unsupported
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        private static bool IsGenericIEnumerable(Type type)
        {
            // Requires the non-generic IEnumerable, a generic type and exactly one type argument.
            // Dictionary<K,V> itself fails, but its IEnumerable<KeyValuePair<K,V>> interface
            // passes.
            return typeof(System.Collections.IEnumerable).IsAssignableFrom(type) && type.IsGenericType && type.GetGenericArguments().Count<Type>() == 1;
        }
        /// <summary>
        /// Returns the assembly qualified name of the root type.
        /// </summary>
        public string RootTypeName
        {
            get
            {
                return this.m_rootType.AssemblyQualifiedName;
            }
            set
            {
                // Type.GetType returns null for a name it cannot load, and
                // InitPropertyDictionaryForRootType later treats that as object.
                this.m_rootType = Type.GetType(value);
            }
        }
        /// <summary>
        /// Returns the array of PropertyInfoEx tokens that reside in m_path in the order they were added. This
        /// is a convenience method for serializing the PropertyPath instance to file.
        /// </summary>
        public string[] Properties
        {
            get
            {
                // Names are written in path order, matching the tokens that the setter resolves
                // again.
                List<string> list = new List<string>();
                foreach (PropertyInfoEx current in this.m_path)
                {
                    list.Add(current.Name);
                }
                return list.ToArray();
            }
            set
            {
                this.DeserializePathFromStringFormat(value);
            }
        }
        public Type RootType
        {
            get
            {
                return this.m_rootType;
            }
        }
        /// <summary>
        /// Maps root Type -> PropertyInfoEx[] where each entry is a non-indexed property or a field that is defined by rootType.
        /// </summary>
        private static Dictionary<Type, PropertyInfoEx[]> sm_rootTypeProperties = new Dictionary<Type, PropertyInfoEx[]>();
        /// <summary>
        /// Maps a PropertyInfoEx instance to a list of PropertyInfoEx[] that is nested "under" that property. For example, it is
        /// possible to retrieve a list of properties for a "translate" property where the key is "translate", since a root->structure->translate
        /// path is supported commands like root.Structure.Translate.X are also valid.
        /// </summary>
        private static Dictionary<PropertyInfoEx, PropertyInfoEx[]> sm_propertyDictionary = new Dictionary<PropertyInfoEx, PropertyInfoEx[]>();
        /// <summary>
        /// This property is used to determine how the client code should perform searches on the type returned by this method.
        /// ReturnAll indicates it is valid to use any property or property list contained in this instance as a search filter.
        /// RemoveSimpleTypes indicates the caller should remove simple typed parameters from searches (e.g. translate.<b>x</b>)
        /// RemoveCollections indicates the caller should remove collection properties from searches (e.g. <b>segments</b>.Count)
        /// </summary>
        public enum SearchFilter
        {
            /// <summary>
            /// The RemoveCollections rule only applies when Filter is given a parent that is itself
            /// a collection.
            /// </summary>
            ReturnAll,
            RemoveSimpleTypes,
            RemoveCollections
        }
        /// <summary>
        /// Pairs display text with a unit string. The constructors give an empty unit when none is
        /// passed, while default(FormattedValue) has null fields.
        /// </summary>
        public struct FormattedValue
        {
            private string m_value;
            private string m_unit;
            public FormattedValue(string value, string unit)
            {
                this.m_value = value;
                this.m_unit = unit;
            }
            public FormattedValue(string value)
            {
                this.m_value = value;
                this.m_unit = string.Empty;
            }
            public string Value
            {
                get
                {
                    return this.m_value;
                }
            }
            public string Unit
            {
                get
                {
                    return this.m_unit;
                }
            }
        }
    }
}
