/*
 * Holds five values set together by a constructor; the parameterless constructor gives empty
 * strings, false and zero.
 */
namespace PaymentGateway
{
	internal sealed class RequestState : CertificateBase
	{
		protected internal string Value;
		protected internal string Label;
		protected internal bool isEnabled;
		protected internal long amount;
		protected internal string description;

		public RequestState(string value, string label, bool enabled, long amount, string description)
		{
			this.Value = value;
			this.Label = label;
			this.isEnabled = enabled;
			this.amount = amount;
			this.description = description;
		}

		public RequestState()
		{
			this.Value = "";
			this.Label = "";
			this.isEnabled = false;
			this.amount = 0L;
			this.description = "";
		}

		/// <summary>
		/// MemberwiseClone makes a shallow copy, so both objects share the same string instances.
		/// </summary>
		public override object Clone()
		{
			return base.MemberwiseClone();
		}
	}
}
