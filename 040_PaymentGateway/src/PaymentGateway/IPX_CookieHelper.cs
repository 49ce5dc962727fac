/*
 * Holds one cookie's name, value, expiry, domain, path and two flags, built either directly or by
 * Parse from the pairs that CookiePair.ParseList returns. Equality and hashing depend on name,
 * domain and path only, and Clone gives a shallow memberwise copy. Flag is a separate holder for
 * one Enabled switch.
 */
using System;
using System.IO;
using System.Net;

namespace PaymentGateway
{
    internal sealed class Flag
    {
        public bool Enabled = false;

        public Flag()
        {
        }
    }

    internal sealed class Cookie : CertificateBase
    {

        private string mName;
        private string mDomain;
        private string mLocalTerminationResult;
        private string mExpires;
        private string mPath;
        private bool mSecure;
        private bool mReturn;

        /// <summary>
        /// The first pair supplies the name and value. Expires, domain and path come from FindValue
        /// lookups, and secure is true when a secure key appears anywhere in the list. An empty
        /// list returns null. Parsed cookies always get false for the flag that IsSession reports.
        /// </summary>
        public static Cookie Parse(string strValue)
        {
            ObjectList cookies = CookiePair.ParseList(strValue);
            if (cookies.Size() > 0)
            {
                CookiePair cookie = (CookiePair)cookies.ItemAt(0);
                string name = cookie.GetName();
                string value = cookie.GetValue();
                string expires = CookiePair.FindValue(cookies, "expires");
                string domain = CookiePair.FindValue(cookies, "domain");
                string path = CookiePair.FindValue(cookies, "path");
                bool secure = CookiePair.HasKey(cookies, "secure");
                return new Cookie(name, value, expires, domain, path, secure, false);
            }
            else
                return null;
        }

        /// <summary>
        /// Every string starts empty so Equals and ToString can run without null checks; the last
        /// flag is true here, unlike in Parse.
        /// </summary>
        public Cookie()
            : this("", "", "", "", "", false, true)
        {

        }

        public Cookie(string name, string value, string expires, string domain, string path, bool isSecure, bool returnCookie)
        {
            mName = name;
            mLocalTerminationResult = value;
            mExpires = expires;
            mDomain = domain;
            mPath = path;
            mSecure = isSecure;
            mReturn = returnCookie;
        }

        public string Name()
        {
            return mName;
        }

        public string Value()
        {
            return mLocalTerminationResult;
        }

        public string Expires()
        {
            return mExpires;
        }

        public string Domain()
        {
            return mDomain;
        }

        public string Path()
        {
            return mPath;
        }

        public bool IsSecure()
        {
            return mSecure;
        }

        public bool IsSession()
        {
            return mReturn;
        }

        /// <summary>
        /// A string is compared with the name only, so Equals("sid") holds for any cookie named
        /// sid, whatever its domain. Two cookies must match name, domain and path exactly and
        /// case-sensitively; value, expiry and flags are ignored.
        /// </summary>
        public override bool Equals(object obj)
        {
            Cookie cookie;

            if (obj is string) return mName.Equals(obj);
            if (obj is Cookie)
            {
                cookie = (Cookie)obj;
                return (mName.Equals(cookie.mName) && mDomain.Equals(cookie.mDomain) && mPath.Equals(cookie.mPath));
            }
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            // The hash comes from the name, domain and path, the same fields that Equals compares
            // for two cookies.
            unchecked
            {
                int hash = (mName == null) ? 0 : mName.GetHashCode();
                hash = hash * 31 + ((mDomain == null) ? 0 : mDomain.GetHashCode());
                hash = hash * 31 + ((mPath == null) ? 0 : mPath.GetHashCode());
                return hash;
            }
        }

        /// <summary>
        /// Gives name=value only; the attributes are left out.
        /// </summary>
        public override string ToString()
        {
            return mName + "=" + mLocalTerminationResult;
        }

        public override object Clone()
        {
            return this.MemberwiseClone();
        }
    }
}
