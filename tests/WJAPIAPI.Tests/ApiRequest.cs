using System.IO;
using System.Text;
using System.Web;
using System.Web.Hosting;

namespace WJAPIAPI.Tests
{
    /// <summary>A request to 127.0.0.1 with a verb, a path and a JSON body, as 016's HttpHandler receives it.</summary>
    internal class ApiRequest : SimpleWorkerRequest
    {
        // The test folder stands as the site root, so the configuration read is its Web.config, as on the WJAPP site.
        static ApiRequest()
        {
            System.AppDomain.CurrentDomain.SetData(".appPath", System.AppDomain.CurrentDomain.BaseDirectory);
            System.AppDomain.CurrentDomain.SetData(".appVPath", "/");
        }

        /// <summary>Sets the site root up before a test that reads configuration without a request.</summary>
        public static void Site() { }

        private readonly string _verb;
        private readonly byte[] _body;
        public readonly StringWriter Output;

        private ApiRequest(string verb, string page, string body, StringWriter output)
            : base("/", Path.GetTempPath(), page, "", output)
        {
            _verb = verb;
            _body = Encoding.UTF8.GetBytes(body ?? "");
            Output = output;
        }

        /// <summary>A request with verb and body, for the OAuth handler, which reads them itself.</summary>
        public static HttpContext Begin(string verb, string page, string body = null, params string[] settings)
        {
            return Settle(new HttpContext(new ApiRequest(verb, page, body, new StringWriter())), settings);
        }

        /// <summary>A request for an endpoint whose verb and body processRequest has already read.</summary>
        public static HttpContext Plain(string page, params string[] settings)
        {
            return Settle(new HttpContext(new HttpRequest("", "http://127.0.0.1/" + page, ""), new HttpResponse(new StringWriter())), settings);
        }

        private static HttpContext Settle(HttpContext context, string[] settings)
        {
            HttpContext.Current = context;
            // Application state stands before appSettings in GetAppSetting.
            for (int i = 0; i + 1 < settings.Length; i += 2)
                context.Application[settings[i]] = settings[i + 1];
            return context;
        }

        public static string Written(HttpContext context)
        {
            context.Response.Flush();
            return ((ApiRequest)((System.IServiceProvider)context).GetService(typeof(HttpWorkerRequest))).Output.ToString();
        }

        public override string GetHttpVerbName() => _verb;
        public override byte[] GetPreloadedEntityBody() => _body;
        public override bool IsEntireEntityBodyIsPreloaded() => true;
        public override string GetKnownRequestHeader(int index)
        {
            if (index == HeaderContentLength) return _body.Length.ToString();
            if (index == HeaderContentType) return _body.Length > 0 ? "application/json" : null;
            if (index == HeaderHost) return "127.0.0.1";
            return base.GetKnownRequestHeader(index);
        }
    }
}
