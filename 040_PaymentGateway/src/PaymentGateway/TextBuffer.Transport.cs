namespace PaymentGateway {
  internal sealed partial class TextBuffer {
    /// <summary>Sets the text to the bytes read in the default encoding.</summary>
    public void SetDefaultEncodingBytes(byte[] data) {
      Set(BufferUtil.GetString(data));
    }
  }
}
