namespace PaymentGateway {
    using System;
    using System.IO;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Security.Authentication;
    using System.Security.Cryptography;
    using System.Security.Cryptography.X509Certificates;
    using System.Runtime.CompilerServices;
    using System.Threading;
    #if !MONO
        using System.Security.Authentication.ExtendedProtection;
    #endif

    internal sealed class TlsUtilities {
        public static byte[] MasterSecretLabel = BufferUtil.ToLatin1Bytes("master secret");
        public static byte[] ClientFinishedLabel = BufferUtil.ToLatin1Bytes("client finished");
        public static byte[] ServerFinishedLabel = BufferUtil.ToLatin1Bytes("server finished");
        public static byte[] KeyExpansionLabel = BufferUtil.ToLatin1Bytes("key expansion");
        public static byte[] ClientWriteKeyLabel = BufferUtil.ToLatin1Bytes("client write key");
        public static byte[] ServerWriteKeyLabel = BufferUtil.ToLatin1Bytes("server write key");
        public static byte[] IvBlockLabel = BufferUtil.ToLatin1Bytes("IV block");
        public static byte[] ClientLabel = BufferUtil.ToLatin1Bytes("CLNT");
        public static byte[] ServerLabel = BufferUtil.ToLatin1Bytes("SRVR");
        public static uint NoErrorCode = 0U;
        public static uint FirstErrorCode = 2148204801U;
        public static uint LastErrorCode = 2148204809U;
        internal static byte[] ConcatBytes(byte[] first, byte[] second) {
            byte[] result = new byte[first.Length + second.Length];
            TimeHelper.SafeCopy(first, 0, result, 0, first.Length);
            TimeHelper.SafeCopy(second, 0, result, first.Length, second.Length);
            return result;
        }

        internal static byte[] ConcatBytes(byte[] first, byte[] second, byte[] third) {
            byte[] result = new byte[(first.Length + second.Length) + third.Length];
            TimeHelper.SafeCopy(first, 0, result, 0, first.Length);
            TimeHelper.SafeCopy(second, 0, result, first.Length, second.Length);
            TimeHelper.SafeCopy(third, 0, result, first.Length + second.Length, third.Length);
            return result;
        }

        internal static string GetAlertName(int alert) {
            switch (alert) {
                case 0:
                    return "CLOSE_NOTIFY";
                case 10:
                    return "UNEXPECTED_MESSAGE";
                case 20:
                    return "BAD_RECORD_MAC";
                case 21:
                    return "DECRYPTION_FAILED";
                case 22:
                    return "RECORD_OVERFLOW";
                case 30:
                    return "DECOMPRESSION_FAILURE";
                case 40:
                    return "HANDSHAKE_FAILURE";
                case 41:
                    return "NO_CERTIFICATE_RESERVED";
                case 42:
                    return "BAD_CERTIFICATE";
                case 43:
                    return "UNSUPPORTED_CERTIFICATE";
                case 44:
                    return "CERTIFICATE_REVOKED";
                case 45:
                    return "CERTIFICATE_EXPIRED";
                case 46:
                    return "CERTIFICATE_UNKNOWN";
                case 47:
                    return "ILLEGAL_PARAMETER";
                case 48:
                    return "UNKNOWN_CA";
                case 49:
                    return "ACCESS_DENIED";
                case 50:
                    return "DECODE_ERROR";
                case 51:
                    return "DECRYPT_ERROR";
                case 60:
                    return "EXPORT_RESTRICTION_RESERVED";
                case 70:
                    return "PROTOCOL_VERSION";
                case 71:
                    return "INSUFFICIENT_SECURITY";
                case 80:
                    return "INTERNAL_ERROR";
                case 90:
                    return "USER_CANCELED";
                case 100:
                    return "NO_RENEGOTIATION";
                default:
                    return "UNKOWN_ALERT";
            }
        }

        internal static bool IsUnknownContentType(byte contentType) {
            if (contentType < 20 || contentType > 23) {
                return false;
            }
            return true;
        }

        internal static int ParseHex(string text) {
            return Convert.ToInt32(text, 16);
        }

