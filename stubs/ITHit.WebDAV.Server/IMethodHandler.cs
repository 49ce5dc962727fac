// Stands in for ITHit's IMethodHandler (WebDAV server engine): one handler per HTTP verb, registered on the Engine.
namespace ITHit.WebDAV.Server
{
    public interface IMethodHandler
    {
        void ProcessRequest(Request request, IResponse response, IHierarchyItem item);
    }
}
