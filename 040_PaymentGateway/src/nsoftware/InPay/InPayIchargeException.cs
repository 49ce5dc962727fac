/*
 * Gives the Icharge component its own exception type; each constructor forwards to InPayException,
 * which holds the error code, so callers can catch either type.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace nsoftware.InPay {
  /// <summary>The exception thrown by the Icharge component; it wraps the engine's CodedException.</summary>
  [Serializable]
  public class InPayIchargeException : InPayException {
    public InPayIchargeException() {
    }

    public InPayIchargeException(string msg) : base(msg) {
    }

    public InPayIchargeException(string msg, Exception e) : base(msg, e) {
    }

    protected InPayIchargeException(SerializationInfo info, StreamingContext context) : base(info, context) {
    }

    /// <summary>
    /// Adds no fields, so it only forwards; the base writes Code under the key that the
    /// deserializing constructor reads back.
    /// </summary>
    [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
    }

    internal InPayIchargeException(PaymentGateway.CodedException e) : base(e) {
    }
  }
}
