/*
 * Holds one proxy's host, port, scheme, enabled flag and credentials, and keeps a public
 * authorization header in step with them. Every credential setter calls UpdateAuthorization, while
 * SetState and SetAuthorization change the header directly, so the numeric state decides whether
 * credentials produce a header. The static helpers read the current user's Internet Settings
 * registry key through RegistryReader. They report whether a proxy is switched on and which server
 * is set, and they match a host, port or scheme against the semicolon-separated override list,
 * including '*' wildcards.
 */
using System;

namespace PaymentGateway
{
    internal sealed class ProxySettings : CertificateBase
    {
        /// <summary>
        /// Public field that can also be written from outside. UpdateAuthorization rebuilds it,
        /// SetState clears it when the state changes, and SetAuthorization sets it outright.
        /// </summary>
        public string AuthorizationHeader = "";
        private String password = "";
        private int port = 80;
        private String host = "";
        private int scheme = 0;
        private String username = "";
        /// <summary>
        /// In the shown code, 0 makes UpdateAuthorization build a Basic header, 2 is set by
        /// SetAuthorization, and 3 makes SetState wipe the credentials.
        /// </summary>
        private int state = 0;
        private bool enabled = false;
        
        public ProxySettings()
        {
        }

        public ProxySettings(String host, int port) : this(host, port, "", "", 0, false)
        {
        }

        public ProxySettings(String host, int port, String username, String password) : this(host, port, username, password, 0, false)
        {
        }

        /// <summary>
        /// The password is set before the username, so with state 0 the first UpdateAuthorization
        /// sees an empty username and leaves the header empty. For example, ("h", 8080, "u", "p",
        /// 0, false) gets its header only when SetUsername runs with both values present.
        /// </summary>
        public ProxySettings(String host, int port, String username, String password, int scheme, bool enabled)
        {
            SetHost(host);
            SetPassword(password);
            SetPort(port);
            SetScheme(scheme);
            SetUsername(username);
            SetEnabled(enabled);
        }

        public int GetState()
        {
            return state;
        }

        public String GetAuthorization()
        {
            return AuthorizationHeader;
        }

        public String GetPassword()
        {
            return password;
        }

        public int GetPort()
        {
            return port;
        }

        public String GetHost()
        {
            return host;
        }

        public int GetScheme()
        {
            return scheme;
        }

        /// <summary>
        /// With scheme 0 and useDefault true this returns 3. With scheme 0 and useDefault false it
        /// returns 0, and scheme 2 returns 2 either way.
        /// </summary>
        public int ResolveScheme(bool useDefault)
        {
            if (scheme != 0 || !useDefault)
            {
                return scheme;
            }
            else
            {
                return 3;
            }
        }

        public String GetUsername()
        {
            return username;
        }

        public bool IsEnabled()
        {
            return enabled;
        }

        /// <summary>
        /// Setting the same state again keeps the header. A new state clears it but does not
        /// rebuild it, so it stays empty until a credential setter runs again.
        /// </summary>
        public void SetState(int value)
        {
            bool flag = state == value;
            if (!flag)
            {
                AuthorizationHeader = "";
                flag = !(value == 3);
                if (!flag)
                {
                    username = password = "";
                }
            }
            state = value;
        }

        /// <summary>
        /// This bypasses SetState, so credentials are not wiped. Because the switch in
        /// UpdateAuthorization has no case for state 2, a later credential change keeps this header
        /// as long as both credentials are non-empty.
        /// </summary>
        public void SetAuthorization(String value)
        {
            AuthorizationHeader = ((object)value != null) ? value : "";
            state = 2;
        }

        public void SetPassword(String value)
        {
            password = BufferUtil.NullToEmpty(value);
            UpdateAuthorization();
        }

        public void SetPort(int value)
        {
            port = value;
        }

        public void SetHost(String value)
        {
            host = ((object)value != null) ? value : "";
        }

