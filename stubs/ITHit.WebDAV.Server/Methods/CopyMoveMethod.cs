// Stands in for ITHit's COPY and MOVE handlers (WebDAV server engine): to the Destination header, honouring Overwrite and Depth.
namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class CopyMoveMethod : MethodBase
    {
        internal CopyMoveMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            if (item == null) { HttpResponse.StatusCode = 404; return; }
            string destination = request.Headers["Destination"];
            if (string.IsNullOrEmpty(destination)) { HttpResponse.StatusCode = 400; return; }
            string destPath = Engine.DestinationPath(destination);
            if (destPath == ItemPath) { HttpResponse.StatusCode = 403; return; }
            bool existed = Engine.GetHierarchyItem(destPath) != null;
            if (existed && !request.Overwrite) { HttpResponse.StatusCode = 412; return; }
            IFolder parent = ParentFolder(destPath);
            if (parent == null) { HttpResponse.StatusCode = 409; return; }
            string name = Engine.LastSegment(destPath);
            if (request.HttpMethod == "MOVE") Answer(item.MoveTo(parent, name), existed ? 204 : 201);
            else Answer(item.CopyTo(parent, name, request.Depth != "0"), existed ? 204 : 201);
        }
    }
}
