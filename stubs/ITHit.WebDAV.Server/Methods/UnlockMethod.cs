// Stands in for ITHit's UNLOCK handler (WebDAV server engine): removes the lock named in the Lock-Token header.
namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class UnlockMethod : MethodBase
    {
        internal UnlockMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            var target = item as ILock;
            if (target == null) { HttpResponse.StatusCode = item == null ? 404 : 405; return; }
            string token = Engine.BareToken(request.Headers["Lock-Token"]);
            if (token.Length == 0) { HttpResponse.StatusCode = 400; return; }
            Answer(target.Unlock(token));
        }
    }
}
