/*
 * Holds the encoded public and private key objects and a key-type number that the RSA and DSA
 * subclasses fill in while they are constructed. It also picks the encoder those subclasses use.
 * Both key fields stay null until a subclass import succeeds.
 */
namespace PaymentGateway {
  using System.IO; 

  #pragma warning disable 1591


  internal abstract class CryptoKeyBase {

    public abstract int GetKeySize();

    public IPrivateKeyData GetPrivateKey()  {
      return PrivateKey;
    }

    public DsaKeyParameters GetPublicKey()  {
      return PublicKey;
    }

    public int GetKeyType()  {
      return KeyType;
    }


    /// <summary>
    /// A null or empty provider falls back to the default encoder for the algorithm.
    /// </summary>
    protected internal static KeyEncoder CreateProvider(string algorithm, string provider)   {
      if (provider == null || provider.Length <= 0) {
        return KeyEncoder.Create(algorithm);
      }
      else {
        return KeyEncoder.CreateEncoder(algorithm, provider);
      }
    }


    protected internal IPrivateKeyData PrivateKey = null;

    protected internal DsaKeyParameters PublicKey = null;

    protected internal int KeyType = 0;
    protected CryptoKeyBase() {
    }
  }

  #pragma warning restore 1591
}
