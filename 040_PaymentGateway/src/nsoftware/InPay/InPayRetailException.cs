/*
 * Gives the Retail component its own exception type; every constructor forwards unchanged to
 * InPayException and no state is added here.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace nsoftware.InPay {
  /// <summary>The exception thrown by the Retail component; it wraps the engine's CodedException.</summary>
  [Serializable]
  public class InPayRetailException : InPayException {
    public InPayRetailException() {
    }

    public InPayRetailException(string msg) : base(msg) {
    }

    public InPayRetailException(string msg, Exception e) : base(msg, e) {
    }

    /// <summary>
    /// Restores a serialized instance; the base reads the stored Code value, so the code survives a
    /// round trip through GetObjectData.
    /// </summary>
    protected InPayRetailException(SerializationInfo info, StreamingContext context) : base(info, context) {
    }

    [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
    }

    internal InPayRetailException(PaymentGateway.CodedException e) : base(e) {
    }
  }
}
