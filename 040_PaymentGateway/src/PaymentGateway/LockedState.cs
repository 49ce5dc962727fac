using System;

namespace PaymentGateway {
  /// <summary>
  /// The engine's transfer-encoding codec (MimeMessage keeps one for its part bodies). ToBase64Bytes encodes
  /// bytes as Base64 text bytes; with singleLine the text has no line breaks, otherwise it is
  /// broken every 76 characters as MIME requires.
  /// </summary>
  internal partial class LockedState {
    public static byte[] ToBase64Bytes(byte[] data, bool singleLine) {
      string text = Convert.ToBase64String(data ?? new byte[0],
        singleLine ? Base64FormattingOptions.None : Base64FormattingOptions.InsertLineBreaks);
      return System.Text.Encoding.ASCII.GetBytes(text);
    }
  }
}
