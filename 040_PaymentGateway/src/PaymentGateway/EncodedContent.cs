/*
 * Carries encoded bytes and the header length that BuildEncodedBlock reports with them.
 */
namespace PaymentGateway {
internal sealed class EncodedContent {
    internal byte[] Bytes;
    internal int HeaderLength = 0;
} // ~class
} // ~ns
