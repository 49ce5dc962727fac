/*
 * Wraps a reflected property or field in one dynamic member, so callers read values, names and
 * types the same way for both. An optional operation string, when set, replaces the member name
 * and swaps the reported type for the one PropertyPath.GetGenericTypeIfIEnumerable gives. It also
 * makes IsTypeIEnumerable false. Two wrappers are equal when they hold the same member and
 * operation.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
	public class PropertyInfoEx
	{
		private Type m_type;
		public bool isIndexedProperty
		{
			get;
			private set;
		}
		public string AdditionalOperation
		{
			get;
			set;
		}
		public PropertyInfoEx(PropertyInfo pinfo)
		{
			this.PropertyInfo = pinfo;
			// True when the property has index parameters, such as an indexer this[int].
			this.isIndexedProperty = pinfo.GetIndexParameters().Any<ParameterInfo>();
			this.m_type = pinfo.PropertyType;
		}
		public PropertyInfoEx(FieldInfo finfo)
		{
			this.PropertyInfo = finfo;
			this.isIndexedProperty = false;
			this.m_type = finfo.FieldType;
		}
		public PropertyInfoEx(PropertyInfoEx pinfoEx)
		{
			this.PropertyInfo = pinfoEx.PropertyInfo;
			this.isIndexedProperty = pinfoEx.isIndexedProperty;
			this.m_type = pinfoEx.m_type;
			this.AdditionalOperation = pinfoEx.AdditionalOperation;
		}
		public override bool Equals(object obj)
		{
			if (obj == null || base.GetType() != obj.GetType())
			{
				return false;
			}
			PropertyInfoEx propertyInfoEx = (PropertyInfoEx)obj;
			// The same member with a different operation counts as a different entry.
			return this.PropertyInfo == propertyInfoEx.PropertyInfo && AdditionalOperation == propertyInfoEx.AdditionalOperation;
		}
		public override int GetHashCode()
		{
			int hash = this.PropertyInfo.GetHashCode();
			if (AdditionalOperation != null)
			{
				// A null operation leaves the member's hash unchanged, which matches Equals.
				hash ^= AdditionalOperation.GetHashCode();
			}
			return hash;
		}
		public object GetValue(object obj)
		{
			object result;
			try
			{
				result = this.PropertyInfo.GetValue(obj);
			}
			catch (ArgumentException)
			{
				Func<FieldInfo, bool> predicate = (FieldInfo x) => x.Name == this.PropertyInfo.Name;
				// When the member lookup throws ArgumentException, the value is read from a public
				// field of the same name on obj's runtime type instead; Single throws if none
				// matches.
				FieldInfo fieldInfo = Enumerable.Single<FieldInfo>(obj.GetType().GetFields(), predicate);
				result = fieldInfo.GetValue(obj);
			}
			return result;
		}
		public Type PropertyType
		{
			get
			{
				Type result;
				if (this.AdditionalOperation == null)
				{
					result = this.m_type;
				}
				else
				{
					result = PropertyPath.GetGenericTypeIfIEnumerable(this.m_type);
				}
				return result;
			}
		}
		public string Name
		{
			get
			{
				return this.AdditionalOperation ?? this.PropertyInfo.Name;
			}
		}
		public bool IsTypeIEnumerable
		{
			get
			{
				return this.AdditionalOperation == null && PropertyPath.IsIEnumerable(this.PropertyType);
			}
		}
		public dynamic PropertyInfo
		{
			get;
			private set;
		}
	}
}
