// Stands in for ABCUpload's file collection: the posted files by form field name or by position.
using System.Web;

namespace WebSupergoo.ABCUpload6
{
    public class UploadedFileCollection
    {
        private readonly HttpFileCollection _files;

        internal UploadedFileCollection(HttpFileCollection files) { _files = files; }

        public int Count { get { return _files == null ? 0 : _files.Count; } }

        /// <summary>The file posted under this field, or null when none was.</summary>
        public UploadedFile this[string name]
        {
            get
            {
                var f = _files == null ? null : _files[name];
                return f == null ? null : new UploadedFile(f);
            }
        }

        public UploadedFile this[int index]
        {
            get { return index < Count ? new UploadedFile(_files[index]) : null; }
        }
    }
}
