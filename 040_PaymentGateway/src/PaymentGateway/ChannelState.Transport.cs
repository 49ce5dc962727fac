namespace PaymentGateway {
  internal partial class ChannelState {
    /// <summary>The header codec (charset, encoded words, folding) the engine reads and writes
    /// header text with.</summary>
    internal IDecoder headerCodec = new IDecoder();

    /// <summary>CRLF, the line end of the text protocols.</summary>
    internal static readonly byte[] CrLf = new byte[] { 13, 10 };

    /// <summary>CRLF CRLF, the blank line that ends a header block.</summary>
    internal static readonly byte[] CrLfCrLf = new byte[] { 13, 10, 13, 10 };

    /// <summary>Whether only FIPS-approved algorithms may be used (UseFIPSCompliantAPI).</summary>
    internal static bool useFipsCompliantApi = false;


    /// <summary>Raises any exception as the engine's CodedException (see ReportError(CodedException)).</summary>
    public void ReportError(System.Exception error) {
      ReportError(error as CodedException ?? (error == null ? null : new CodedException(error)));
    }
  }
}
