using System;
using System.Globalization;
using System.Numerics;
using PaymentGateway;

/// <summary>
/// Asn1Integer as the key code's arbitrary-size number (RSA/DSA key parts): the value is held as
/// a BigInteger; ToByteArray() gives its big-endian two's complement bytes.
/// </summary>
internal partial class Asn1Integer {
  private BigInteger number;

  /// <summary>The number 1.</summary>
  internal static readonly Asn1Integer One = new Asn1Integer(BigInteger.One);

  private Asn1Integer(BigInteger value) : this() {
    number = value;
  }

  /// <summary>The number with the given sign (1, 0 or -1) and big-endian unsigned magnitude.</summary>
  public Asn1Integer(int signum, byte[] magnitude) : this() {
    number = FromBigEndian(magnitude, false);
    if (signum < 0) number = -number;
  }

  /// <summary>The number read from big-endian two's complement bytes.</summary>
  public Asn1Integer(byte[] value) : this() {
    number = FromBigEndian(value, true);
  }

  /// <summary>The number written in text in the given radix (10 or 16).</summary>
  public Asn1Integer(string text, int radix) : this() {
    if (radix == 16) number = BigInteger.Parse("0" + text, NumberStyles.HexNumber, CultureInfo.InvariantCulture);
    else if (radix == 10) number = BigInteger.Parse(text, CultureInfo.InvariantCulture);
    else throw new CodedException(101, "Unsupported radix: " + radix);
  }

  private static BigInteger FromBigEndian(byte[] data, bool signed) {
    if (data == null || data.Length == 0) return BigInteger.Zero;
    byte[] little = new byte[data.Length + (signed ? 0 : 1)];
    for (int index = 0; index < data.Length; index++) little[index] = data[data.Length - 1 - index];
    return new BigInteger(little);
  }

  /// <summary>Big-endian two's complement bytes, as few as hold the sign.</summary>
  public byte[] ToByteArray() {
    byte[] little = number.ToByteArray();
    Array.Reverse(little);
    return little;
  }

  /// <summary>this to the power exponent, modulo modulus.</summary>
  public Asn1Integer ModPow(Asn1Integer exponent, Asn1Integer modulus) {
    return new Asn1Integer(BigInteger.ModPow(number, exponent.number, modulus.number));
  }

  /// <summary>this modulo m, never negative.</summary>
  public Asn1Integer Mod(Asn1Integer m) {
    BigInteger result = BigInteger.Remainder(number, m.number);
    return new Asn1Integer(result.Sign < 0 ? result + m.number : result);
  }

  /// <summary>this minus value.</summary>
  public Asn1Integer Subtract(Asn1Integer value) {
    return new Asn1Integer(number - value.number);
  }

  /// <summary>The inverse of this modulo m.</summary>
  public Asn1Integer ModInverse(Asn1Integer m) {
    BigInteger a = BigInteger.Remainder(number, m.number), b = m.number, x0 = BigInteger.One, x1 = BigInteger.Zero;
    if (a.Sign < 0) a += m.number;
    while (b != 0) {
      BigInteger quotient = BigInteger.Divide(a, b), t = a - quotient * b;
      a = b; b = t;
      t = x0 - quotient * x1; x0 = x1; x1 = t;
    }
    if (a != BigInteger.One) throw new CodedException(280, "Value has no inverse.");
    return new Asn1Integer(x0.Sign < 0 ? x0 + m.number : x0);
  }

  /// <summary>The number written in the radix (16: upper-case hex digits, no leading zeros; else decimal).</summary>
  public string ToRadixString(int radix) {
    if (radix != 16) return number.ToString(CultureInfo.InvariantCulture);
    string text = BigInteger.Abs(number).ToString("X", CultureInfo.InvariantCulture).TrimStart('0');
    return (number.Sign < 0 ? "-" : "") + (text.Length == 0 ? "0" : text);
  }

  /// <summary>The number of bits in the number (without sign).</summary>
  public int BitLength() {
    BigInteger value = BigInteger.Abs(number);
    int bits = 0;
    while (value > 0) { value >>= 1; bits++; }
    return bits;
  }
}
