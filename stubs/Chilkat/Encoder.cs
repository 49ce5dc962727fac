// Part of the Chilkat stand-in: turns bytes to and from the encodings Chilkat names (hex, base64, ascii, utf-8 ...).
using System;
using System.Globalization;
using System.Text;

namespace Chilkat
{
    internal static class Encoder
    {
        internal static string Encode(byte[] data, string encoding)
        {
            switch ((encoding ?? "").ToLowerInvariant())
            {
                case "hex":
                case "base16":
                    var sb = new StringBuilder(data.Length * 2);
                    foreach (byte b in data) sb.Append(b.ToString("X2", CultureInfo.InvariantCulture));
                    return sb.ToString();
                case "base64":
                    return Convert.ToBase64String(data);
                case "base64url":
                    return Convert.ToBase64String(data).TrimEnd('=').Replace('+', '-').Replace('/', '_');
                // Names that Chilkat treats as binary encodings, such as base32 or qp, fall
                // through to here and are taken as a charset name, which Encoding.GetEncoding
                // rejects with ArgumentException.
                default:
                    return TextEncoding(encoding).GetString(data);
            }
        }

        internal static byte[] Decode(string text, string encoding)
        {
            text = text ?? "";
            switch ((encoding ?? "").ToLowerInvariant())
            {
                case "hex":
                case "base16":
                    var bytes = new byte[text.Length / 2];
                    for (int i = 0; i < bytes.Length; i++) bytes[i] = byte.Parse(text.Substring(i * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                    return bytes;
                case "base64":
                    return Convert.FromBase64String(text.Trim());
                case "base64url":
                    string s = text.Trim().Replace('-', '+').Replace('_', '/');
                    return Convert.FromBase64String(s.PadRight(s.Length + (4 - s.Length % 4) % 4, '='));
                default:
                    return TextEncoding(encoding).GetBytes(text);
            }
        }

        internal static Encoding TextEncoding(string charset)
        {
            switch ((charset ?? "").ToLowerInvariant())
            {
                case "ascii":
                case "us-ascii":
                case "ansi":
                case "windows-1252":
                    return Encoding.GetEncoding(1252);
                case "":
                case "utf8":
                case "utf-8":
                    return new UTF8Encoding(false);
                default:
                    return Encoding.GetEncoding(charset);
            }
        }
    }
}
