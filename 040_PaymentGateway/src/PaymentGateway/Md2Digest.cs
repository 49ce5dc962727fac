/*
 * Provides an MD2 digest through HashDigest, selected by the name "MD2".
 */
namespace PaymentGateway {
  /// <summary>The MD2 digest.</summary>
  internal sealed class Md2Digest : HashDigest {
    public Md2Digest() : base("MD2") {
    }
  }
}
