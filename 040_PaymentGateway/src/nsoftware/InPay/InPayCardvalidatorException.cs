/*
 * Defines the serializable exception type for the card validator. Its constructors pass through to
 * InPayException, the protected one serves deserialization, and the internal one wraps a
 * PaymentGateway.CodedException. GetObjectData adds only the serialization-formatter permission
 * demand on top of the base implementation.
 */
using System;
using System.Security.Permissions;
using System.Runtime.Serialization;
using System.Runtime.CompilerServices;
using nsoftware.InPay;

namespace nsoftware.InPay {
	[Serializable]
		public class InPayCardvalidatorException : InPayException {

			public InPayCardvalidatorException() {
			}

			public InPayCardvalidatorException(string msg) : base (msg) {

			}

			public InPayCardvalidatorException(string msg, Exception e) : base(msg, e) {

			}

			protected InPayCardvalidatorException(SerializationInfo info, StreamingContext context) : base (info, context) {

			}

			[SecurityPermission(SecurityAction.Demand, SerializationFormatter=true)]
			public override void GetObjectData(SerializationInfo info, StreamingContext context) {
				base.GetObjectData(info, context);
			}

			internal InPayCardvalidatorException(PaymentGateway.CodedException e) : base(e) {
			}
		}
}
