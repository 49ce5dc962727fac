/*
 * Gives the Achconverter component its own exception type while every constructor forwards to
 * InPayException, so the error code and message handling live only in the base.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace nsoftware.InPay {
  /// <summary>The exception thrown by the Achconverter component; it wraps the engine's CodedException.</summary>
  [Serializable]
  public class InPayAchconverterException : InPayException {
    public InPayAchconverterException() {
    }

    public InPayAchconverterException(string msg) : base(msg) {
    }

    public InPayAchconverterException(string msg, Exception e) : base(msg, e) {
    }

    protected InPayAchconverterException(SerializationInfo info, StreamingContext context) : base(info, context) {
    }

    [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
    }

    /// <summary>
    /// Built from an engine error: the base takes the message from GetDescription and stores
    /// ErrorCode in Code, keeping the engine exception as the inner one.
    /// </summary>
    internal InPayAchconverterException(PaymentGateway.CodedException e) : base(e) {
    }
  }
}
