// Stands in for ITHit's OPTIONS handler (WebDAV server engine): announces WebDAV classes 1 and 2 and the verbs.
namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class OptionsMethod : MethodBase
    {
        internal OptionsMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            HttpResponse.AppendHeader("DAV", "1, 2");
            HttpResponse.AppendHeader("MS-Author-Via", "DAV");
            HttpResponse.AppendHeader("Allow", "OPTIONS, GET, HEAD, POST, PUT, DELETE, PROPFIND, PROPPATCH, MKCOL, COPY, MOVE, LOCK, UNLOCK");
            HttpResponse.StatusCode = 200;
        }
    }
}
