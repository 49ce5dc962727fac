// Stands in for Chilkat's Crypt2: symmetric encryption (AES, 3DES), hashes and HMACs as the caller sets them, done by System.Security.Cryptography.
using System;
using System.Security.Cryptography;

namespace Chilkat
{
    public class Crypt2 : IDisposable
    {
        private byte[] _key = new byte[0];
        private byte[] _iv = new byte[0];
        private byte[] _hmacKey = new byte[0];

        public string CryptAlgorithm { get; set; } = "aes";
        public string CipherMode { get; set; } = "cbc";
        public int KeyLength { get; set; } = 256;
        /// <summary>0 = PKCS#7, 3 = spaces, 4 = zero bytes (the schemes callers use).</summary>
        public int PaddingScheme { get; set; }
        public string EncodingMode { get; set; } = "base64";
        public string Charset { get; set; } = "utf-8";
        public string HashAlgorithm { get; set; } = "sha1";
        public string LastErrorText { get; private set; } = "";

        public byte[] SecretKey
        {
            get { return _key; }
            set { _key = value ?? new byte[0]; }
        }

        public void SetEncodedKey(string key, string encoding) { _key = Encoder.Decode(key, encoding); }
        public void SetEncodedIV(string iv, string encoding) { _iv = Encoder.Decode(iv, encoding); }
        public void SetHmacKeyString(string key) { _hmacKey = Encoder.TextEncoding(Charset).GetBytes(key ?? ""); }
        public void SetHmacKeyEncoded(string key, string encoding) { _hmacKey = Encoder.Decode(key, encoding); }

        public byte[] EncryptBytes(byte[] data) { return Transform(data, true); }
        public byte[] DecryptBytes(byte[] data) { return Transform(data, false); }
        public byte[] EncryptString(string text) { return Transform(Encoder.TextEncoding(Charset).GetBytes(text ?? ""), true); }
        public string EncryptStringENC(string text) { return Encoder.Encode(EncryptString(text), EncodingMode); }
        public string DecryptString(byte[] data) { return Encoder.TextEncoding(Charset).GetString(Transform(data, false)); }
        /// <summary>Text that does not decode in EncodingMode gives "" with the reason in LastErrorText.</summary>
        public string DecryptStringENC(string encoded)
        {
            byte[] data;
            try { data = Encoder.Decode(encoded, EncodingMode); }
            catch (FormatException ex) { LastErrorText = ex.Message; return ""; }
            return DecryptString(data);
        }

        public byte[] HashString(string text) { return Hash(Encoder.TextEncoding(Charset).GetBytes(text ?? "")); }
        public string HashStringENC(string text) { return Encoder.Encode(HashString(text), EncodingMode); }
        public byte[] HashBytes(byte[] data) { return Hash(data); }

        public string HmacStringENC(string text)
        {
            using (var hmac = HMAC.Create("HMAC" + HashName()))
            {
                hmac.Key = _hmacKey;
                return Encoder.Encode(hmac.ComputeHash(Encoder.TextEncoding(Charset).GetBytes(text ?? "")), EncodingMode);
            }
        }

        public void Dispose() { }

        private string HashName()
        {
            switch ((HashAlgorithm ?? "").ToLowerInvariant())
            {
                case "md5": return "MD5";
                case "sha256": return "SHA256";
                case "sha384": return "SHA384";
                case "sha512": return "SHA512";
                // Any other name, such as sha3-256 or ripemd160, which Chilkat supports, hashes as
                // SHA-1 here.
                default: return "SHA1";
            }
        }

        private byte[] Hash(byte[] data)
        {
            using (var h = System.Security.Cryptography.HashAlgorithm.Create(HashName())) return h.ComputeHash(data);
        }

        private SymmetricAlgorithm Algorithm()
        {
            string name = (CryptAlgorithm ?? "").ToLowerInvariant();
            SymmetricAlgorithm alg;
            int keyBytes;
            if (name == "3des") { alg = TripleDES.Create(); keyBytes = 24; }
            else if (name == "des") { alg = DES.Create(); keyBytes = 8; }
            else { alg = Aes.Create(); keyBytes = KeyLength / 8; }
            // Any mode but ecb, such as gcm, ctr or cfb, runs as CBC here, unlike Chilkat, which
            // supports those modes.
            alg.Mode = (CipherMode ?? "").ToLowerInvariant() == "ecb" ? System.Security.Cryptography.CipherMode.ECB : System.Security.Cryptography.CipherMode.CBC;
            // Every scheme but 0 turns off the library's padding; schemes 1 and 2, which Chilkat
            // fills per FIPS 81 or with random bytes, get zero bytes from Transform here.
            alg.Padding = PaddingScheme == 0 ? PaddingMode.PKCS7 : PaddingMode.None;
            // A short key or IV is filled with zero bytes, a long one cut, as the sizes demand.
            alg.Key = Fit(_key, keyBytes);
            alg.IV = Fit(_iv, alg.BlockSize / 8);
            return alg;
        }

        private byte[] Transform(byte[] data, bool encrypt)
        {
            LastErrorText = "";
            try
            {
                using (var alg = Algorithm())
                {
                    int block = alg.BlockSize / 8;
                    if (encrypt && PaddingScheme != 0 && data.Length % block != 0)
                    {
                        var padded = Fit(data, data.Length + block - data.Length % block);
                        if (PaddingScheme == 3) for (int i = data.Length; i < padded.Length; i++) padded[i] = (byte)' ';
                        data = padded;
                    }
                    using (var t = encrypt ? alg.CreateEncryptor() : alg.CreateDecryptor())
                    {
                        byte[] result = t.TransformFinalBlock(data, 0, data.Length);
                        if (!encrypt && PaddingScheme == 4) result = TrimEnd(result, 0);
                        if (!encrypt && PaddingScheme == 3) result = TrimEnd(result, (byte)' ');
                        return result;
                    }
                }
            }
            // A block that does not decrypt is a failed decrypt, whatever the runtime throws for it (Mono: ArgumentException
            // on a partial block).
            catch (Exception ex) when (ex is CryptographicException || !encrypt)
            {
                LastErrorText = ex.Message;
                return new byte[0];
            }
        }

        private static byte[] Fit(byte[] source, int length)
        {
            var result = new byte[length];
            Array.Copy(source, result, Math.Min(source.Length, length));
            return result;
        }

        private static byte[] TrimEnd(byte[] data, byte pad)
        {
            int n = data.Length;
            while (n > 0 && data[n - 1] == pad) n--;
            return Fit(data, n);
        }
    }
}
