/*
 * Check-specific exception that adds nothing to InPayException. Each constructor passes its
 * arguments straight to the base, including the serialization constructor and an internal one that
 * wraps an engine CodedException, and GetObjectData only defers to the base.
 */
using System;
using System.Runtime.Serialization;
using nsoftware.InPay;

namespace nsoftware.InPay {
[Serializable]
public class InPayEcheckException : InPayException {
	public InPayEcheckException() : base() { }
	public InPayEcheckException(string msg) : base(msg) { }
	public InPayEcheckException(string msg, Exception e) : base(msg, e) { }
	protected InPayEcheckException(SerializationInfo info, StreamingContext context) : base(info, context) { }
	[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter=true)]
	public override void GetObjectData(SerializationInfo info, StreamingContext context) { base.GetObjectData(info, context); }

	internal InPayEcheckException(PaymentGateway.CodedException e) : base(e) { }
}
}
