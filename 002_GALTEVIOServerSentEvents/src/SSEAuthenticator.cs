/*
 * Checks the caller of a request by reading the cookie "a", decrypting its hex text with AES in
 * CBC mode and splitting the result on '|'. Field 1 is the user key, field 2 the company key and
 * field 3 an expiry time. AuthenticateRequest is the entry point and hands the cookie value to
 * ParseAuth. Dispose releases the crypto object made in the constructor.
 */
using System;
using Chilkat;
using System.Web;

namespace GALTEVIO.ServerSentEvents
{
    class SSEAuthenticator
    {
        Chilkat.Crypt2 crypt;

        public SSEAuthenticator()
        {
            Chilkat.Global glob = new Chilkat.Global();
            glob.UnlockBundle("CHILKAT_UNLOCK_CODE");
            crypt = new Chilkat.Crypt2();
        }


        /// <summary>
        /// Gives an empty string for null or empty input; otherwise it sets the cipher settings
        /// again on every call before decrypting.
        /// </summary>
        private string Decrypt(string Source)
        {
            if (!String.IsNullOrEmpty(Source))
            {
                crypt.CryptAlgorithm = "aes";
                crypt.CipherMode = "cbc";
                crypt.KeyLength = 128;
                crypt.PaddingScheme = 0;
                crypt.SetEncodedIV("", "ascii");
                crypt.SetEncodedKey("ENCRYPTION_KEY", "ascii");
                crypt.EncodingMode = "hex";

                return crypt.DecryptStringENC(Source);
            }
            else { return ""; }
        }

        public Boolean AuthenticateRequest(HttpContext context, ref uint userKey, ref uint companyKey)
        {
            HttpCookie accessCookie = context.Request.Cookies.Get("a");

            if (accessCookie != null)
            {
                return ParseAuth(accessCookie.Value, ref userKey, ref companyKey);
            }
            else
            {
                companyKey = userKey = 0;
                return false;
            }
        }



        /// <summary>
        /// Needs at least four fields. Field 0 is not read, and the result is true only when the
        /// expiry is later than the current UTC time. For example, "x|12|34|&lt;future time&gt;"
        /// returns true with userKey 12 and companyKey 34.
        /// </summary>
        public Boolean ParseAuth(String auth, ref uint userKey, ref uint companyKey)
        {
            string[] decrypted;
            string decrypString;

            decrypString = Decrypt(auth);
            
            if (!String.IsNullOrEmpty(decrypString))
            {
                decrypted = decrypString.Split('|');
                if (decrypted.Length < 4) { return false; }
                if (UInt32.TryParse(decrypted[1], out userKey) &&
                    UInt32.TryParse(decrypted[2], out companyKey))
                {
                    DateTime expiresOn;
                    // If the date does not parse, control falls through to reset both keys to 0
                    // and return false.
                    if(DateTime.TryParse(decrypted[3], out expiresOn)) return expiresOn > DateTime.Now.ToUniversalTime();
                }
            }

            companyKey = userKey = 0;
            return false;
        }

        public void Dispose()
        {
            crypt.Dispose();
        }
    }
}
