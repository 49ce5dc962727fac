/*
 * Shared base for DSA keys: subclasses parse some input format into the five big-integer fields,
 * then call ImportKey. ImportKey checks the fields, fills in a missing public value and builds the
 * encoded key objects. KeyType is 2 for every DSA key.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal abstract class DsaKeyBase : CryptoKeyBase {
    protected internal Asn1Integer PrivateValue = null;

    protected internal Asn1Integer PrimeP = null;

    protected internal Asn1Integer PrimeQ = null;

    protected internal Asn1Integer Generator = null;

    protected internal Asn1Integer PublicValue = null;
    protected internal DsaKeyBase() {
      KeyType = 2;
    }




    protected internal void ImportKey(string provider)   {
      string message;
      if (PrimeP == null || PrimeQ == null || Generator == null) {
        message = "DSA key data is missing one or more parameters.";
        throw new CodedException(280, message);
      }
      if (PublicValue == null && PrivateValue == null) {
        message = "DSA key data contained no public or private values.";
        throw new CodedException(280, message);
      }
      // When there is no public value, it is derived from the private one as Generator raised to
      // PrivateValue, mod PrimeP. For example, P=23, G=5 and X=6 give Y = 5^6 mod 23 = 8.
      if (PublicValue == null) {
        PublicValue = Generator.ModPow(PrivateValue, PrimeP);
      }
      try {
        KeyEncoder encoder = CryptoKeyBase.CreateProvider("DSA", provider);
        if (PublicValue != null) {
          PublicKey = encoder.EncodePublicKey(new DsaPublicKeySpec(PublicValue, PrimeP, PrimeQ, Generator));
        }
        if (PrivateValue != null) {
          PrivateKey = encoder.EncodePrivateKey(new DsaPrivateKeySpec(PrivateValue, PrimeP, PrimeQ, Generator));
        }
      }
      catch (Exception) {
        message = "Could not validate DSA key data.";
        throw new CodedException(280, message);
      }
    }



    /// <summary>
    /// Key size is the bit length of PrimeP, or 0 before PrimeP is set.
    /// </summary>
    public override int GetKeySize() {
      return (PrimeP != null) ? PrimeP.BitLength() : 0;
    }
  }
  #pragma warning restore 1591
}
