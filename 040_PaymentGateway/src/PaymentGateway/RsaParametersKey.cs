/*
 * Builds an RSA key from a .NET RSAParameters structure by copying the exponent, modulus, D, P, Q
 * and InverseQ into big integers before calling ImportKey.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class RsaParametersKey : RsaKeyBase {
    
    public RsaParametersKey(System.Security.Cryptography.RSAParameters parameters, string provider)   {
      try {
        // A null or empty array leaves its field null. DP and DQ are never copied, so ImportKey
        // derives them when Exponent, P and Q are present. With Exponent present but D absent, the
        // result is a public-only key.
        if (parameters.Exponent != null && parameters.Exponent.Length > 0) PublicExponent = new Asn1Integer(1, parameters.Exponent);
        if (parameters.Modulus != null && parameters.Modulus.Length > 0) Modulus = new Asn1Integer(1, parameters.Modulus);
        if (parameters.D != null && parameters.D.Length > 0) PrivateExponent = new Asn1Integer(1, parameters.D);
        if (parameters.P != null && parameters.P.Length > 0) Prime1 = new Asn1Integer(1, parameters.P);
        if (parameters.Q != null && parameters.Q.Length > 0) Prime2 = new Asn1Integer(1, parameters.Q);
        if (parameters.InverseQ != null && parameters.InverseQ.Length > 0) Coefficient = new Asn1Integer(1, parameters.InverseQ);
      }
      catch (Exception) {
        string message = "Error decoding key: password was incorrect.";
        throw new CodedException(280, message);
      }
      ImportKey(provider);
    }
  }
  #pragma warning restore 1591
}
