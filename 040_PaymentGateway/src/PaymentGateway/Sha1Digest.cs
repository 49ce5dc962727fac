/*
 * Makes a HashDigest whose base is given the algorithm name "SHA1".
 */
namespace PaymentGateway {
  /// <summary>The SHA1 digest.</summary>
  internal sealed class Sha1Digest : HashDigest {
    public Sha1Digest() : base("SHA1") {
    }
  }
}
