/*
 * Drives the server-sent events service in-process, with a SimpleWorkerRequest subclass playing
 * the browser, so no network or database is involved. NewService builds the service without
 * running its constructor and fills only its two client maps by reflection. Token encrypts a
 * cookie payload with Chilkat, and Connect registers a request and returns the completion source
 * the service holds. Tests then read the text the service wrote into each request's StringWriter
 * to check the handshake, refusals and company-scoped dispatch.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Threading.Tasks;
using System.Web;
using System.Web.Hosting;
using GALTEVIO.ServerSentEvents;
using Xunit;

namespace GALTEVIOServerSentEvents.Tests
{
    public class SSEServiceTests
    {
        /// <summary>A browser request to the handler: Accept and Cookie headers in, the streamed response out.</summary>
        private class BrowserRequest : SimpleWorkerRequest
        {
            private readonly string _cookie;
            public readonly StringWriter Output;

            /// <summary>
            /// The base call maps the virtual root "/" to the temp folder and the page to the
            /// handler name, with an empty query string. The same writer is kept in Output so tests
            /// can read what the service wrote.
            /// </summary>
            public BrowserRequest(string cookie, StringWriter output)
                : base("/", Path.GetTempPath(), "notificationsSSE.ashx", "", output)
            {
                _cookie = cookie;
                Output = output;
            }

            public override string GetKnownRequestHeader(int index)
            {
                if (index == HeaderAccept) return "text/event-stream";
                // A null cookie yields no Cookie header at all, which is how the "missing" case is
                // produced. Otherwise the token goes out as the value of cookie "a".
                if (index == HeaderCookie) return _cookie == null ? null : "a=" + _cookie;
                return base.GetKnownRequestHeader(index);
            }
        }

        // The service's constructor reads the queue's max key from SQL Server; the tests build it
        // without that read, with its client maps, and drive its own registration and dispatch.
        private static SSEService NewService()
        {
            // GetUninitializedObject allocates the service without calling any constructor, so
            // every field starts at null or zero.
            var service = (SSEService)FormatterServices.GetUninitializedObject(typeof(SSEService));
            // Only these two maps are created, each through its field type's parameterless
            // constructor. Every other field keeps its default, so tests stay with members that
            // use just these maps.
            foreach (string name in new[] { "_clients", "_groups" })
            {
                FieldInfo field = typeof(SSEService).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance);
                field.SetValue(service, Activator.CreateInstance(field.FieldType));
            }
            return service;
        }

        // The "a" cookie as WJAPP sets it: AES-128-CBC, hex, of "x|userKey|companyKey|expiresUtc".
        private static string Token(string plain)
        {
            // The cipher, mode, key length, padding and hex encoding are set before the key and
            // IV, so EncryptStringENC returns a hex string.
            var crypt = new Chilkat.Crypt2 { CryptAlgorithm = "aes", CipherMode = "cbc", KeyLength = 128, PaddingScheme = 0, EncodingMode = "hex" };
            crypt.SetEncodedIV("", "ascii");
            crypt.SetEncodedKey("ENCRYPTION_KEY", "ascii");
            return crypt.EncryptStringENC(plain);
        }

        private static BrowserRequest Connect(SSEService service, string cookie, out TaskCompletionSource<bool> tcs)
        {
            var request = new BrowserRequest(cookie, new StringWriter());
            tcs = new TaskCompletionSource<bool>();
            // Wait blocks until registration has either written the handshake or refused the
            // client. The completion source shows the test whether the service finished the
            // connection.
            service.RegisterClient(new HttpContext(request), tcs).Wait();
            return request;
        }

        [Fact]
        public void ValidCookieGetsHandshakeAndJoinsItsCompanyGroup()
        {
            SSEService service = NewService();
            BrowserRequest browser = Connect(service, Token("x|12|7|2999-01-01 00:00:00"), out var tcs);

            string stream = browser.Output.ToString();
            // Splitting on the handshake prefix yields one more piece than there are occurrences,
            // so subtracting one counts exactly four handshake events.
            Assert.Equal(4, stream.Split(new[] { "event:handshake\ndata:" }, StringSplitOptions.None).Length - 1);
            Assert.Contains("Handshake.Hello", stream);
            Assert.Contains("Handshake.Groups CompanyKey 7 Companies 7", stream);
            Assert.Contains("Handshake.Group CompanyKey 7 Users 12", stream);
            Assert.Contains("Handshake.Ready", stream);
            // An accepted client's completion source stays pending, which keeps its stream open. A
            // refused client's source is completed.
            Assert.False(tcs.Task.IsCompleted);
            Assert.Single(service.GetClients("7"));
        }

        [Theory]
        [InlineData("tampered")]
        [InlineData("expired")]
        [InlineData("missing")]
        public void BadCookieIsRefusedWithoutRegistering(string kind)
        {
            string cookie = null;
            if (kind == "expired") cookie = Token("x|12|7|2000-01-01 00:00:00");
            if (kind == "tampered")
            {
                cookie = Token("x|12|7|2999-01-01 00:00:00");
                // Changing only the first hex character keeps the token well-formed hex but alters
                // the ciphertext.
                cookie = (cookie[0] == 'A' ? "B" : "A") + cookie.Substring(1);
            }
            SSEService service = NewService();
            BrowserRequest browser = Connect(service, cookie, out var tcs);

            Assert.True(tcs.Task.IsCompleted);
            Assert.Equal("", browser.Output.ToString());
            // A refused request must leave nothing behind: no client is found under the empty key
            // and nothing was written to the response.
            Assert.Empty(service.GetClients(""));
        }

        [Fact]
        public async Task QueuedRowReachesOnlyItsCompanysClients()
        {
            SSEService service = NewService();
            BrowserRequest own = Connect(service, Token("x|12|7|2999-01-01 00:00:00"), out _);
            BrowserRequest other = Connect(service, Token("x|13|8|2999-01-01 00:00:00"), out _);

            // What the poll loop sends for a tRTNQueue row of company 7.
            await service.SendEventAsync("7", new ServerSentEvent("{\"data\":{\"RTNQueueKey\":\"41\"}}", "", ""));

            // An empty event name still produces an "event:" line, and the message ends with the
            // blank line that closes an SSE event.
            Assert.Contains("event:\ndata:{\"data\":{\"RTNQueueKey\":\"41\"}}\n\n", own.Output.ToString());
            Assert.DoesNotContain("RTNQueueKey", other.Output.ToString());

            // Data of several lines goes out as one "data:" field per line.
            await service.SendEventAsync("7", new ServerSentEvent("line 1\r\nline 2", "", ""));
            // The CRLF is split so each line becomes its own data field and no carriage return
            // reaches the stream.
            Assert.Contains("event:\ndata:line 1\ndata:line 2\n\n", own.Output.ToString());
        }
    }
}
