// Stands in for ABCUpload's Upload: the files posted with the current request.
using System;
using System.Web;

namespace WebSupergoo.ABCUpload6
{
    public class Upload : IDisposable
    {
        private readonly UploadedFileCollection _files;

        public Upload() : this(HttpContext.Current == null ? null : HttpContext.Current.Request.Files) { }

        public Upload(HttpFileCollection files) { _files = new UploadedFileCollection(files); }

        public UploadedFileCollection Files { get { return _files; } }

        public void Dispose() { }
    }
}
