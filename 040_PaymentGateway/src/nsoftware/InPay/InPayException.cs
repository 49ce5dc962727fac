using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace nsoftware.InPay {
  /// <summary>
  /// Base of every component exception. Code carries the engine's error code (0 when built from a
  /// message only); the component exceptions derive from it and callers catch this type.
  /// </summary>
  [Serializable]
  public class InPayException : Exception {
    private int code = 0;

    public InPayException() {
    }

    public InPayException(string msg) : base(msg) {
    }

    public InPayException(string msg, Exception e) : base(msg, e) {
    }

    protected InPayException(SerializationInfo info, StreamingContext context) : base(info, context) {
      code = info.GetInt32("Code");
    }

    [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
      info.AddValue("Code", code);
    }

    internal InPayException(PaymentGateway.CodedException e) : base(e.GetDescription(), e) {
      code = e.ErrorCode();
    }

    /// <summary>The error code reported by the engine.</summary>
    public int Code {
      get { return code; }
    }
  }
}