        public void SetScheme(int value)
        {
            scheme = value;
        }

        public void SetUsername(String value)
        {
            username = BufferUtil.NullToEmpty(value);
            UpdateAuthorization();
        }

        public void SetEnabled(bool value)
        {
            enabled = value;
        }

        /// <summary>
        /// Errors are rethrown as CodedException only when throwOnError is set; otherwise they
        /// count as disabled.
        /// </summary>
        public static bool IsProxyEnabled(bool throwOnError)
        {
            bool flag;
            try
            {
                // The value is compared as text, so a DWORD of 1 passes because ToString gives
                // "1". A missing value reads as "" and gives false.
                flag = RegistryReader.ReadRegistryValue(@"Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyEnable").Equals("1");
            }
            catch (Exception ex)
            {
                if (throwOnError)
                {
                    throw new CodedException(0, CodedException.GetMessage(ex));
                }
                flag = false;
            }
            return flag;
        }

        /// <summary>
        /// Returns the raw registry string without parsing it, or "" when the value or key is
        /// missing.
        /// </summary>
        public static String GetProxyServer(bool throwOnError)
        {
            String text;
            try
            {
                text = RegistryReader.ReadRegistryValue(@"Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyServer");
            }
            catch (Exception ex)
            {
                if (throwOnError)
                {
                    throw new CodedException(0, CodedException.GetMessage(ex));
                }
                text = "";
            }
            return text;
        }
        
