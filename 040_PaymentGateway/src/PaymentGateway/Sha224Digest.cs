/*
 * Makes a HashDigest whose base is given the algorithm name "SHA224".
 */
namespace PaymentGateway {
  /// <summary>The SHA224 digest.</summary>
  internal sealed class Sha224Digest : HashDigest {
    public Sha224Digest() : base("SHA224") {
    }
  }
}
