/*
 * The constructor starts the listener and a background serving loop at once. A test sets Answer
 * before calling the code under test, then reads Requests once the calls return. Dispose closes
 * the listener, which ends the loop.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading.Tasks;

namespace GALTEVIOFrameworkCSUtilityAI.Tests
{
    /// <summary>
    /// Qdrant, the embedder and Gemini on 127.0.0.1 (the address App.config gives): each request
    /// is recorded and answered by the test's Answer (path + query, body) → JSON; null gives 404.
    /// </summary>
    internal sealed class FakeAIServices : IDisposable
    {
        /// <summary>
        /// The prefix is fixed, so only one instance can listen at a time.
        /// </summary>
        public const string Url = "http://127.0.0.1:18017";
        private readonly HttpListener _listener = new HttpListener();
        /// <summary>
        /// Requests are kept in arrival order as (path with query, body) pairs. The loop adds to
        /// the list under a lock on the list itself.
        /// </summary>
        public readonly List<KeyValuePair<string, string>> Requests = new List<KeyValuePair<string, string>>();
        public Func<string, string, string> Answer = (path, body) => null;

        public FakeAIServices()
        {
            _listener.Prefixes.Add(Url + "/");
            _listener.Start();
            Task.Run(Serve);
        }

        private async Task Serve()
        {
            while (true)
            {
                HttpListenerContext context;
                // After Dispose closes the listener, this await throws, and the catch ends the
                // loop.
                try { context = await _listener.GetContextAsync(); }
                catch (Exception) { return; }
                string body = new StreamReader(context.Request.InputStream, Encoding.UTF8).ReadToEnd();
                string path = context.Request.Url.PathAndQuery;
                lock (Requests) Requests.Add(new KeyValuePair<string, string>(path, body));
                string reply = Answer(path, body);
                // A null reply is sent as "{}" with status 404. Any other reply is sent as-is with
                // status 200.
                byte[] bytes = Encoding.UTF8.GetBytes(reply ?? "{}");
                context.Response.StatusCode = reply == null ? 404 : 200;
                context.Response.ContentType = "application/json";
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            _listener.Close();
        }
    }
}