        internal static bool IsSeparatorChar(char ch) {
            if ((ch == ',' || ch == '=' || ch == '+' || ch == '<' || ch == '>' || ch == '#' || ch == ':' || ch == ';' || ch == '\\')|| ch == '\"') {
                return true;
            }
            return false;
        }
        
        internal static ObjectList ParseSubjectList(string subject) {
            string current = "";
            ObjectList parts = new ObjectList();
            bool escaped = false;
            bool quoted = false;
            string hex = "";
            int index;
            for (index = 0; index < subject.Length; index++) {
                char ch = subject[index];
                if (quoted) {
                    if (escaped) {
                        current = current + ch;
                        escaped = false;
                    }
                    else if (ch == '\\') {
                        escaped = true;
                    }
                    else if (ch == '\"') {
                        quoted = false;
                    }
                    else {
                        current = current + ch;
                    }
                }
                else if (escaped) {
                    if (TlsUtilities.IsSeparatorChar(ch)) {
                        current = current + ch;
                        escaped = false;
                    }
                    else if (hex.Length == 0) {
                        hex = hex + ch;
                    }
                    else {
                        hex = hex + ch;
                        current = current + (char)TlsUtilities.ParseHex(hex);
                        escaped = false;
                    }
                }
                else if (ch == ',') {
                    parts.Add(current.Trim());
                    current = "";
                }
                else if (ch == '\\') {
                    escaped = true;
                    hex = "";
                }
                else if (ch == '\"') {
                    quoted = true;
                }
                else {
                    current = current + ch;
                }
            }
            if (current.Length > 0) {
                parts.Add(current.Trim());
            }
            return parts;
        }
        
        internal static bool MatchesCommonName(string subject, string host) {
            ObjectList parts = TlsUtilities.ParseSubjectList(subject);
            int index;
            for (index = 0; index < parts.Size(); index = index + 1) {
                string part = ((string)parts.ItemAt(index)).ToLower();
                if (part.StartsWith("cn=")) {
                    return PatternMatcher.IsMatch(host, BufferUtil.SubstringFrom(part, 3), true);
                }
            }

            return false;
        }
    }
}

namespace PaymentGateway {
    using System;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Security.Authentication;
    using System.Security.Cryptography;
    using System.Security.Cryptography.X509Certificates;
    using System.Runtime.ConstrainedExecution;
    using System.Threading;
    #if !MONO
        using System.Security.Authentication.ExtendedProtection;
    #endif

    internal sealed class TlsHandshakeContext {
		#region FIELDS

        public bool IsClient = true;
        public bool IsResumed = false;
        public short Version;
        public short CipherSuite;
        public byte[] SessionId;
        public byte[] ServerRandom;
        public byte[] ClientRandom;
        public Certificate2 PeerCertificate = null;
        public int PrfAlgorithm = 0;

        public byte[] SessionHash;
        public Certificate2 LocalCertificate = null;
        private bool hasRsaParameters = false;
        private System.Security.Cryptography.RSAParameters rsaParameters;

        public CipherState ClientCipherState = new CipherState();
        public CipherState ServerCipherState = new CipherState();
        public TlsConnection Transport;

        private static object ephemeralLock = new object();
        private static System.Security.Cryptography.RSAParameters ephemeralRsaParameters;
        private static bool ephemeralGenerated = false;

		#endregion

		#region METHODS

        public bool IsSsl3() {
            return (this.Version == 768);
        }

        public bool IsTls10OrLater() {
            return (this.Version >= 769);
        }

        public bool IsTls11OrLater() {
            return (this.Version >= 770);
        }

        public bool IsTls12() {
            return (this.Version == 771);
        }

        public bool IsWriteReady() {
            return this.ServerCipherState.HasKey();
        }

        public bool IsReadReady() {
            return this.ClientCipherState.HasKey();
        }

        public void SetRsaParameters(System.Security.Cryptography.RSAParameters parameters) {
            this.rsaParameters = parameters;
            this.hasRsaParameters = true;
        }

        public int GetKeyBits() {
            if (this.Transport != null) {
                return this.Transport.GetKeyExchangeBits();
            }
            if (this.UsesLargeRsaKey()) {
                return 512;
            }
            System.Security.Cryptography.RSAParameters parameters;
            try {
                if (this.IsClient) {
                    parameters = this.GetRsaPublicParameters(this.PeerCertificate);
                }
                else {
                    parameters = this.GetRsaPrivateParameters(this.LocalCertificate);
                }

                Asn1Integer modulus = new Asn1Integer(1, parameters.Modulus);
                int bits = modulus.BitLength();
                return bits;
            }
            catch (Exception) {
                return 0;
            }
        }

