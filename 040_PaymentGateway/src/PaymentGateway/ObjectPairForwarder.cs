/*
 * Defines a pair type that passes both objects unchanged to ObjectPairBase.
 */
namespace PaymentGateway {
  internal class ObjectPairForwarder : ObjectPairBase
  {
    public ObjectPairForwarder(object first, object second) : base(first, second) {}
  }
}
