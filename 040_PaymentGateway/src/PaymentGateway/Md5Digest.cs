/*
 * Provides an MD5 digest through HashDigest, selected by the name "MD5".
 */
namespace PaymentGateway {
  /// <summary>The MD5 digest.</summary>
  internal sealed class Md5Digest : HashDigest {
    public Md5Digest() : base("MD5") {
    }
  }
}