        public void SetWriteKeys(byte[] key, byte[] secret) {
            if (this.IsClient) {
                this.ServerCipherState.SetKey(key, secret);
                return;
            }

            this.ClientCipherState.SetKey(key, secret);
        }

        public void SetReadKeys(byte[] key, byte[] secret) {
            if (this.IsClient) {
                this.ClientCipherState.SetKey(key, secret);
                return;
            }

            this.ServerCipherState.SetKey(key, secret);
        }

        public void InitializeCipherStates(byte[] first, byte[] second) {
            if (this.IsClient) {
                this.ClientCipherState.SetIV(second);
                this.ServerCipherState.SetIV(first);
                return;
            }

            this.ClientCipherState.SetIV(first);
            this.ServerCipherState.SetIV(second);
        }

        public void SelectPrfAlgorithm() {
            this.PrfAlgorithm = this.ClientCipherState.suite.GetPrfAlgorithm(this.Version);
        }

        public byte[] ComputeHandshakeHash(byte[] data) {
            if (this.PrfAlgorithm == 1) {
                return AlgorithmHelper.CreateHash("SHA256").ComputeHash(data);
            }
            if (this.PrfAlgorithm == 0) {
                return AlgorithmHelper.CreateHash("MD5SHA1").ComputeHash(data);
            }
            throw new CodedException(276, "Unsupported TLS version.");
        }

        public byte[] GetFinishedLabel(bool local) {
            if (!local) {
                if (this.IsSsl3()) {
                    if (!this.IsClient) {
                        return TlsUtilities.ClientLabel;
                    }
                    return TlsUtilities.ServerLabel;
                }
                else {
                    if (!this.IsClient) {
                        return TlsUtilities.ClientFinishedLabel;
                    }
                    return TlsUtilities.ServerFinishedLabel;
                }
            }

            if (this.IsSsl3()) {
                if (!this.IsClient) {
                    return TlsUtilities.ServerLabel;
                }
                return TlsUtilities.ClientLabel;
            }
            else {
                if (!this.IsClient) {
                    return TlsUtilities.ServerFinishedLabel;
                }
                return TlsUtilities.ClientFinishedLabel;
            }
        }

        public SessionState CreateSecurityParameters() {
            return new SessionState(this.SessionId, this.ServerRandom);
        }

        public void CopyFrom(TlsHandshakeContext other) {
            this.ClientRandom = other.ClientRandom;
            this.CipherSuite = other.CipherSuite;
            this.IsResumed = other.IsResumed;
            this.ServerRandom = other.ServerRandom;
            this.rsaParameters = other.rsaParameters;
            this.hasRsaParameters = other.hasRsaParameters;
            this.LocalCertificate = other.LocalCertificate;
            this.PeerCertificate = other.PeerCertificate;
            this.Version = other.Version;
            this.SessionHash = other.SessionHash;
            this.SessionId = other.SessionId;
            this.PrfAlgorithm = other.PrfAlgorithm;
        }

        public bool UsesLargeRsaKey() {
            if (!this.ClientCipherState.suite.IsExport()) {
                return false;
            }
            if (this.LocalCertificate == null) {
                return true;
            }
            try {
                System.Security.Cryptography.RSAParameters parameters = this.GetRsaPrivateParameters(this.LocalCertificate);
                Asn1Integer modulus = new Asn1Integer(1, parameters.Modulus);
                if (modulus.BitLength() > 512) {
                    return true;
                }
                return false;
            }
            catch (CryptographicException) {
                return true;
            }
        }

