/*
 * Checks the signed finalize token used by the attachment finalize step. Mint signs the claims and
 * a lifetime in minutes, TryVerify returns the claims or null, and the AIAttachment post handler
 * refuses an altered token before it checks the entity. The token type is internal, so it is
 * looked up by name in the API assembly and called by reflection as static methods. The
 * constructor calls ApiRequest.Site so configuration comes from the test folder's Web.config
 * before any request exists.
 */
using System;
using System.Web;
using com.TheSilentGroup.Fluorine;
using WJAPI.API;
using Xunit;

namespace WJAPIAPI.Tests
{
    [Collection("web context")]
    public class AttachmentTests : IDisposable
    {
        private static readonly Type Token = typeof(APIBase).Assembly.GetType("WJAPI.API.AttachmentFinalizeToken");

        public AttachmentTests() => ApiRequest.Site();

        public void Dispose() => HttpContext.Current = null;

        /// <summary>
        /// Arguments are positional: 7 and 42 match the company and user keys that Ready assigns,
        /// and the path is returned as the S3Key claim; minutes sets the lifetime.
        /// </summary>
        private static string Mint(string entity, int minutes) =>
            (string)Endpoint.Call(Token, "Mint", null, 7L, 42L, entity, 1001L, "uploads/7/r.pdf", minutes);

        /// <summary>
        /// Returns the error text of the finalize post, empty when nothing was refused.
        /// </summary>
        private static string Finalize(string token)
        {
            var request = new ASObject { ["finalizeToken"] = token, ["fileName"] = "r.pdf" };
            var endpoint = Endpoint.Ready(new AIAttachment("/api/beta1/aiattachment/finalize"), ApiRequest.Plain("api/beta1/aiattachment/finalize"), request);
            endpoint.postHandler();
            return Endpoint.Errors(endpoint);
        }

        [Fact]
        public void FinalizeToken_SignedClaimsComeBack_TamperedOrExpiredRefused()
        {
            string token = Mint("ExpenseReceipt", 15);
            object claims = Endpoint.Call(Token, "TryVerify", null, token);
            Func<string, object> claim = name => claims.GetType().GetField(name).GetValue(claims);
            Assert.Equal(7L, claim("CompanyKey"));
            Assert.Equal(42L, claim("UserKey"));
            Assert.Equal("uploads/7/r.pdf", claim("S3Key"));
            // A lifetime of -1 minutes gives a token that is already expired, so TryVerify returns
            // null.
            Assert.Null(Endpoint.Call(Token, "TryVerify", null, Mint("ExpenseReceipt", -1)));

            // The middle character becomes A, or B if it already was A, so the string always
            // differs from the signed one.
            int i = token.Length / 2;
            string tampered = token.Substring(0, i) + (token[i] == 'A' ? 'B' : 'A') + token.Substring(i + 1);
            Assert.Contains("finalizeToken is invalid or expired.", Finalize(tampered));
            // A good token gets past the signature; its entity is checked next.
            Assert.Contains("Unsupported entity type in token: tProject", Finalize(Mint("tProject", 15)));
        }
    }
}
