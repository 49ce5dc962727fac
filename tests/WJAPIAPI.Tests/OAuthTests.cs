/*
 * Checks the OAuth handler that guards the MCP endpoint: discovery metadata, parsing of a client
 * registration, the token request check and the S256 PKCE comparison. Send builds a full worker
 * request with ApiRequest.Begin, because this handler reads the verb and body itself, then runs
 * ProcessRequest. ApiRequest.Written flushes the response and returns the text written. The
 * private JSON helpers and the PKCE check are static and are called by reflection with a null
 * target.
 */
using System;
using System.Web;
using WJAPI.API;
using Xunit;

namespace WJAPIAPI.Tests
{
    [Collection("web context")]
    public class OAuthTests : IDisposable
    {
        public void Dispose() => HttpContext.Current = null;

        private static HttpContext Send(string verb, string page, string body = null)
        {
            HttpContext context = ApiRequest.Begin(verb, page, body);
            new MCPOAuthHandler().ProcessRequest(context);
            return context;
        }

        [Fact]
        public void Metadata_NamesEndpointsOnThisHost()
        {
            HttpContext server = Send("GET", ".well-known/oauth-authorization-server");
            string json = ApiRequest.Written(server);
            Assert.Equal(200, server.Response.StatusCode);
            Assert.Contains("\"issuer\": \"http://127.0.0.1\"", json);
            Assert.Contains("\"token_endpoint\": \"http://127.0.0.1/oauth/token\"", json);
            Assert.Contains("\"code_challenge_methods_supported\": [\"S256\"]", json);

            Assert.Contains("\"resource\": \"http://127.0.0.1/api/beta1/mcp\"", ApiRequest.Written(Send("GET", ".well-known/oauth-protected-resource")));
            // A POST to the metadata path is answered with 405 Method Not Allowed.
            Assert.Equal(405, Send("POST", ".well-known/oauth-authorization-server").Response.StatusCode);
        }

        [Fact]
        public void Registration_ReadsNameAndRedirects_TokenNeedsCodeVerifierAndClient()
        {
            // Registration stores the client in SQL Server before it answers; here the reading of
            // the request is checked, up to that call.
            string body = "{\"client_name\":\"Desk A\",\"redirect_uris\":[\"http://127.0.0.1/cb\",\"http://127.0.0.1/cb2\"]}";
            Assert.Equal("Desk A", Endpoint.Call(typeof(MCPOAuthHandler), "JsonExtractString", null, body, "client_name"));
            string uris = (string)Endpoint.Call(typeof(MCPOAuthHandler), "JsonExtractStringArray", null, body, "redirect_uris");
            // BuildUriArray turns the extracted list back into a JSON array of quoted strings,
            // both URIs kept in order.
            Assert.Equal("[\"http://127.0.0.1/cb\",\"http://127.0.0.1/cb2\"]", Endpoint.Call(typeof(MCPOAuthHandler), "BuildUriArray", null, uris));

            // The body has a code and client_id but no code_verifier, so the request is refused
            // with 400 and invalid_request.
            HttpContext token = Send("POST", "oauth/token", "{\"code\":\"abc\",\"client_id\":\"c1\"}");
            Assert.Equal(400, token.Response.StatusCode);
            Assert.Contains("invalid_request", ApiRequest.Written(token));
        }

        [Fact]
        public void Pkce_S256VerifierMatchesItsChallengeOnly()
        {
            // Challenge = base64url(SHA-256(verifier)), without padding.
            const string verifier = "dBjftJeZ4CVP-mJ92IJLs7T8W9Iqz8Qlv3CInnn5cB4Q";
            const string challenge = "O4DIBWlTpxsjgr61mYB6dPiahVlBjf9Fi23VUNyXtY0";
            Assert.True((bool)Endpoint.Call(typeof(MCPOAuthHandler), "VerifyPkceS256", null, verifier, challenge));
            // A changed verifier fails, and so does the right challenge with one padding character
            // added, so the comparison is exact on unpadded text.
            Assert.False((bool)Endpoint.Call(typeof(MCPOAuthHandler), "VerifyPkceS256", null, verifier + "x", challenge));
            Assert.False((bool)Endpoint.Call(typeof(MCPOAuthHandler), "VerifyPkceS256", null, verifier, challenge + "="));
        }
    }
}
