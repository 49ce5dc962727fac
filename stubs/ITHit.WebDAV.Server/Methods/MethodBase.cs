// Stands in for ITHit's built-in verb handlers (WebDAV server engine): what they share.
using System.Web;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server.Methods
{
    internal abstract class MethodBase : IMethodHandler
    {
        protected MethodBase(Engine engine) { Engine = engine; }

        protected Engine Engine { get; }
        protected HttpRequest HttpRequest { get { return Engine.Context.Request; } }
        protected HttpResponse HttpResponse { get { return Engine.Context.Response; } }
        protected string ItemPath { get { return Engine.RelativePath(HttpRequest.Path); } }

        public abstract void ProcessRequest(Request request, IResponse response, IHierarchyItem item);

        /// <summary>Answers with the status of result; a multistatus that is not all success goes out as a 207 body.</summary>
        protected void Answer(WebDAVResponse result, int successStatus = 0)
        {
            if (result == null) { HttpResponse.StatusCode = 500; return; }
            var multi = result as MultistatusResponse;
            if (multi != null && !multi.IsSuccess)
            {
                using (var xml = new DavXml(HttpResponse, 207))
                {
                    xml.Writer.WriteStartElement("multistatus", DavXml.Dav);
                    foreach (ItemResponse r in multi.Responses)
                    {
                        xml.Writer.WriteStartElement("response", DavXml.Dav);
                        xml.Writer.WriteElementString("href", DavXml.Dav, r.Href);
                        xml.Status(r.Response);
                        xml.Writer.WriteEndElement();
                    }
                    xml.Writer.WriteEndElement();
                }
                return;
            }
            HttpResponse.StatusCode = result.IsSuccess && successStatus > 0 ? successStatus : (multi != null ? 204 : result.StatusCode);
        }

        protected IFolder ParentFolder(string path)
        {
            return path.Length == 0 ? null : Engine.GetHierarchyItem(Engine.ParentPath(path)) as IFolder;
        }
    }
}
