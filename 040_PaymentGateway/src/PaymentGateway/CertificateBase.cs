using System;

namespace PaymentGateway {
  /// <summary>
  /// Base of the engine's small value objects (name/value pairs, cookies, proxy settings, XPath
  /// nodes). Clone gives a shallow copy unless a subclass copies more.
  /// </summary>
  internal class CertificateBase : ICloneable {
    public virtual object Clone() {
      return MemberwiseClone();
    }
  }
}
