/*
 * Makes a HashDigest whose base is given the algorithm name "SHA512".
 */
namespace PaymentGateway {
  /// <summary>The SHA512 digest.</summary>
  internal sealed class Sha512Digest : HashDigest {
    public Sha512Digest() : base("SHA512") {
    }
  }
}
