namespace PaymentGateway {
  /// <summary>The names the gateway files call ValueList's members by.</summary>
  internal sealed partial class ValueList {
    public int Add(string item) {
      return AddString(item);
    }

    public int Count() {
      return GetCount();
    }

    public int o() {
      return GetCount();
    }

    public string Get(int index) {
      return GetItemText(index);
    }

    public string N(int index) {
      return GetItemText(index);
    }

    public int h(int index, string item) {
      return SetItem(index, item);
    }

    /// <summary>The length of the item's text.</summary>
    public int r(int index) {
      return GetLength(index);
    }

    public int IndexOf(string item) {
      return IndexOfItem(item);
    }
  }
}
