/*
 * Marks the end-of-contents item. Its tag is not checked and is taken from the decoded header.
 */
namespace PaymentGateway {
  internal sealed class Asn1EndOfContents : Asn1Object {
    public Asn1EndOfContents(): base() {
      definiteLength = false;
    }

    protected internal override void OnDecoded() {
      this.SetTagFromHeader();
    }
  }
}
