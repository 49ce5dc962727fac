/*
 * Factory and base for key encoders: CreateEncoder maps an algorithm name to an RSA or DSA
 * encoder, and each subclass turns a key spec into an encodable public or private key object.
 * RsaPublicKeySpec, a pair of modulus and public exponent, is also defined here.
 */
using System;

namespace PaymentGateway {
  internal abstract class KeyEncoder {
    protected String algorithmName = null;
    protected KeyEncoder(String name) {
      algorithmName = name;
    }

    public static KeyEncoder Create(String algorithm) {
      return CreateEncoder(algorithm, null);
    }

    public static KeyEncoder CreateEncoder(String algorithm, String name) {
      // Names are matched exactly and case-sensitively, so "rsa" throws, and a null algorithm
      // throws NullReferenceException from the Equals call.
      Boolean check = !algorithm.Equals("RSA");
      if (!check) {
        return new RsaKeyEncoder(name);
      }
      else {
        check = !algorithm.Equals("DSA");
        if (!check) {
          return new DsaKeyEncoder(name);
        }
        else {
          throw new Exception("Unknown private key algorithm: " + algorithm);
        }
      }
    }

    public abstract DsaKeyParameters EncodePublicKey(DsaKeySpec spec);

    public abstract IPrivateKeyData EncodePrivateKey(DsaKeySpec spec);
  }


  internal sealed class RsaPublicKeySpec : DsaKeySpec {
    private global::Asn1Integer modulus = null;
    private global::Asn1Integer publicExponent = null;

    public RsaPublicKeySpec(global::Asn1Integer modulus, global::Asn1Integer publicExponent) {
      this.modulus = modulus;
      this.publicExponent = publicExponent;
    }

    public global::Asn1Integer Modulus() {
      return modulus;
    }

    public global::Asn1Integer PublicExponent() {
      return publicExponent;
    }
  }
}
