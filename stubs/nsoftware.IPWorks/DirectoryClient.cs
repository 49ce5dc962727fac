// Part of the nsoftware IP*Works stand-in: the LDAP connection, bind and search behind Ldap and Ldaps, done by Mono's Novell LDAP client (Novell.Directory.Ldap, on which Mono builds System.DirectoryServices).
using System;
using System.Collections.Generic;
using Novell.Directory.Ldap;

namespace nsoftware
{
    internal class DirectoryClient
    {
        private LdapConnection _connection;

        internal int ResultCode { get; private set; }
        internal string ResultDescription { get; private set; } = "";
        internal List<KeyValuePair<string, string>> LastAttributes { get; } = new List<KeyValuePair<string, string>>();

        /// <summary>The open connection, made on first use: SSL from the start when ssl is set, upgraded by StartTLS when startTls is set. A server that cannot be reached throws.</summary>
        private LdapConnection Connection(string server, int port, bool ssl, bool startTls)
        {
            if (_connection == null)
            {
                var connection = new LdapConnection { SecureSocketLayer = ssl };
                connection.Connect(server, port);
                if (startTls) connection.startTLS();
                _connection = connection;
            }
            return _connection;
        }

        /// <summary>Connects and binds with the DN and password (anonymously when both are empty); ResultCode is 0 on success, else the server's LDAP result code (49 when it refuses them).</summary>
        internal bool Bind(string server, int port, string dn, string password, int version, bool ssl, bool startTls)
        {
            Unbind();
            LdapConnection connection = Connection(server, port, ssl, startTls);
            try
            {
                connection.Bind(version, dn, password);
            }
            catch (LdapException ex)
            {
                ResultCode = ex.ResultCode;
                ResultDescription = string.IsNullOrEmpty(ex.LdapErrorMessage) ? ex.Message : ex.Message + ": " + ex.LdapErrorMessage;
                Unbind();
                return false;
            }
            ResultCode = 0;
            ResultDescription = "";
            return true;
        }

        internal void Unbind()
        {
            if (_connection == null) return;
            // Leaving an authenticated bind, the Novell client closes the stream (plain or SSL) under its own reader thread, which now and then ends the program or fails Disconnect; leaving an anonymous bind it does not.
            if (_connection.Bound)
            {
                try { _connection.Bind(null, null); } catch (LdapException) { }
            }
            if (_connection.Connected) _connection.Disconnect();
            _connection = null;
        }

        /// <summary>Searches below baseDN (0 = base object, 1 = one level, 2 = whole subtree); onResult gets the DN of each entry found, and the last entry's attributes are kept.</summary>
        internal void Search(string server, int port, string baseDN, string filter, int scope, bool ssl, bool startTls, int timeoutSeconds, Action<string> onResult)
        {
            var constraints = new LdapSearchConstraints { TimeLimit = timeoutSeconds * 1000, ServerTimeLimit = timeoutSeconds };
            LdapSearchResults results = Connection(server, port, ssl, startTls).Search(baseDN, scope, filter.StartsWith("(", StringComparison.Ordinal) ? filter : "(" + filter + ")", null, false, constraints);
            while (results.hasMore())
            {
                LdapEntry entry = results.next();
                LastAttributes.Clear();
                foreach (LdapAttribute attribute in entry.getAttributeSet())
                    foreach (string value in attribute.StringValueArray)
                        LastAttributes.Add(new KeyValuePair<string, string>(attribute.Name, value));
                onResult(entry.DN);
            }
            ResultCode = 0;
        }

        internal string Attr(string name)
        {
            foreach (var a in LastAttributes)
                if (string.Equals(a.Key, name, StringComparison.OrdinalIgnoreCase)) return a.Value;
            return "";
        }
    }
}
