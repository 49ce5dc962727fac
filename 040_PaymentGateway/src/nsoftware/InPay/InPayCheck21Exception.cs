/*
 * Exception type for the check component. Every public and protected constructor passes straight
 * through to InPayException. The serialization constructor and GetObjectData keep it serializable,
 * and the internal constructor wraps a CodedException.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;
namespace nsoftware.InPay {
[Serializable]
public class InPayCheck21Exception : InPayException {
  public InPayCheck21Exception() : base() { } // InPayCheck21Exception
  public InPayCheck21Exception(string msg) : base(msg) {
  } // InPayCheck21Exception
  public InPayCheck21Exception(string msg, Exception e) : base(msg,e) {
  } // InPayCheck21Exception
  protected InPayCheck21Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } // InPayCheck21Exception
  /// <summary>
  /// Demands serialization formatter permission and adds no fields of its own.
  /// </summary>
  [SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter = true)]
  public override void GetObjectData(SerializationInfo info, StreamingContext context) {
    base.GetObjectData(info, context);
  } // GetObjectData
  internal InPayCheck21Exception(PaymentGateway.CodedException e) : base(e) { } // InPayCheck21Exception
  } // InPayCheck21Exception
}
