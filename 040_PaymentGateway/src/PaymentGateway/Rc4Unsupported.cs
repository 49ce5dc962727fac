/*
 * RC4 entry points that both always throw, whatever their input, with a message that ties RC4
 * support to UseCryptoAPI.
 */
namespace PaymentGateway {
using System;
#pragma warning disable 1591

  internal sealed class Rc4Unsupported {
    public static byte[] Rc4Encrypt(byte[] data, byte[] key)   {
      throw new Exception("RC4 is not supported unless UseCryptoAPI is true.");
    }

    public static byte[] Rc4Decrypt(byte[] data, byte[] key)   {
      throw new Exception("RC4 is not supported unless UseCryptoAPI is true.");
    }

  }
  #pragma warning restore 1591
}
