using System;
namespace PaymentGateway
{
	/* The NameValuePair class holds pairs of strings:
	*	The Name string typically represents
	*	the name of a special field.
	*	The Value string typically represents
	*	the value of that special field. */
	internal sealed class NameValuePair:CertificateBase
	{
		/// <summary>
		/// Two pairs are equal when their names match; the value is not compared.
		/// </summary>
		public NameValuePair():this("", "")
		{
		}
		
		private string name = "";
		private string value = "";
		
		public NameValuePair(string name, string val)
		{
			SetName(name);
			this.SetValue(val);
		}
		
		public void SetName(string name)
		{
			this.name = name;
		}
		
		public void  SetValue(string val)
		{
			this.value = val;
		}
		
		public string GetName()
		{
			return name;
		}
		
		public string GetValue()
		{
			return this.value;
		}
		
		/// <summary>
		/// A plain string compares equal to a pair with that name, which lets an index search by
		/// name find a match. Name comparison is case sensitive.
		/// </summary>
		public override bool Equals(System.Object obj)
		{
			if (obj is System.String)
			{
				return this.GetName().Equals((System.String) obj);
			}
			else
				if (obj is NameValuePair)
			{
				return this.GetName().Equals(((NameValuePair) obj).GetName());
			}
			else
				return false;
		}
		
		public System.Object Duplicate()
		{
			return MemberwiseClone();
		}
	}
}
