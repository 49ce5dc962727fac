using System;

namespace nsoftware.InPay {
/// <summary>The exception thrown when the component reports a user defined error condition.</summary>
[Serializable()]
public class InPayRecurringbillingException : InPayException {
	
	/// <summary>Initializes the exception with no message and a value of zero for ErrorCode.</summary>
	public InPayRecurringbillingException() : base() {}
	
	/// <summary>Initializes the exception with the provided message and a value of zero for ErrorCode.</summary>
	/// <param name="msg">The message.</param>
	public InPayRecurringbillingException(string msg) : base(msg) {}
	
	/// <summary>Initializes the exception with the provided message and inner exception.</summary>
	/// <param name="msg">The message.</param>
	/// <param name="e">The inner exception.</param>
	public InPayRecurringbillingException(string msg, Exception e) : base(msg, e) {}

	protected InPayRecurringbillingException(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) : base (info, context){}

	/// <summary>
	/// Serialisation requires the formatter permission; the call only forwards to the base type.
	/// </summary>
	[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter = true)]
	public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context){
		base.GetObjectData(info, context);
	}

	/// <summary>
	/// Wraps a coded gateway error so callers see it as this control's exception type.
	/// </summary>
	internal InPayRecurringbillingException(PaymentGateway.CodedException e):base(e){}
}

}
