// Stands in for nsoftware IP*Works SSL's Oauth component: builds the authorization URL and exchanges a code or refresh token at the token URL over HTTP. RuntimeLicense is only kept; it unlocks nothing.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;

namespace nsoftware.IPWorksSSL
{
    public class Oauth
    {
        private readonly List<KeyValuePair<string, string>> _params = new List<KeyValuePair<string, string>>();

        public event EventHandler<OauthErrorEventArgs> OnError;

        public string RuntimeLicense { get; set; } = "";
        /// <summary>
        /// ClientProfile is only stored in this stub and does not change any request, whereas the
        /// real component uses it to choose its authorization flow.
        /// </summary>
        public OauthClientProfiles ClientProfile { get; set; }
        public string ClientId { get; set; } = "";
        public string ClientSecret { get; set; } = "";
        public string ServerAuthURL { get; set; } = "";
        public string ServerTokenURL { get; set; } = "";
        public string ReturnURL { get; set; } = "";
        public string AuthorizationScope { get; set; } = "";
        public string AuthorizationCode { get; set; } = "";
        public string RefreshToken { get; set; } = "";
        public string AccessToken { get; set; } = "";
        public string TransferredData { get; private set; } = "";

        public void AddParam(string name, string value) { _params.Add(new KeyValuePair<string, string>(name, value)); }

        public string GetAuthorizationURL()
        {
            var q = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("response_type", "code"),
                new KeyValuePair<string, string>("client_id", ClientId),
                new KeyValuePair<string, string>("redirect_uri", ReturnURL),
                new KeyValuePair<string, string>("scope", AuthorizationScope),
            };
            q.AddRange(_params);
            return ServerAuthURL + (ServerAuthURL.Contains("?") ? "&" : "?") + Form(q);
        }

        /// <summary>Trades the authorization code (or, without one, the refresh token) for an access token, which is returned; the reply is kept in TransferredData.</summary>
        public string GetAuthorization()
        {
            var form = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("client_id", ClientId),
                new KeyValuePair<string, string>("client_secret", ClientSecret),
            };
            if (AuthorizationCode.Length > 0)
            {
                form.Add(new KeyValuePair<string, string>("grant_type", "authorization_code"));
                form.Add(new KeyValuePair<string, string>("code", AuthorizationCode));
                form.Add(new KeyValuePair<string, string>("redirect_uri", ReturnURL));
            }
            else
            {
                form.Add(new KeyValuePair<string, string>("grant_type", "refresh_token"));
                form.Add(new KeyValuePair<string, string>("refresh_token", RefreshToken));
            }
            try
            {
                var req = (HttpWebRequest)WebRequest.Create(ServerTokenURL);
                req.Method = "POST";
                req.ContentType = "application/x-www-form-urlencoded";
                byte[] body = Encoding.UTF8.GetBytes(Form(form));
                using (var s = req.GetRequestStream()) s.Write(body, 0, body.Length);
                using (var resp = req.GetResponse())
                using (var r = new StreamReader(resp.GetResponseStream())) TransferredData = r.ReadToEnd();
            }
            catch (WebException ex)
            {
                string detail = ex.Response == null ? "" : new StreamReader(ex.Response.GetResponseStream()).ReadToEnd();
                TransferredData = detail;
                OnError?.Invoke(this, new OauthErrorEventArgs(151, ex.Message + " " + detail));
                throw new IPWorksSSLException(151, ex.Message + " " + detail);
            }
            var json = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(TransferredData) ?? new Dictionary<string, object>();
            if (json.TryGetValue("refresh_token", out object refresh) && refresh != null) RefreshToken = refresh.ToString();
            return json.TryGetValue("access_token", out object token) && token != null ? token.ToString() : "";
        }

        private static string Form(IEnumerable<KeyValuePair<string, string>> pairs)
        {
            return string.Join("&", pairs.Select(p => Uri.EscapeDataString(p.Key) + "=" + Uri.EscapeDataString(p.Value ?? "")));
        }
    }
}
