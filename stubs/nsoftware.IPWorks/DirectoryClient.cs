// Part of the nsoftware IP*Works stand-in: the LDAP bind and search behind Ldap and Ldaps, done by System.DirectoryServices (Mono runs it over its Novell LDAP client).
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.Runtime.InteropServices;

namespace nsoftware
{
    internal class DirectoryClient
    {
        private string _boundDN = "";
        private string _boundPassword = "";

        internal int ResultCode { get; private set; }
        internal string ResultDescription { get; private set; } = "";
        internal List<KeyValuePair<string, string>> LastAttributes { get; } = new List<KeyValuePair<string, string>>();

        private static string Root(string server, int port) { return "LDAP://" + server + ":" + port; }

        private static AuthenticationTypes Auth(bool ssl, string dn)
        {
            var auth = dn.Length == 0 ? AuthenticationTypes.Anonymous : AuthenticationTypes.None;
            return ssl ? auth | AuthenticationTypes.SecureSocketsLayer : auth;
        }

        /// <summary>Binds with the DN and password; ResultCode is 0 on success, 49 when the server refuses them, 1 on any other failure.</summary>
        internal bool Bind(string server, int port, string dn, string password, bool ssl)
        {
            try
            {
                using (var entry = new DirectoryEntry(Root(server, port), dn, password, Auth(ssl, dn)))
                {
                    object bound = entry.NativeObject;
                }
                _boundDN = dn;
                _boundPassword = password;
                ResultCode = 0;
                ResultDescription = "";
                return true;
            }
            catch (Exception ex) when (ex is COMException || ex is DirectoryServicesCOMException || ex is InvalidOperationException || ex is NotSupportedException || (ex.GetType().Namespace ?? "").StartsWith("Novell", StringComparison.Ordinal))
            {
                ResultCode = ex.Message.IndexOf("credential", StringComparison.OrdinalIgnoreCase) >= 0 ? 49 : 1;
                ResultDescription = ex.Message;
                return false;
            }
        }

        internal void Unbind()
        {
            _boundDN = "";
            _boundPassword = "";
        }

        /// <summary>Searches below baseDN; onResult gets the DN of each entry found, and the last entry's attributes are kept.</summary>
        internal void Search(string server, int port, string baseDN, string filter, int scope, bool ssl, int timeoutSeconds, Action<string> onResult)
        {
            string root = Root(server, port);
            using (var entry = new DirectoryEntry(root + "/" + baseDN, _boundDN, _boundPassword, Auth(ssl, _boundDN)))
            using (var searcher = new DirectorySearcher(entry))
            {
                searcher.Filter = filter.StartsWith("(", StringComparison.Ordinal) ? filter : "(" + filter + ")";
                searcher.SearchScope = scope == 0 ? SearchScope.Base : scope == 1 ? SearchScope.OneLevel : SearchScope.Subtree;
                if (timeoutSeconds > 0) searcher.ClientTimeout = TimeSpan.FromSeconds(timeoutSeconds);
                using (SearchResultCollection results = searcher.FindAll())
                {
                    foreach (SearchResult r in results)
                    {
                        LastAttributes.Clear();
                        foreach (string name in r.Properties.PropertyNames)
                            foreach (object v in r.Properties[name])
                                LastAttributes.Add(new KeyValuePair<string, string>(name, Convert.ToString(v)));
                        onResult(DistinguishedName(r.Path));
                    }
                }
            }
            ResultCode = 0;
        }

        internal string Attr(string name)
        {
            foreach (var a in LastAttributes)
                if (string.Equals(a.Key, name, StringComparison.OrdinalIgnoreCase)) return a.Value;
            return "";
        }

        /// <summary>"LDAP://host:389/cn=a,dc=b" gives "cn=a,dc=b".</summary>
        private static string DistinguishedName(string path)
        {
            if (!path.StartsWith("LDAP://", StringComparison.OrdinalIgnoreCase)) return path;
            int slash = path.IndexOf('/', 7);
            return slash < 0 ? "" : path.Substring(slash + 1);
        }
    }
}
