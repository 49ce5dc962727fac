/*
 * Makes a HashDigest whose base is given the algorithm name "SHA384".
 */
namespace PaymentGateway {
  /// <summary>The SHA384 digest.</summary>
  internal sealed class Sha384Digest : HashDigest {
    public Sha384Digest() : base("SHA384") {
    }
  }
}
