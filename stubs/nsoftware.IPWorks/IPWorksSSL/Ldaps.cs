// Stands in for nsoftware IP*Works' Ldaps component: LDAP bind and search through Mono's Novell LDAP client. RuntimeLicense is only kept; it unlocks nothing.
using System;

namespace nsoftware.IPWorksSSL
{
    public class Ldaps
    {
        private readonly DirectoryClient _client = new DirectoryClient();
        private readonly LDAPAttributeList _attributes = new LDAPAttributeList();

        public event EventHandler<LdapsSearchResultEventArgs> OnSearchResult;
        public event EventHandler<LdapsErrorEventArgs> OnError;

        public string RuntimeLicense { get; set; } = "";
        public int LDAPVersion { get; set; } = 3;
        public string ServerName { get; set; } = "";
        public int ServerPort { get; set; } = 389;
        /// <summary>0 = base object, 1 = one level, 2 = whole subtree.</summary>
        public int SearchScope { get; set; } = 2;
        public string DN { get; set; } = "";
        public string Password { get; set; } = "";
        public int Timeout { get; set; } = 60;
        public int ResultCode { get { return _client.ResultCode; } }
        public string ResultDescription { get { return _client.ResultDescription; } }
        public LdapsSSLStartModes SSLStartMode { get; set; } = LdapsSSLStartModes.sslAutomatic;

        /// <summary>The attributes of the last entry a search returned.</summary>
        public LDAPAttributeList Attributes
        {
            get
            {
                _attributes.Clear();
                foreach (var a in _client.LastAttributes) _attributes.Add(new LDAPAttribute(a.Key, a.Value));
                return _attributes;
            }
        }

        /// <summary>Implicit, and Automatic on the LDAPS port 636, talk SSL from the start; Explicit starts TLS on the plain connection.</summary>
        private bool Ssl { get { return SSLStartMode == LdapsSSLStartModes.sslImplicit || (SSLStartMode == LdapsSSLStartModes.sslAutomatic && ServerPort == 636); } }
        private bool StartTls { get { return SSLStartMode == LdapsSSLStartModes.sslExplicit; } }

        public void Bind()
        {
            if (!_client.Bind(ServerName, ServerPort, DN, Password, LDAPVersion, Ssl, StartTls))
                OnError?.Invoke(this, new LdapsErrorEventArgs(_client.ResultCode, _client.ResultDescription));
        }

        /// <summary>Searches below DN with the filter; OnSearchResult fires once per entry found.</summary>
        public void Search(string filter)
        {
            _client.Search(ServerName, ServerPort, DN, filter, SearchScope, Ssl, StartTls, Timeout, dn => OnSearchResult?.Invoke(this, new LdapsSearchResultEventArgs(dn)));
        }

        public void Unbind() { _client.Unbind(); }

        public string Attr(string name) { return _client.Attr(name); }
    }
}
