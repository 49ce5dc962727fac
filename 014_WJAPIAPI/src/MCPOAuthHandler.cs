/*
 * Serves the OAuth discovery, dynamic client registration, authorization and token endpoints from
 * one HTTP handler, choosing a branch by testing the lowercased request path for fixed substrings.
 * A client first registers its redirect URIs. It then sends the user to the authorization form,
 * where the posted API access token and user token are checked against the user row. On success
 * the client receives a short-lived code bound to its client id, redirect URI and PKCE challenge.
 * The token endpoint hands that code to a consuming stored procedure, checks the verifier against
 * the stored S256 challenge and saves a random bearer token with the credentials copied from the
 * code row. Between steps, state lives only in the rows the stored procedures write and in the
 * hidden form fields that carry the request parameters from the GET form to its POST.
 */
using System;
using System.Data;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    /// <summary>
    /// Handles the OAuth 2.1 endpoints for the MCP server:
    ///   GET  /.well-known/oauth-authorization-server
    ///   GET  /.well-known/oauth-protected-resource
    ///   POST /oauth/register   (RFC 7591 Dynamic Client Registration)
    ///   GET  /oauth/authorize  (show login form)
    ///   POST /oauth/authorize  (process login form)
    ///   POST /oauth/token      (exchange auth code + verifier for access token)
    ///
    ///   Stored Procs: sptMCPClientRegister, sptMCPClientGet,
    ///                 sptMCPAuthCodeSave, sptMCPAuthCodeConsume,
    ///                 sptMCPTokenSave
    /// </summary>
    public class MCPOAuthHandler : IHttpHandler
    {
        private const int CODE_EXPIRY_MINUTES = 5;
        private const int TOKEN_EXPIRY_DAYS   = 90;
        /// <summary>
        /// Reported to clients as expires_in; it is a separate literal rather than derived from
        /// TOKEN_EXPIRY_DAYS, so changing one without the other makes the response disagree with
        /// the stored expiry.
        /// </summary>
        private const long TOKEN_EXPIRY_SECS  = 7776000L; // 90 * 86400

        /// <summary>
        /// False makes ASP.NET build a fresh handler instance for each request.
        /// </summary>
        public bool IsReusable => false;

        public void ProcessRequest (HttpContext context)
        {
            Utilities objUtility = new Utilities();

            // The CORS headers are added before any branching, so preflight replies, 404s and 405s
            // all carry them and browser clients from any origin can read the responses.
            context.Response.AddHeader("Access-Control-Allow-Origin",  "*");
            context.Response.AddHeader("Access-Control-Allow-Headers", "Content-Type, Authorization");
            context.Response.AddHeader("Access-Control-Allow-Methods", "GET, POST, OPTIONS");

            // Preflight requests are answered with 204 and no body before routing, so an OPTIONS
            // request to any path under this handler succeeds.
            if (context.Request.HttpMethod.ToUpper () == "OPTIONS")
            {
                context.Response.StatusCode = 204;
                return;
            }

            // The path is lowercased so the Contains checks below match regardless of the case the
            // client used.
            string sPath = objUtility.StripAppVirtualPath (objUtility.OverrideBlank (context.Request.Path)).ToLower ();

            // Matching uses Contains rather than equality and the first hit wins, so a longer path
            // that merely includes one of these strings is routed the same way, and the order of
            // these tests decides ties.
            if (sPath.Contains (".well-known/oauth-authorization-server"))
            {
                HandleAuthorizationServerMetadata (context);
            }
            else if (sPath.Contains (".well-known/oauth-protected-resource"))
            {
                HandleProtectedResourceMetadata (context);
            }
            else if (sPath.Contains ("/oauth/register"))
            {
                HandleRegister (context);
            }
            else if (sPath.Contains ("/oauth/authorize"))
            {
                HandleAuthorize (context);
            }
            else if (sPath.Contains ("/oauth/token"))
            {
                HandleToken (context);
            }
            else
            {
                // Any path that matches none of the five endpoints gets a JSON 404 rather than an
                // HTML error page.
                WriteJson (context, 404, "{\"error\":\"not_found\"}");
            }
        }

        #region Well-Known Metadata

        /// <summary>
        /// Builds the authorization server metadata from GetBaseUrl, so every advertised endpoint
        /// uses the scheme and host of the incoming request. It lists only the code flow, S256 and
        /// the "none" client auth method, which matches HandleToken taking no client secret.
        /// </summary>
        private void HandleAuthorizationServerMetadata (HttpContext context)
        {
            if (context.Request.HttpMethod.ToUpper () != "GET") { WriteJson (context, 405, "{\"error\":\"method_not_allowed\"}"); return; }

            string sBase = GetBaseUrl (context);

            // The base URL is inserted into the JSON text exactly as GetBaseUrl returns it.
            WriteJson (context, 200,
                "{\r\n" +
                "  \"issuer\": \"" + sBase + "\",\r\n" +
                "  \"authorization_endpoint\": \"" + sBase + "/oauth/authorize\",\r\n" +
                "  \"token_endpoint\": \"" + sBase + "/oauth/token\",\r\n" +
                "  \"registration_endpoint\": \"" + sBase + "/oauth/register\",\r\n" +
                "  \"response_types_supported\": [\"code\"],\r\n" +
                "  \"grant_types_supported\": [\"authorization_code\"],\r\n" +
                "  \"code_challenge_methods_supported\": [\"S256\"],\r\n" +
                "  \"token_endpoint_auth_methods_supported\": [\"none\"]\r\n" +
                "}");
        }

        /// <summary>
        /// Points the resource at /api/beta1/mcp on the same base and names this same host as the
        /// only authorization server, so clients discover both documents from one origin.
        /// </summary>
        private void HandleProtectedResourceMetadata (HttpContext context)
        {
            if (context.Request.HttpMethod.ToUpper () != "GET") { WriteJson (context, 405, "{\"error\":\"method_not_allowed\"}"); return; }

            string sBase = GetBaseUrl (context);

            WriteJson (context, 200,
                "{\r\n" +
                "  \"resource\": \"" + sBase + "/api/beta1/mcp\",\r\n" +
                "  \"authorization_servers\": [\"" + sBase + "\"]\r\n" +
                "}");
        }

        #endregion

        #region Dynamic Client Registration  (RFC 7591)

        /// <summary>
        /// Every accepted POST creates a new client id; the body's client_name and redirect_uris
        /// are read with the lightweight extractors below, stored, and echoed back with 201
        /// Created.
        /// </summary>
        private void HandleRegister (HttpContext context)
        {
            if (context.Request.HttpMethod.ToUpper () != "POST") { WriteJson (context, 405, "{\"error\":\"method_not_allowed\"}"); return; }

            string sBody = ReadBody (context);

            string sClientName  = "";
            string sRedirectUris = "";

            // An empty body still registers a client, with a blank name and no URIs; such a client
            // can never pass IsRedirectUriAllowed, which returns false for an empty list.
            if (!string.IsNullOrEmpty (sBody))
            {
                sClientName  = JsonExtractString (sBody, "client_name");
                // The URIs are stored as one comma-separated string, the same form that
                // IsRedirectUriAllowed and BuildUriArray later split on commas.
                sRedirectUris = JsonExtractStringArray (sBody, "redirect_uris");
            }

            // The "N" format gives 32 hex digits with no hyphens.
            string sClientId = Guid.NewGuid ().ToString ("N");

            DAL objDAL = new DAL ();

            objDAL.RemoveParameters (false);
            objDAL.AddParameter ("@ClientID", sClientId);
            objDAL.AddParameter ("@ClientName", sClientName);
            objDAL.AddParameter ("@RedirectURIs", sRedirectUris);
            objDAL.ExecNonQuery ("sptMCPClientRegister");

            // The response echoes the URIs rebuilt from the stored string rather than the raw
            // body, so the client sees the list in exactly the form it will later be matched
            // against.
            string sRedirectUrisJson = BuildUriArray (sRedirectUris);

            WriteJson (context, 201,
                "{\r\n" +
                "  \"client_id\": \"" + sClientId + "\",\r\n" +
                "  \"client_name\": \"" + JsEsc (sClientName) + "\",\r\n" +
                "  \"redirect_uris\": " + sRedirectUrisJson + "\r\n" +
                "}");
        }

        #endregion

        #region Authorization  (Login Form)

        /// <summary>
        /// GET shows the login form and POST processes it; any other method gets 405.
        /// </summary>
        private void HandleAuthorize (HttpContext context)
        {
            string sMethod = context.Request.HttpMethod.ToUpper ();

            if (sMethod == "GET")
            {
                HandleAuthorizeGet (context);
            }
            else if (sMethod == "POST")
            {
                HandleAuthorizePost (context);
            }
            else
            {
                WriteJson (context, 405, "{\"error\":\"method_not_allowed\"}");
            }
        }

        /// <summary>
        /// Validates the query string before showing the form. The errors here are returned as JSON
        /// instead of being redirected, because the redirect_uri has not yet been matched to the
        /// client.
        /// </summary>
        private void HandleAuthorizeGet (HttpContext context)
        {
            System.Collections.Specialized.NameValueCollection oParams = context.Request.QueryString;

            string sClientId            = oParams ["client_id"]             ?? "";
            string sRedirectUri         = oParams ["redirect_uri"]          ?? "";
            string sState               = oParams ["state"]                 ?? "";
            string sCodeChallenge       = oParams ["code_challenge"]        ?? "";
            // An absent method defaults to S256, so clients that omit it still pass the check
            // below.
            string sCodeChallengeMethod = oParams ["code_challenge_method"] ?? "S256";
            string sResponseType        = oParams ["response_type"]         ?? "";

            // response_type is compared exactly, so "CODE" is rejected while the challenge method
            // below is matched case-insensitively.
            if (string.IsNullOrEmpty (sClientId) || string.IsNullOrEmpty (sRedirectUri) ||
                string.IsNullOrEmpty (sCodeChallenge) || sResponseType != "code")
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_request\",\"error_description\":\"Missing required parameters.\"}");
                return;
            }

            // "plain" is rejected here; "s256" passes and is carried into the form unchanged.
            if (!string.Equals (sCodeChallengeMethod, "S256", StringComparison.OrdinalIgnoreCase))
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_request\",\"error_description\":\"Only S256 code_challenge_method is supported.\"}");
                return;
            }

            DAL oDAL = new DAL ();

            oDAL.RemoveParameters (false);
            oDAL.AddParameter ("@ClientID", sClientId);
            DataRow oClientRow = oDAL.ExecuteDataRow ("sptMCPClientGet");

            if (oClientRow == null)
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_client\",\"error_description\":\"Unknown client_id.\"}");
                return;
            }

            Utilities objUtility = new Utilities ();
            // RedirectURIs holds the comma-separated list written at registration.
            string sRegisteredUris = objUtility.OverrideBlank (oClientRow ["RedirectURIs"]);

            if (!IsRedirectUriAllowed (sRedirectUri, sRegisteredUris))
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_request\",\"error_description\":\"redirect_uri does not match registered URIs.\"}");
                return;
            }

            // An empty error message makes RenderForm omit the error block.
            context.Response.StatusCode  = 200;
            context.Response.ContentType = "text/html; charset=utf-8";
            context.Response.Write (RenderForm (sClientId, sRedirectUri, sState, sCodeChallenge, sCodeChallengeMethod, ""));
        }

        /// <summary>
        /// Form values come back from the browser, so client_id and redirect_uri are checked
        /// against the database again rather than relying on the GET step.
        /// </summary>
        private void HandleAuthorizePost (HttpContext context)
        {
            System.Collections.Specialized.NameValueCollection oForm = context.Request.Form;

            string sClientId            = oForm ["client_id"]             ?? "";
            string sRedirectUri         = oForm ["redirect_uri"]          ?? "";
            string sState               = oForm ["state"]                 ?? "";
            string sCodeChallenge       = oForm ["code_challenge"]        ?? "";
            string sCodeChallengeMethod = oForm ["code_challenge_method"] ?? "S256";
            // Trimming lets pasted tokens with stray spaces or line breaks still match.
            string sAPIAccessToken      = (oForm ["api_access_token"]     ?? "").Trim ();
            string sUserToken           = (oForm ["user_token"]           ?? "").Trim ();

            DAL       objDAL     = new DAL ();
            Utilities objUtility = new Utilities ();

            // Only client_id and redirect_uri are required here; state and the challenge are
            // passed through as posted.
            if (string.IsNullOrEmpty (sClientId) || string.IsNullOrEmpty (sRedirectUri))
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_request\",\"error_description\":\"Missing required parameters.\"}");
                return;
            }

            // Validate client and redirect_uri
            objDAL.RemoveParameters (false);
            objDAL.AddParameter ("@ClientID", sClientId);
            DataRow oClientRow = objDAL.ExecuteDataRow ("sptMCPClientGet");

            if (oClientRow == null)
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_client\",\"error_description\":\"Unknown client_id.\"}");
                return;
            }

            if (!IsRedirectUriAllowed (sRedirectUri, objUtility.OverrideBlank (oClientRow ["RedirectURIs"])))
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_request\",\"error_description\":\"redirect_uri does not match registered URIs.\"}");
                return;
            }

            // Validate credentials
            objDAL.RemoveParameters (false);
            objDAL.AddParameter ("APIAccessToken", sAPIAccessToken);
            objDAL.AddParameter ("PublicUserToken", sUserToken);
            // A null row re-renders the form with status 200 and the same hidden fields, so the
            // user can retry without restarting the flow.
            DataRow oUserRow = objDAL.ExecuteDataRow ("sptUserApiGet");

            if (oUserRow == null)
            {
                ShowFormError (context, sClientId, sRedirectUri, sState, sCodeChallenge, sCodeChallengeMethod,
                    "Invalid API Access Token or User Token. Please check your credentials and try again.");
                return;
            }

            // The submitted user token must equal the value ComputeHash derives from the row's
            // PrivateUserToken and that same submitted token; a mismatch shows a
            // user-token-specific message.
            string sExpected = objUtility.ComputeHash (oUserRow ["PrivateUserToken"].ToString (), sUserToken);
            if (sUserToken != sExpected)
            {
                ShowFormError (context, sClientId, sRedirectUri, sState, sCodeChallenge, sCodeChallengeMethod,
                    "Invalid User Token. Please verify your user access token.");
                return;
            }

            // A DBNull in either column makes Convert throw, ending the request with an unhandled
            // exception.
            long   lUserKey    = Convert.ToInt64 (oUserRow ["UserKey"]);
            int    iCompanyKey = Convert.ToInt32 (oUserRow ["CompanyKey"]);

            // 20 random bytes give a 40-character lowercase hex code.
            string sAuthCode = GenerateRandomHex (20);

            objDAL.RemoveParameters (false);
            objDAL.AddParameter ("@CompanyKey", (long) iCompanyKey);
            objDAL.AddParameter ("@Code", sAuthCode);
            objDAL.AddParameter ("@ClientID", sClientId);
            objDAL.AddParameter ("@RedirectURI", sRedirectUri);
            objDAL.AddParameter ("@CodeChallenge", sCodeChallenge);
            objDAL.AddParameter ("@CodeChallengeMethod", sCodeChallengeMethod);
            // The code row stores the credentials so the token step can copy them into the token
            // row without the user being present.
            objDAL.AddParameter ("@APIAccessToken", sAPIAccessToken);
            objDAL.AddParameter ("@UserToken", sUserToken);
            objDAL.AddParameter ("@UserKey", lUserKey);
            objDAL.AddParameter ("@ExpiryMinutes", (long) CODE_EXPIRY_MINUTES);
            objDAL.ExecNonQuery ("sptMCPAuthCodeSave");

            string sSep      = sRedirectUri.Contains ("?") ? "&" : "?";
            string sCallback = sRedirectUri + sSep + "code=" + Uri.EscapeDataString (sAuthCode);
            if (!string.IsNullOrEmpty (sState))
                sCallback += "&state=" + Uri.EscapeDataString (sState);

            // Redirect with endResponse false plus CompleteRequest skips the rest of the pipeline
            // without the ThreadAbortException that an ending redirect raises.
            context.Response.Redirect (sCallback, false);
            context.ApplicationInstance.CompleteRequest ();
        }

        /// <summary>
        /// Errors from the credential checks are shown as HTML with status 200 so the user stays on
        /// the form; the token inputs are not refilled, because RenderForm never receives them.
        /// </summary>
        private void ShowFormError (HttpContext context, string clientId, string redirectUri,
            string state, string codeChallenge, string codeChallengeMethod, string errorMsg)
        {
            context.Response.StatusCode  = 200;
            context.Response.ContentType = "text/html; charset=utf-8";
            context.Response.Write (RenderForm (clientId, redirectUri, state, codeChallenge, codeChallengeMethod, errorMsg));
        }

        #endregion

        #region Token  (POST /oauth/token)

        /// <summary>
        /// Accepts JSON or form-encoded bodies; for form posts, any field that is missing falls
        /// back to the query string.
        /// </summary>
        private void HandleToken (HttpContext context)
        {
            if (context.Request.HttpMethod.ToUpper () != "POST") { WriteJson (context, 405, "{\"error\":\"method_not_allowed\"}"); return; }

            string sContentType = context.Request.ContentType ?? "";

            string sCode, sCodeVerifier, sClientId, sRedirectUri;

            // Contains lets a type such as "application/json; charset=utf-8" select the JSON path.
            if (sContentType.Contains ("application/json"))
            {
                string sBody   = ReadBody (context);
                sCode          = JsonExtractString (sBody, "code");
                sCodeVerifier  = JsonExtractString (sBody, "code_verifier");
                sClientId      = JsonExtractString (sBody, "client_id");
                sRedirectUri   = JsonExtractString (sBody, "redirect_uri");
            }
            else
            {
                System.Collections.Specialized.NameValueCollection oForm = context.Request.Form;
                sCode          = oForm ["code"]          ?? "";
                sCodeVerifier  = oForm ["code_verifier"] ?? "";
                sClientId      = oForm ["client_id"]     ?? "";
                sRedirectUri   = oForm ["redirect_uri"]  ?? "";

                if (string.IsNullOrEmpty (sCode))         sCode         = context.Request.QueryString ["code"]          ?? "";
                if (string.IsNullOrEmpty (sCodeVerifier)) sCodeVerifier = context.Request.QueryString ["code_verifier"] ?? "";
                if (string.IsNullOrEmpty (sClientId))     sClientId     = context.Request.QueryString ["client_id"]     ?? "";
                if (string.IsNullOrEmpty (sRedirectUri))  sRedirectUri  = context.Request.QueryString ["redirect_uri"]  ?? "";
            }

            // redirect_uri is optional here and is compared further down only when it is sent.
            if (string.IsNullOrEmpty (sCode) || string.IsNullOrEmpty (sCodeVerifier) || string.IsNullOrEmpty (sClientId))
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_request\",\"error_description\":\"Missing code, code_verifier, or client_id.\"}");
                return;
            }

            DAL objDAL = new DAL ();

            objDAL.RemoveParameters (false);
            objDAL.AddParameter ("@Code", sCode);
            objDAL.AddParameter ("@ClientID", sClientId);
            // The code and client id go to the consuming procedure together; a null row is
            // reported as invalid_grant, covering unknown, expired and reused codes alike.
            DataRow oCodeRow = objDAL.ExecuteDataRow ("sptMCPAuthCodeConsume");

            if (oCodeRow == null)
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_grant\",\"error_description\":\"Auth code is invalid, expired, or already used.\"}");
                return;
            }

            // The challenge comes from the stored row, not the request, so the verifier is checked
            // against what was bound when the user authorized.
            string sChallenge = oCodeRow ["CodeChallenge"].ToString ();

            if (!VerifyPkceS256 (sCodeVerifier, sChallenge))
            {
                WriteJson (context, 400,
                    "{\"error\":\"invalid_grant\",\"error_description\":\"PKCE code_verifier does not match.\"}");
                return;
            }

            // When supplied, redirect_uri must match the stored value ignoring case, with no
            // trimming.
            if (!string.IsNullOrEmpty (sRedirectUri))
            {
                string sStoredUri = oCodeRow ["RedirectURI"].ToString ();
                if (!string.Equals (sRedirectUri, sStoredUri, StringComparison.OrdinalIgnoreCase))
                {
                    WriteJson (context, 400,
                        "{\"error\":\"invalid_grant\",\"error_description\":\"redirect_uri mismatch.\"}");
                    return;
                }
            }

            // 32 random bytes give a 64-character hex bearer token.
            string sTokenValue    = GenerateRandomHex (32);
            // Company, user and both credentials are copied from the code row, tying the token to
            // the user who signed in on the form.
            int    iTokenCompanyKey = Convert.ToInt32 (oCodeRow ["CompanyKey"]);
            long   lTokenUserKey    = Convert.ToInt64 (oCodeRow ["UserKey"]);
            string sTokenApiToken   = oCodeRow ["APIAccessToken"].ToString ();
            string sTokenUserToken  = oCodeRow ["UserToken"].ToString ();

            objDAL.RemoveParameters (false);
            objDAL.AddParameter ("@CompanyKey", (long) iTokenCompanyKey);
            objDAL.AddParameter ("@Token", sTokenValue);
            objDAL.AddParameter ("@APIAccessToken", sTokenApiToken);
            objDAL.AddParameter ("@UserToken", sTokenUserToken);
            objDAL.AddParameter ("@UserKey", lTokenUserKey);
            objDAL.AddParameter ("@ExpiryDays", (long) TOKEN_EXPIRY_DAYS);
            objDAL.ExecNonQuery ("sptMCPTokenSave");

            // The doubled braces are string.Format escapes for literal JSON braces; expires_in is
            // written as a bare number.
            WriteJson (context, 200,
                string.Format (
                "{{\r\n" +
                "  \"access_token\": \"{0}\",\r\n" +
                "  \"token_type\": \"bearer\",\r\n" +
                "  \"expires_in\": {1}\r\n" +
                "}}",
                sTokenValue, TOKEN_EXPIRY_SECS));
        }

        #endregion

        #region Login Form HTML

        /// <summary>
        /// Produces the login page. {0} is the error block, {1}–{5} are the hidden flow fields and
        /// {6} is the token lifetime; the CSS braces are doubled because the template goes through
        /// string.Format. The form has no action, so it posts back to the same URL and query string
        /// and reaches HandleAuthorizePost.
        /// </summary>
        private static string RenderForm (string clientId, string redirectUri, string state,
            string codeChallenge, string codeChallengeMethod, string errorMsg)
        {
            // The message is HTML-encoded and the hidden values are attribute-encoded, so a quote
            // in, say, state is written as &quot; and stays inside its value attribute.
            string sErrorHtml = string.IsNullOrEmpty (errorMsg)
                ? ""
                : "<div class=\"error\"><strong>Error:</strong> " + HttpUtility.HtmlEncode (errorMsg) + "</div>";

            return string.Format (
@"<!DOCTYPE html>
<html lang=""en"">
<head>
<meta charset=""utf-8"">
<meta name=""viewport"" content=""width=device-width, initial-scale=1"">
<title>Evrebex &mdash; Authorize Access</title>
<style>
  *, *::before, *::after {{ box-sizing: border-box; margin: 0; padding: 0; }}
  body {{
    font-family: -apple-system, BlinkMacSystemFont, 'Segoe UI', Roboto, sans-serif;
    background: #f0f2f5;
    display: flex; align-items: center; justify-content: center;
    min-height: 100vh; padding: 20px;
  }}
  .card {{
    background: #ffffff; border-radius: 14px;
    box-shadow: 0 6px 32px rgba(0, 0, 0, .12);
    padding: 44px 40px; width: 100%; max-width: 460px;
  }}
  .brand {{
    text-align: center; margin-bottom: 28px;
  }}
  .brand-name {{
    font-size: 1.5rem; font-weight: 700;
    color: #1a3c5e; letter-spacing: -.5px;
  }}
  .brand-dot {{ color: #e85d04; }}
  h1 {{
    font-size: 1.25rem; font-weight: 600; color: #111827;
    margin-bottom: 8px; text-align: center;
  }}
  .subtitle {{
    font-size: .875rem; color: #6b7280;
    text-align: center; margin-bottom: 30px; line-height: 1.5;
  }}
  .field {{ margin-bottom: 20px; }}
  label {{
    display: block; font-size: .8125rem; font-weight: 600;
    color: #374151; margin-bottom: 6px;
  }}
  .hint {{ font-size: .75rem; color: #9ca3af; font-weight: 400; margin-left: 4px; }}
  input[type=""text""], input[type=""password""] {{
    width: 100%; padding: 10px 14px;
    border: 1.5px solid #d1d5db; border-radius: 8px;
    font-size: .9375rem; font-family: 'Courier New', monospace;
    color: #111827; outline: none; transition: border-color .15s, box-shadow .15s;
  }}
  input:focus {{
    border-color: #2563eb;
    box-shadow: 0 0 0 3px rgba(37, 99, 235, .15);
  }}
  .error {{
    background: #fef2f2; border: 1px solid #fca5a5;
    border-radius: 8px; padding: 11px 14px;
    color: #b91c1c; font-size: .875rem; margin-bottom: 22px;
  }}
  .btn {{
    width: 100%; padding: 12px 20px;
    background: #2563eb; color: #ffffff; border: none;
    border-radius: 9px; font-size: 1rem; font-weight: 600;
    cursor: pointer; transition: background .15s;
    margin-top: 4px;
  }}
  .btn:hover {{ background: #1d4ed8; }}
  .btn:active {{ background: #1e40af; }}
  .footer {{
    text-align: center; margin-top: 22px;
    font-size: .75rem; color: #9ca3af; line-height: 1.6;
  }}
  .divider {{
    border: none; border-top: 1px solid #e5e7eb;
    margin: 26px 0;
  }}
</style>
</head>
<body>
<div class=""card"">
  <div class=""brand"">
    <div class=""brand-name"">Evrebex<span class=""brand-dot"">.</span></div>
  </div>

  <h1>Authorize Access</h1>
  <p class=""subtitle"">An application is requesting access to your Evrebex account. Enter your API credentials below to grant access.</p>

  {0}

  <form method=""post"">
    <input type=""hidden"" name=""client_id""             value=""{1}"">
    <input type=""hidden"" name=""redirect_uri""          value=""{2}"">
    <input type=""hidden"" name=""state""                 value=""{3}"">
    <input type=""hidden"" name=""code_challenge""        value=""{4}"">
    <input type=""hidden"" name=""code_challenge_method"" value=""{5}"">

    <div class=""field"">
      <label for=""api_access_token"">
        API Access Token
        <span class=""hint"">Admin &rsaquo; Preferences &rsaquo; API Settings</span>
      </label>
      <input type=""text"" id=""api_access_token"" name=""api_access_token""
             placeholder=""Paste your API Access Token"" autocomplete=""off"" spellcheck=""false"">
    </div>

    <div class=""field"">
      <label for=""user_token"">
        User Token
        <span class=""hint"">My Profile &rsaquo; API Tokens</span>
      </label>
      <input type=""password"" id=""user_token"" name=""user_token""
             placeholder=""Paste your User Token"" autocomplete=""off"" spellcheck=""false"">
    </div>

    <button type=""submit"" class=""btn"">Authorize</button>
  </form>

  <hr class=""divider"">
  <p class=""footer"">
    Your tokens are transmitted securely and are never stored in plain text.<br>
    The access token will be valid for {6} days.
  </p>
</div>
</body>
</html>",
                sErrorHtml,
                HttpUtility.HtmlAttributeEncode (clientId),
                HttpUtility.HtmlAttributeEncode (redirectUri),
                HttpUtility.HtmlAttributeEncode (state),
                HttpUtility.HtmlAttributeEncode (codeChallenge),
                HttpUtility.HtmlAttributeEncode (codeChallengeMethod),
                TOKEN_EXPIRY_DAYS);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Applies the S256 PKCE rule: SHA-256 of the verifier's ASCII bytes, then base64url
        /// without padding, compared ordinally. The 32-byte hash encodes to 44 base64 characters
        /// ending in one "=", leaving 43 after the trim.
        /// </summary>
        private static bool VerifyPkceS256 (string verifier, string challenge)
        {
            using (SHA256 sha = SHA256.Create ())
            {
                // Encoding.ASCII turns any non-ASCII character into "?", so such a verifier hashes
                // differently from its UTF-8 form.
                byte[] verifierBytes = Encoding.ASCII.GetBytes (verifier);
                byte[] hash          = sha.ComputeHash (verifierBytes);

                string sComputedChallenge = Convert.ToBase64String (hash)
                    .Replace ("+", "-")
                    .Replace ("/", "_")
                    .TrimEnd ('=');

                return string.Equals (sComputedChallenge, challenge, StringComparison.Ordinal);
            }
        }

        /// <summary>Returns a lowercase hex string built from cryptographically random bytes.</summary>
        private static string GenerateRandomHex (int byteCount)
        {
            // The result is two hex characters per byte, so 20 bytes yield 40 characters.
            byte[] bytes = new byte [byteCount];
            using (RandomNumberGenerator rng = RandomNumberGenerator.Create ())
            {
                rng.GetBytes (bytes);
            }
            StringBuilder sb = new StringBuilder (byteCount * 2);
            // "x2" keeps leading zeros, so byte 0x0A becomes "0a" and every result has exactly
            // twice byteCount characters.
            foreach (byte b in bytes) sb.Append (b.ToString ("x2"));
            return sb.ToString ();
        }

        private string GetBaseUrl (HttpContext context)
        {
            HttpRequest req   = context.Request;
            string      sProto = req.IsSecureConnection ? "https" : "http";
            string      sHost  = req.Headers ["X-Forwarded-Host"] ?? req.ServerVariables ["HTTP_HOST"] ?? "";
            return sProto + "://" + sHost;
        }

        /// <summary>
        /// This only sets the status, the content type and the body without ending the response, so
        /// every caller returns right after calling it.
        /// </summary>
        private void WriteJson (HttpContext context, int statusCode, string json)
        {
            context.Response.StatusCode  = statusCode;
            context.Response.ContentType = "application/json; charset=utf-8";
            context.Response.Write (json);
        }

        /// <summary>
        /// Rewinds the input stream so the body can be read even if something has already consumed
        /// it; leaveOpen keeps the stream usable afterwards. Any exception, such as on a stream
        /// that cannot seek, yields "".
        /// </summary>
        private string ReadBody (HttpContext context)
        {
            try
            {
                context.Request.InputStream.Position = 0;
                using (StreamReader reader = new StreamReader (context.Request.InputStream, Encoding.UTF8, false, 4096, leaveOpen: true))
                {
                    return reader.ReadToEnd ();
                }
            }
            catch
            {
                return "";
            }
        }

        /// <summary>Extracts a top-level string property from a simple JSON object (no nesting).</summary>
        private static string JsonExtractString (string json, string key)
        {
            // Finds the first occurrence of the quoted key, ignoring case, then the next colon and
            // the text between the next two quotes; {"code":"abc"} yields "abc". Escape sequences
            // are not decoded.
            if (string.IsNullOrEmpty (json)) return "";
            string sSearch = "\"" + key + "\"";
            int    iKey    = json.IndexOf (sSearch, StringComparison.OrdinalIgnoreCase);
            if (iKey < 0) return "";
            int iColon = json.IndexOf (':', iKey + sSearch.Length);
            if (iColon < 0) return "";
            int iQuoteStart = json.IndexOf ('"', iColon + 1);
            if (iQuoteStart < 0) return "";
            int iQuoteEnd = json.IndexOf ('"', iQuoteStart + 1);
            if (iQuoteEnd < 0) return "";
            return json.Substring (iQuoteStart + 1, iQuoteEnd - iQuoteStart - 1);
        }

        /// <summary>
        /// Extracts a JSON string array as a comma-separated string.
        /// Input:  "redirect_uris":["https://one.example/cb","https://two.example/cb"]
        /// Output: "https://one.example/cb,https://two.example/cb"
        /// </summary>
        private static string JsonExtractStringArray (string json, string key)
        {
            if (string.IsNullOrEmpty (json)) return "";
            string sSearch = "\"" + key + "\"";
            int    iKey    = json.IndexOf (sSearch, StringComparison.OrdinalIgnoreCase);
            if (iKey < 0) return "";
            int iColon = json.IndexOf (':', iKey + sSearch.Length);
            if (iColon < 0) return "";
            int iBracketOpen  = json.IndexOf ('[', iColon + 1);
            // With no "[" present, the search for "]" starts at the colon so the fallback check
            // below still sees a missing bracket.
            int iBracketClose = json.IndexOf (']', iBracketOpen < 0 ? iColon : iBracketOpen);
            if (iBracketOpen < 0 || iBracketClose < 0) return JsonExtractString (json, key); // might be a plain string

            string sArray = json.Substring (iBracketOpen + 1, iBracketClose - iBracketOpen - 1);

            // Simple extraction: find each quoted string within the bracket content
            StringBuilder sb = new StringBuilder ();
            int i = 0;
            // Each pair of quotes inside the brackets is taken as one element and joined with
            // commas; an unpaired quote ends the scan.
            while (i < sArray.Length)
            {
                int iStart = sArray.IndexOf ('"', i);
                if (iStart < 0) break;
                int iEnd = sArray.IndexOf ('"', iStart + 1);
                if (iEnd < 0) break;
                string val = sArray.Substring (iStart + 1, iEnd - iStart - 1);
                if (sb.Length > 0) sb.Append (',');
                sb.Append (val);
                i = iEnd + 1;
            }
            return sb.ToString ();
        }

        /// <summary>JSON-encode a comma-separated string as a quoted JSON array.</summary>
        private static string BuildUriArray (string commaSeparated)
        {
            // An empty input gives "[]"; empty entries are dropped and each part is trimmed and
            // escaped, so "a, b" becomes ["a","b"].
            if (string.IsNullOrEmpty (commaSeparated)) return "[]";
            string[] parts = commaSeparated.Split (new char [] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            StringBuilder sb = new StringBuilder ("[");
            for (int i = 0; i < parts.Length; i++)
            {
                if (i > 0) sb.Append (",");
                sb.Append ("\"");
                sb.Append (JsEsc (parts [i].Trim ()));
                sb.Append ("\"");
            }
            sb.Append ("]");
            return sb.ToString ();
        }

        private static bool IsRedirectUriAllowed (string redirectUri, string registeredUris)
        {
            if (string.IsNullOrEmpty (registeredUris)) return false;
            string[] allowed = registeredUris.Split (new char [] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string uri in allowed)
            {
                if (string.Equals (uri.Trim (), redirectUri, StringComparison.OrdinalIgnoreCase)) return true;
            }
            return false;
        }

        private static string JsEsc (string s)
        {
            if (string.IsNullOrEmpty (s)) return "";
            // Backslashes are doubled first so the backslashes added by the later replacements are
            // not doubled again; control characters other than \n, \r and \t are left as they are.
            return s.Replace ("\\", "\\\\").Replace ("\"", "\\\"").Replace ("\n", "\\n").Replace ("\r", "\\r").Replace ("\t", "\\t");
        }

        #endregion
    }
}
