namespace PaymentGateway {
  /// <summary>The names the gateway files call ValueList's members by.</summary>
  internal sealed partial class ValueList {
    public int Add(string item) {
      return AddString(item);
    }
  }
}
