// Stands in for ITHit's DELETE handler (WebDAV server engine).
namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class DeleteMethod : MethodBase
    {
        internal DeleteMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            if (item == null) { HttpResponse.StatusCode = 404; return; }
            Answer(item.Delete());
        }
    }
}
