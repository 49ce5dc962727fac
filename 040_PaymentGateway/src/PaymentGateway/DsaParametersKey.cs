/*
 * Builds a DSA key from a .NET DSAParameters structure by copying P, Q, G, Y and X into big
 * integers and handing them to ImportKey.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class DsaParametersKey : DsaKeyBase {
    
    public DsaParametersKey(System.Security.Cryptography.DSAParameters parameters, string provider)   {
      try {
        // A null or empty array leaves its field null. ImportKey then rejects a missing P, Q or G,
        // and derives Y when only X is given.
        if (parameters.P != null && parameters.P.Length > 0) PrimeP = new Asn1Integer(1, parameters.P);
        if (parameters.Q != null && parameters.Q.Length > 0) PrimeQ = new Asn1Integer(1, parameters.Q);
        if (parameters.G != null && parameters.G.Length > 0) Generator = new Asn1Integer(1, parameters.G);
        if (parameters.Y != null && parameters.Y.Length > 0) PublicValue = new Asn1Integer(1, parameters.Y);
        if (parameters.X != null && parameters.X.Length > 0) PrivateValue = new Asn1Integer(1, parameters.X);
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
