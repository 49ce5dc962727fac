/*
 * Makes a HashDigest whose base is given the algorithm name "SHA256".
 */
namespace PaymentGateway {
  /// <summary>The SHA256 digest.</summary>
  internal sealed class Sha256Digest : HashDigest {
    public Sha256Digest() : base("SHA256") {
    }
  }
}
