using System;

namespace PaymentGateway {
  /// <summary>Base of the record objects held in the engine's lists (MIME parts): each can be
  /// copied and shown as text.</summary>
  internal abstract class DataRecord : ICloneable {
    public abstract object Clone();

    public abstract string GetDataAsString();
  }
}
