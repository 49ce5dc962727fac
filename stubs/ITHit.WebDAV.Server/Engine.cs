// Stands in for ITHit's Engine (WebDAV server engine): maps the request URL to an item, hands the verb to its registered handler, and answers with WebDAV status and XML.
using System;
using System.Collections.Generic;
using System.Web;
using ITHit.WebDAV.Server.Methods;

namespace ITHit.WebDAV.Server
{
    public abstract class Engine
    {
        private readonly Dictionary<string, IMethodHandler> _handlers = new Dictionary<string, IMethodHandler>(StringComparer.OrdinalIgnoreCase);

        protected Engine()
        {
            var copyMove = new CopyMoveMethod(this);
            var put = new PutMethod(this);
            _handlers["OPTIONS"] = new OptionsMethod(this);
            _handlers["GET"] = new GetMethod(this);
            _handlers["HEAD"] = _handlers["GET"];
            _handlers["PROPFIND"] = new PropfindMethod(this);
            _handlers["PROPPATCH"] = new ProppatchMethod(this);
            _handlers["MKCOL"] = new MkcolMethod(this);
            _handlers["PUT"] = put;
            _handlers["POST"] = put;
            _handlers["DELETE"] = new DeleteMethod(this);
            _handlers["COPY"] = copyMove;
            _handlers["MOVE"] = copyMove;
            _handlers["LOCK"] = new LockMethod(this);
            _handlers["UNLOCK"] = new UnlockMethod(this);
        }

        /// <summary>The item at a path relative to the application ("" is the root), or null.</summary>
        public abstract IHierarchyItem GetHierarchyItem(string path);

        public abstract string License { get; }

        /// <summary>The request being run.</summary>
        public Request Request { get; private set; }

        internal HttpContext Context { get; private set; }

        /// <summary>Puts handler in place for method and returns the handler it replaces.</summary>
        public IMethodHandler RegisterMethodHandler(string method, IMethodHandler handler)
        {
            IMethodHandler original;
            _handlers.TryGetValue(method, out original);
            _handlers[method] = handler;
            return original;
        }

        public void Run(HttpContext context)
        {
            Context = context;
            Request = new Request(context.Request);
            var response = new HttpResponseAdapter(context.Response);
            IMethodHandler handler;
            if (!_handlers.TryGetValue(context.Request.HttpMethod, out handler) || handler == null)
            {
                context.Response.StatusCode = 501;
                return;
            }
            handler.ProcessRequest(Request, response, GetHierarchyItem(RelativePath(context.Request.Path)));
        }

        /// <summary>A decoded URL path of this site as a path relative to the application, trailing "/" dropped.</summary>
        internal string RelativePath(string path)
        {
            path = path ?? "";
            string app = (HttpRuntime.AppDomainAppVirtualPath ?? Context.Request.ApplicationPath ?? "/").TrimEnd('/');
            if (app.Length > 0 && path.StartsWith(app, StringComparison.OrdinalIgnoreCase)) path = path.Substring(app.Length);
            return path.Trim('/');
        }

        /// <summary>A Destination header (absolute URL or path) as a path relative to the application.</summary>
        internal string DestinationPath(string destination)
        {
            Uri uri;
            string path = (destination ?? "").Trim();
            if (Uri.TryCreate(path, UriKind.Absolute, out uri) && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps))
                path = uri.AbsolutePath;
            return RelativePath(Uri.UnescapeDataString(path));
        }

        /// <summary>The URL path of an item, each segment escaped; folders end in "/".</summary>
        internal string Href(IHierarchyItem item)
        {
            string app = (HttpRuntime.AppDomainAppVirtualPath ?? Context.Request.ApplicationPath ?? "/").TrimEnd('/');
            var parts = (item.Path ?? "").Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < parts.Length; i++) parts[i] = Uri.EscapeDataString(parts[i]);
            string href = app + "/" + string.Join("/", parts);
            if (item is IFolder && !href.EndsWith("/")) href += "/";
            return href;
        }

        internal static string ParentPath(string path)
        {
            int i = path.LastIndexOf('/');
            return i < 0 ? "" : path.Substring(0, i);
        }

        internal static string LastSegment(string path)
        {
            return path.Substring(path.LastIndexOf('/') + 1);
        }

        internal static string BareToken(string token)
        {
            token = (token ?? "").Trim().Trim('<', '>');
            return token.StartsWith("opaquelocktoken:", StringComparison.OrdinalIgnoreCase) ? token.Substring(16) : token;
        }
    }
}