        public static System.Security.Cryptography.RSAParameters GetEphemeralRsaParameters() {
            object lockObject;
            System.Security.Cryptography.RSA rsa;
            if (!ephemeralGenerated) {
                Monitor.Enter(lockObject = ephemeralLock);
                try {
                    if (!ephemeralGenerated) {
                        rsa = ((System.Security.Cryptography.RSA)AlgorithmHelper.CreateAsymmetric("RSA"));
                        AlgorithmHelper.SetAsymmetricKeySize(((System.Security.Cryptography.AsymmetricAlgorithm)rsa), 512);
                        ephemeralRsaParameters = rsa.ExportParameters(true);
                        ephemeralGenerated = true;
                    }
                }
                finally {
                    Monitor.Exit(lockObject);
                }
            }

            return ephemeralRsaParameters;
        }

        public byte[] ComputePrf(byte[] secret, byte[] label, byte[] seed, int length) {
            byte[] fullSeed = seed;
            if (label.Length > 0) {
                fullSeed = TlsUtilities.ConcatBytes(label, seed);
            }

            return this.ComputePrfOutput(secret, fullSeed, length);
        }

        public byte[] ComputePrfOutput(byte[] secret, byte[] seed, int length) {
            if (this.IsSsl3()) {
                return this.ComputeSsl3Prf(secret, seed, length);
            }
            if (this.PrfAlgorithm == 1) {
                return this.ComputeTls12Prf(secret, seed, length);
            }

            return this.ComputeTls10Prf(secret, seed, length);
        }

        public byte[] ComputeTls12Prf(byte[] secret, byte[] seed, int length) {
            HmacBase hmac = new HmacSha256(secret);
            return this.ComputeHmacPrf(hmac, seed, length);
        }

        public byte[] ComputeTls10Prf(byte[] secret, byte[] seed, int length) {
            int secretLength = secret.Length;
            int halfLength = ((int)Math.Ceiling(((double)secretLength) / 2));
            byte[] firstHalf = new byte[halfLength];
            byte[] secondHalf = new byte[halfLength];
            TimeHelper.SafeCopy(secret, 0, firstHalf, 0, halfLength);
            TimeHelper.SafeCopy(secret, secretLength - halfLength, secondHalf, 0, halfLength);
            HmacBase md5Hmac = new Md5Hmac(firstHalf);
            HmacBase sha1Hmac = new HmacSha1(secondHalf);
            byte[] md5Output = this.ComputeHmacPrf(md5Hmac, seed, length);
            byte[] sha1Output = this.ComputeHmacPrf(sha1Hmac, seed, length);
            byte[] result = new byte[md5Output.Length];
            int index;
            for (index = 0; index < result.Length; index = index + 1) {
                result[index] = ((byte)(md5Output[index] ^ sha1Output[index]));
            }

            return result;
        }

        public byte[] ComputeSsl3Prf(byte[] secret, byte[] seed, int length) {
            System.Security.Cryptography.HashAlgorithm md5 = System.Security.Cryptography.HashAlgorithm.Create("MD5");
            System.Security.Cryptography.HashAlgorithm sha1 = System.Security.Cryptography.HashAlgorithm.Create("SHA1");
            byte letter = 65;
            byte[] output = new byte[length];
            byte[] prefix = new byte[100];
            int prefixLength = 1;
            int remaining = output.Length;
            int offset = 0;
            while (remaining > 0) {
                int index;
                for (index = 0; index < prefixLength; index = index + 1) {
                    prefix[index] = letter;
                }

                sha1.Initialize();
                sha1.TransformBlock(prefix, 0, prefixLength, prefix, 0);
                sha1.TransformBlock(secret, 0, secret.Length, secret, 0);
                sha1.TransformFinalBlock(seed, 0, seed.Length);
                byte[] innerHash = AlgorithmHelper.GetHashValue(sha1);
                md5.Initialize();
                md5.TransformBlock(secret, 0, secret.Length, secret, 0);
                md5.TransformFinalBlock(innerHash, 0, innerHash.Length);
                byte[] block = AlgorithmHelper.GetHashValue(md5);
                TimeHelper.SafeCopy(block, 0, output, offset, Math.Min(block.Length, remaining));
                remaining -= block.Length;
                offset += block.Length;
                ++prefixLength;
                ++letter;
            }

            return output;
        }

