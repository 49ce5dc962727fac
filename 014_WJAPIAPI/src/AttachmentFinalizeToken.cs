using System;
using System.Security.Cryptography;
using System.Text;
using System.Web.Security;

namespace WJAPI.API
{
    /// <summary>
    /// Stateless signed token that authorizes the AIAttachment finalize action
    /// for one companyKey/userKey/entity/entityKey/s3Key combination.
    ///
    /// The payload is protected with <see cref="MachineKey"/> under a fixed set
    /// of purposes, so any change to the machineKey invalidates all in-flight
    /// tokens automatically.
    /// </summary>
    internal static class AttachmentFinalizeToken
    {
        /// <summary>
        /// This is the default lifetime in minutes. TryVerify rejects a token at or after its
        /// expiry.
        /// </summary>
        internal const int DEFAULT_EXPIRY_MINUTES = 15;

        // MachineKey purposes that scope these tokens; changing them invalidates outstanding tokens.
        private static readonly string[] _purposes = { "WJAPI", "AttachmentFinalize", "v1" };

        /// <summary>
        /// Build a protected finalize token carrying the claims and an expiry time.
        /// </summary>
        public static string Mint(
            long companyKey,
            long userKey,
            string entity,
            long entityKey,
            string s3Key,
            int expiryMinutes = DEFAULT_EXPIRY_MINUTES)
        {
            // Strings must be non-empty and keys positive, so a token is never minted with a
            // missing claim.
            if (string.IsNullOrEmpty(entity))
                throw new ArgumentException("entity required");
            if (string.IsNullOrEmpty(s3Key))
                throw new ArgumentException("s3Key required");
            if (entityKey <= 0)
                throw new ArgumentException("entityKey required");
            if (companyKey <= 0)
                throw new ArgumentException("companyKey required");
            if (userKey <= 0)
                throw new ArgumentException("userKey required");

            // Expiry is stored in whole Unix seconds. For example, now = 1,000,000 plus 15 minutes
            // gives 1,000,900.
            long expiresUnix = DateTimeOffset.UtcNow.AddMinutes(expiryMinutes).ToUnixTimeSeconds();

            // The field order must match the parsing in TryVerify, which requires exactly seven
            // '|'-separated parts. An entity or s3Key containing '|' yields more parts, and such a
            // token does not verify.
            var payload = string.Join("|", new[]
            {
                "v1",
                companyKey.ToString(),
                userKey.ToString(),
                entity,
                entityKey.ToString(),
                s3Key,
                expiresUnix.ToString()
            });

            var bytes = Encoding.UTF8.GetBytes(payload);
            // The same purposes array must be passed to Unprotect, or the bytes will not
            // unprotect.
            var protectedBytes = MachineKey.Protect(bytes, _purposes);
            // base64url without padding lets the token travel in URLs and form fields unescaped.
            return Base64UrlEncode(protectedBytes);
        }

        /// <summary>
        /// Verify and decode a token. Returns the embedded claims on success;
        /// returns null on any failure (malformed, expired, wrong signature,
        /// wrong key). The caller MUST treat null as "do not trust".
        /// </summary>
        public static Claims TryVerify(string token)
        {
            // Every failure returns null rather than throwing, so the caller needs a single null
            // check.
            if (string.IsNullOrEmpty(token)) return null;

            byte[] protectedBytes;
            try { protectedBytes = Base64UrlDecode(token); }
            catch { return null; }

            byte[] bytes;
            // Unprotect throws on altered bytes or different purposes. That case is treated the
            // same as a malformed token.
            try { bytes = MachineKey.Unprotect(protectedBytes, _purposes); }
            catch { return null; }

            if (bytes == null) return null;

            var payload = Encoding.UTF8.GetString(bytes);
            var parts = payload.Split('|');
            // Parts are, in order: version, companyKey, userKey, entity, entityKey, s3Key, expiry.
            if (parts.Length != 7) return null;
            if (!string.Equals(parts[0], "v1", StringComparison.Ordinal)) return null;

            long companyKey, userKey, entityKey, expiresUnix;
            if (!long.TryParse(parts[1], out companyKey)) return null;
            if (!long.TryParse(parts[2], out userKey)) return null;
            if (!long.TryParse(parts[4], out entityKey)) return null;
            if (!long.TryParse(parts[6], out expiresUnix)) return null;

            var expiresUtc = DateTimeOffset.FromUnixTimeSeconds(expiresUnix).UtcDateTime;
            // An expiry equal to the current second already counts as expired.
            if (expiresUtc <= DateTime.UtcNow) return null;

            return new Claims
            {
                CompanyKey = companyKey,
                UserKey    = userKey,
                Entity     = parts[3],
                EntityKey  = entityKey,
                S3Key      = parts[5],
                ExpiresUtc = expiresUtc
            };
        }

        public class Claims
        {
            public long CompanyKey;
            public long UserKey;
            public string Entity;
            public long EntityKey;
            public string S3Key;
            public DateTime ExpiresUtc;
        }

        // ---------------------------------------------------------------
        // Helpers — base64url w/o padding (URL-safe, same flavor as JWT)
        // ---------------------------------------------------------------

        private static string Base64UrlEncode(byte[] bytes)
        {
            // For example, standard "ab+/==" becomes "ab-_".
            return Convert.ToBase64String(bytes)
                .TrimEnd('=')
                .Replace('+', '-')
                .Replace('/', '_');
        }

        private static byte[] Base64UrlDecode(string s)
        {
            string t = s.Replace('-', '+').Replace('_', '/');
            // Padding is restored from the length remainder; for example, 22 characters gives 2,
            // so "==" is added. A remainder of 1 makes FromBase64String throw, which TryVerify
            // turns into null.
            switch (t.Length % 4)
            {
                case 2: t += "=="; break;
                case 3: t += "=";  break;
            }
            return Convert.FromBase64String(t);
        }
    }
}