        /// <summary>
        /// Checks f, then e, then a against the override entries in that order, and returns true on
        /// the first match. Any exception, including a failed Substring during wildcard matching,
        /// yields false.
        /// </summary>
        public static bool IsBypassed(String a, int e, String f)
        {
            try
            {
                String value = RegistryReader.ReadRegistryValue(@"Software\Microsoft\Windows\CurrentVersion\Internet Settings", "ProxyOverride");
                bool flag = (object)value != null && value.Trim().Length != 0;
                if (!flag)
                {
                    return false;
                }
                char[] array = new char[1];
                array[0] = ';';
                // Empty pieces between consecutive ';' are dropped, and each entry is then trimmed
                // and lowercased.
                String[] array2 = value.Split(array, StringSplitOptions.RemoveEmptyEntries);
                int i;
                for (i = 0; i < array2.Length; i++)
                {
                    array2[i] = array2[i].Trim().ToLower();
                }
                // A value such as ";;" leaves no entries at all.
                if (array2.Length == 0)
                {
                    return false;
                }
                if ((object)f != null && f.Trim().Length > 0)
                {
                    f = f.Trim().ToLower();
                    if (!f.EndsWith("://"))
                    {
                        f += "://";
                    }
                    for (i = 0; i < array2.Length; i++)
                    {
                        if (array2[i].Equals(f))
                        {
                            return true;
                        }
                    }
                }
                // The number is compared as decimal text, so 8080 matches an entry "8080" exactly.
                if (e > 0)
                {
                    for (i = 0; i < array2.Length; i++)
                    {
                        if (array2[i].Equals(e + ""))
                        {
                            return true;
                        }
                    }
                }
                // An exact match on the trimmed, lowercased a wins first. Otherwise entries
                // containing '*' are matched piece by piece, consuming text (what is left of a)
                // and text2 (what is left of the entry) in step.
                if ((object)a != null && a.Trim().Length > 0)
                {
                    a = a.Trim().ToLower();
                    for (i = 0; i < array2.Length; i++)
                    {
                        if (array2[i].ToLower().Equals(a))
                        {
                            return true;
                        }
                        if (array2[i].Contains("*"))
                        {
                            bool flag2 = false;
                            String text = a;
                            String text2 = array2[i];
                            while (text.Length > 0 && text2.Length > 0)
                            {
                                if (text2 == "*")
                                {
                                    flag2 = true;
                                    break;
                                }
                                if (text2[0] == '*')
                                {
                                    while (text2.Length > 0 && text2[0] == '*')
                                    {
                                        text2 = BufferUtil.SubstringFrom(text2, 1);
                                    }
                                    if (text2.Length == 0)
                                    {
                                        flag2 = true;
                                        break;
                                    }
                                    // Only the literal up to the next '*' is located, and text
                                    // jumps to its first occurrence while text2 keeps it. For
                                    // entry "*.corp.local" and host "web.corp.local",
                                    // ".corp.local" is found at index 3, and the next pass
                                    // compares the two remainders exactly.
                                    int num = text2.IndexOf("*");
                                    String value2 = (num < 0) ? text2 : BufferUtil.Substring(text2, 0, num);
                                    int num2 = text.IndexOf(value2);
                                    if (num2 < 0)
                                    {
                                        break;
                                    }
                                    text = BufferUtil.SubstringFrom(text, num2);
                                }
                                else
                                {
                                    // A literal prefix in the entry must match the same number of
                                    // characters at the front of text before both are advanced
                                    // past it.
                                    int num = text2.IndexOf("*");
                                    if (num < 0)
                                    {
                                        // With no '*' left, the rest of the entry must equal the
                                        // rest of the host exactly.
                                        flag2 = text2.Equals(text);
                                        break;
                                    }
                                    // Substring is applied to the host with the entry's offset; a host
                                    // shorter than that offset lands in the outer catch and is
                                    // treated as not bypassed.
                                    if (BufferUtil.Substring(text, 0, num).Equals(BufferUtil.Substring(text2, 0, num)))
                                    {
                                        text = BufferUtil.SubstringFrom(text, num);
                                        text2 = BufferUtil.SubstringFrom(text2, num);
                                    }
                                    else
                                    {
                                        break;
                                    }
                                }
                            }
                            // The loop also stops when text runs out first, so entry "abc*" leaves
                            // text2 as "*" and does not match host "abc".
                            if (flag2)
                            {
                                return true;
                            }
                        }
                    }
                }
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private void UpdateAuthorization()
        {
            // An empty credential clears the header, and the switch below is skipped so it stays
            // empty.
            if (username.Length == 0 || password.Length == 0)
            {
                AuthorizationHeader = "";
                return;
            }
            // State 0 builds the header through BufferUtil.EncodeText from "username:password".
            // States 1 and 4, like any other value, keep the current header.
            switch (state)
            {
                case 0:
                    AuthorizationHeader = "Basic " + BufferUtil.EncodeText(1, username + ":" + password);
                    break;
                case 1:
                    break;
                case 4:
                    break;
            }
        }

        /// <summary>
        /// Gives a shallow copy; every field is a string, an int or a bool.
        /// </summary>
        public override object Clone()
        {
            return MemberwiseClone();
        }
    }

    /// <summary>
    /// Reads string values from the current user's registry hive.
    /// </summary>
    internal sealed class RegistryReader
    {
        public static string ReadRegistryValue(String keyPath, String valueName)
        {
            return RegistryReader.ReadValue(Microsoft.Win32.Registry.CurrentUser, keyPath, valueName);
        }

        /// <summary>
        /// A missing key or a failing read returns String.Empty. OpenSubKey runs outside the try,
        /// so exceptions from opening the key reach the callers, which have their own catch blocks.
        /// </summary>
        private static String ReadValue(Microsoft.Win32.RegistryKey root, String keyPath, String valueName)
        {
            String result;
            Microsoft.Win32.RegistryKey key = root.OpenSubKey(keyPath);
            if (key == null)
            {
                result = String.Empty;
            }
            else
            {
                try
                {
                    // A missing value comes back as the String.Empty default, which is why callers
                    // see "" rather than null.
                    result = key.GetValue(valueName, String.Empty).ToString();
                }
                catch (Exception)
                {
                    result = String.Empty;
                }
            }
            return result;
        }
    }
}