        public byte[] ComputeHmacPrf(HmacBase hmac, byte[] seed, int length) {
            byte[] output = new byte[length];
            byte[] previous = seed;
            int hashLength = hmac.HashSize / 8;
            byte[] buffer = new byte[hashLength + seed.Length];
            TimeHelper.SafeCopy(seed, 0, buffer, hashLength, seed.Length);
            int remaining = length;
            int offset = 0;
            while (remaining > 0) {
                byte[] current = ((byte[])hmac.ComputeHash(previous).Clone());
                TimeHelper.SafeCopy(current, 0, buffer, 0, current.Length);
                byte[] block = ((byte[])hmac.ComputeHash(buffer).Clone());
                int count = Math.Min(block.Length, remaining);
                TimeHelper.SafeCopy(block, 0, output, offset, count);
                offset += count;
                remaining -= count;
                previous = current;
            }

            return output;
        }

        public void WriteEncryptedPreMaster(byte[] preMaster, TlsReader writer) {
            Certificate2 certificate = this.PeerCertificate;
            byte[] encrypted = null;
            if (certificate.GetKeyType() == 1) {
                encrypted = AlgorithmHelper.RsaEncrypt(this.GetRsaPublicParameters(certificate), preMaster, false);
                int length = encrypted.Length;
                if (this.IsTls10OrLater()) {
                    writer.WriteUInt16(length);
                }

                writer.WriteRaw(encrypted, encrypted.Length - length, length);
                return;
            }

            throw new CodedException(278, "Public Key Encryption only supported with RSA certificates");
        }

        public byte[] EncryptPreMaster(byte[] data) {
            Certificate2 certificate = this.LocalCertificate;
            if (certificate.GetKeyType() == 1) {
                System.Security.Cryptography.RSAParameters parameters = this.UsesLargeRsaKey() ? GetEphemeralRsaParameters() : this.GetRsaPrivateParameters(certificate);
                return TlsHandshakeContext.StripLeadingZero(AlgorithmHelper.RsaDecrypt(parameters, data, false));
            }

            throw new CodedException(278, "Public Key Encryption only supported with RSA certificates");
        }

        public bool VerifySignature(byte[] data, byte[] signature, string hashName) {
            return this.VerifyCertificateSignature(this.PeerCertificate, data, signature, hashName);
        }

        public bool VerifyCertificateSignature(Certificate2 certificate, byte[] data, byte[] signature, string hashName) {
            if (certificate.GetKeyType() == 1) {
                return AlgorithmHelper.RsaVerify(this.GetRsaPublicParameters(certificate), signature, data, hashName);
            }

            Asn1Reader reader = new Asn1Reader(signature);
            reader.TrimToElement();
            byte[] rawSignature = TlsUtilities.ConcatBytes(TlsHandshakeContext.StripLeadingZero(reader.ReadValueBytes()), TlsHandshakeContext.StripLeadingZero(reader.ReadValueBytes()));
            return AlgorithmHelper.DsaVerify(this.GetDsaPublicParameters(certificate), rawSignature, data, hashName);
        }

        public byte[] SignHandshakeHash(byte[] data) {
            Certificate2 certificate = this.LocalCertificate;
            if (certificate.GetKeyType() == 1) {
                return TlsHandshakeContext.StripLeadingZero(AlgorithmHelper.RsaSign(this.GetRsaPrivateParameters(certificate), data, this.PrfAlgorithm == 1 ? "SHA256" : "MD5SHA1"));
            }

            byte[] signature = AlgorithmHelper.DsaSign(this.GetDsaPrivateParameters(certificate), data, "SHA1");
            byte[] r = new byte[20];
            byte[] s = new byte[signature.Length - r.Length];
            TimeHelper.SafeCopy(signature, 0, r, 0, r.Length);
            TimeHelper.SafeCopy(signature, r.Length, s, 0, s.Length);
            Asn1Reader writer = new Asn1Reader();
            writer.SetSequenceTag();
            writer.WriteTaggedBytes(r, 2);
            writer.WriteTaggedBytes(s, 2);
            return writer.GetEncodedBytes();
        }

        public static byte[] StripLeadingZero(byte[] data) {
            if (data[0] == 0) {
                byte[] result = new byte[data.Length - 1];
                TimeHelper.SafeCopy(data, 1, result, 0, result.Length);
                return result;
            }

            return data;
        }

