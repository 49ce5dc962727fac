/*
 * Shared base for RSA keys: subclasses fill the eight big-integer fields from some format and call
 * ImportKey. ImportKey checks the fields, derives missing CRT values and produces the encoded
 * public and private key objects. KeyType is 1 for every RSA key.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal abstract class RsaKeyBase : CryptoKeyBase {
    protected internal Asn1Integer Modulus = null;

    protected internal Asn1Integer PublicExponent = null;

    protected internal Asn1Integer PrivateExponent = null;

    protected internal Asn1Integer Prime1 = null;

    protected internal Asn1Integer Prime2 = null;

    protected internal Asn1Integer Exponent1 = null;

    protected internal Asn1Integer Exponent2 = null;

    protected internal Asn1Integer Coefficient = null;
    protected internal RsaKeyBase() {
      KeyType = 1;
    }




    protected internal void ImportKey(string provider)   {
      string message;
      if (Modulus == null) {
        message = "RSA key data contained no modulus.";
        throw new CodedException(280, message);
      }
      if (PublicExponent == null && PrivateExponent == null) {
        message = "RSA key data contained no public or private values.";
        throw new CodedException(280, message);
      }
      try {
        KeyEncoder encoder = CryptoKeyBase.CreateProvider("RSA", provider);
        if (PublicExponent != null) {
          PublicKey = encoder.EncodePublicKey(new RsaPublicKeySpec(Modulus, PublicExponent));
        }
        // The private key takes the full CRT form only when e, p and q are all present. Otherwise
        // it is built from the modulus and private exponent alone.
        if (PrivateExponent != null) {
          if (PublicExponent != null && Prime1 != null && Prime2 != null) {
            // all private key values were present, so compute
            // the missing CRT parameters.

            if (Exponent1 == null) {
              // For example, p=61, q=53 and d=2753 give dp = 2753 mod 60 = 53, dq = 2753 mod 52 =
              // 49 and qinv = 53^-1 mod 61 = 38.
              Exponent1 = PrivateExponent.Mod(Prime1.Subtract(Asn1Integer.One));
            }
            if (Exponent2 == null) {
              Exponent2 = PrivateExponent.Mod(Prime2.Subtract(Asn1Integer.One));
            }
            if (Coefficient == null) {
              Coefficient = Prime2.ModInverse(Prime1);
            }
            PrivateKey = encoder.EncodePrivateKey(new ExtendedKeySpec(Modulus, PublicExponent, PrivateExponent, Prime1, Prime2, Exponent1, Exponent2, Coefficient));
          }
          else {
            PrivateKey = encoder.EncodePrivateKey(new PairKeySpec(Modulus, PrivateExponent));
          }
        }
      }
      catch (Exception) {
        // Any encoder failure, including a value the encoder rejects, surfaces as CodedException
        // 280.
        message = "Could not validate RSA key data.";
        throw new CodedException(280, message);
      }
    }



    /// <summary>
    /// Key size is the bit length of the modulus, so n=3233 gives 12.
    /// </summary>
    public override int GetKeySize() {
      return (Modulus != null) ? Modulus.BitLength() : 0;
    }
  }
  #pragma warning restore 1591
}
