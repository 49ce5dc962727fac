namespace PaymentGateway {
  /// <summary>
  /// The short names TcpConnection calls on an IStreamSink (a TLS layer between the socket and
  /// the buffer): mI() = IsWritable() (decoded data is waiting), Y(...) = ReadStream(...).
  /// </summary>
  internal static class StreamSinkExtensions {
    public static bool mI(this IStreamSink sink) {
      return sink.IsWritable();
    }

    public static int Y(this IStreamSink sink, byte[] buffer, int offset, int count) {
      return sink.ReadStream(buffer, offset, count);
    }
  }
}