        private System.Security.Cryptography.RSAParameters GetRsaPrivateParameters(Certificate2 certificate) {
            if (certificate == null) {
                throw new CodedException(278, "Have no Certificate to get private keys from");
            }

            System.Security.Cryptography.RSAParameters result = new System.Security.Cryptography.RSAParameters();
            IBlockSource key = ((IBlockSource)certificate.GetRsaKey());
            result.Modulus = this.ToUnsignedBytes(key.GetNode());
            result.D = this.ToUnsignedBytes(key.SecondValue());
            if (key is IBlockStore) {
                IBlockStore fullKey = ((IBlockStore)key);
                result.Exponent = this.ToUnsignedBytes(fullKey.GetNodeD());
                result.P = this.ToUnsignedBytes(fullKey.GetNodeE());
                result.Q = this.ToUnsignedBytes(fullKey.GetNodeF());
                result.DP = this.ToUnsignedBytes(fullKey.GetNodeG());
                result.DQ = this.ToUnsignedBytes(fullKey.GetNodeH());
                result.InverseQ = this.ToUnsignedBytes(fullKey.GetNodeI());
            }

            return result;
        }

        private System.Security.Cryptography.RSAParameters GetRsaPublicParameters(Certificate2 certificate) {
            if (certificate == null || certificate.GetKeyType() != 1) {
                throw new CodedException(278, "No RSA Public Key Available");
            }
            if (this.hasRsaParameters) {
                return this.rsaParameters;
            }

            IBlockCursor key = ((IBlockCursor)certificate.GetDsaKey());
            System.Security.Cryptography.RSAParameters result = new System.Security.Cryptography.RSAParameters();
            if (key != null) {
                result.Modulus = this.ToUnsignedBytes(key.GetNode());
                result.Exponent = this.ToUnsignedBytes(key.PublicExponent());
            }

            return result;
        }

        private System.Security.Cryptography.DSAParameters GetDsaPrivateParameters(Certificate2 certificate) {
            if (certificate == null) {
                throw new CodedException(278, "Have no Certificate to get private keys from");
            }

            IBlockReader key = ((IBlockReader)certificate.GetRsaKey());
            System.Security.Cryptography.DSAParameters result = new System.Security.Cryptography.DSAParameters();
            if (key != null) {
                result.X = this.ToUnsignedBytes(key.PrivateValue());
            }
            INodeSet domain = null;
            if (key != null) {
                domain = key.CreateBlockSet();
            }

            if (domain != null) {
                result.P = this.ToUnsignedBytes(domain.GetNodeA());
                result.G = this.ToUnsignedBytes(domain.GetNodeC());
                result.Q = this.ToUnsignedBytes(domain.GetNodeB());
            }

            return result;
        }

        private System.Security.Cryptography.DSAParameters GetDsaPublicParameters(Certificate2 certificate) {
            if (certificate == null || certificate.GetKeyType() != 2) {
                throw new CodedException(278, "No DSA Public Key Available");
            }

            IBlockWriter key = ((IBlockWriter)certificate.GetDsaKey());
            if (key != null) {
                System.Security.Cryptography.DSAParameters result = new System.Security.Cryptography.DSAParameters();
                if (key != null) {
                    result.Y = this.ToUnsignedBytes(key.PublicValue());
                }
                INodeSet domain = null;
                if (key != null) {
                    domain = key.CreateBlockSet();
                }

                if (domain != null) {
                    result.P = this.ToUnsignedBytes(domain.GetNodeA());
                    result.G = this.ToUnsignedBytes(domain.GetNodeC());
                    result.Q = this.ToUnsignedBytes(domain.GetNodeB());
                }

                return result;
            }

            throw new CodedException(278, "No DSA Public Key Available");
        }

        private byte[] ToUnsignedBytes(Asn1Integer value) {
            if (value == null) {
                return null;
            }

            return TlsHandshakeContext.StripLeadingZero(new Asn1Integer(1, value.ToByteArray()).ToByteArray());
        }

		#endregion
    }

    internal sealed class Md5Hmac : HmacBase {
        #region METHODS

        public Md5Hmac(byte[] key) : base("MD5", key) {
        }

        protected override System.Security.Cryptography.HashAlgorithm CreateHashAlgorithm(string name) {
            return AlgorithmHelper.CreateHash(name);
        }

		#endregion
    }
}
