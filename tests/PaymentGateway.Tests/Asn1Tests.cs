using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // The certificate and PKCS code builds its DER through Asn1Reader's writer half and reads it back
  // through its reader half.
  public class Asn1Tests {
    [Fact]
    public void SequenceRoundTrips() {
      var writer = new Asn1Reader();
      writer.SetSequenceTag();
      writer.WriteInteger(300);
      writer.WriteInteger(-129);
      writer.WriteObjectId("1.2.840.113549.1.1.1");
      writer.WriteNull();
      byte[] der = writer.GetEncodedBytes();
      Assert.Equal(new byte[] { 0x30, 0x15, 0x02, 0x02, 0x01, 0x2C, 0x02, 0x02, 0xFF, 0x7F,
        0x06, 0x09, 0x2A, 0x86, 0x48, 0x86, 0xF7, 0x0D, 0x01, 0x01, 0x01, 0x05, 0x00 }, der);

      var sequence = new Asn1Reader(der).OpenConstructed();
      Assert.Equal(300, sequence.ReadInteger());
      Assert.Equal(-129, sequence.ReadInteger());
      Assert.Equal("1.2.840.113549.1.1.1", sequence.ReadObjectIdText());
      sequence.ReadNull();
      sequence.CloseConstructed();
    }

    // BER: an indefinite-length octet string (two chunks joined), then a definite one.
    [Fact]
    public void IndefiniteThenDefiniteLengthReadBack() {
      var reader = new Asn1Reader(new byte[] { 0x24, 0x80, 0x04, 0x01, 0xAA, 0x04, 0x01, 0xBB, 0x00, 0x00,
        0x04, 0x01, 0xCC });
      Assert.Equal(new byte[] { 0xAA, 0xBB }, reader.ReadValueBytes());
      Assert.Equal(new byte[] { 0xCC }, reader.ReadValueBytes());
    }
  }
}
