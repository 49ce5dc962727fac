// Stands in for ITHit's MKCOL handler (WebDAV server engine): a new folder in an existing one.
namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class MkcolMethod : MethodBase
    {
        internal MkcolMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            var lockNull = item as ILockNull;
            if (lockNull != null) { Answer(lockNull.ConvertToFolder()); return; }
            if (item != null) { HttpResponse.StatusCode = 405; return; }
            if (request.ContentLength > 0) { HttpResponse.StatusCode = 415; return; }
            IFolder parent = ParentFolder(ItemPath);
            if (parent == null) { HttpResponse.StatusCode = 409; return; }
            Answer(parent.CreateFolder(Engine.LastSegment(ItemPath)));
        }
    }
}
