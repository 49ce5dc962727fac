// Stands in for ABCUpload's UploadedFile: one posted file, its names and how to save it.
using System.IO;
using System.Text;
using System.Web;

namespace WebSupergoo.ABCUpload6
{
    public class UploadedFile
    {
        private readonly HttpPostedFile _file;

        internal UploadedFile(HttpPostedFile file) { _file = file; }

        /// <summary>The name as the browser sent it (some browsers send the whole client path).</summary>
        public string FileName { get { return _file.FileName; } }

        /// <summary>The file name alone, with characters Windows does not allow in names replaced by '_'.</summary>
        public string WinSafeFileName
        {
            get
            {
                string name = FileName ?? "";
                int cut = name.LastIndexOfAny(new[] { '\\', '/', ':' });
                if (cut >= 0) name = name.Substring(cut + 1);
                var sb = new StringBuilder(name.Length);
                foreach (char c in name) sb.Append("<>\"|?*".IndexOf(c) >= 0 || c < ' ' ? '_' : c);
                return sb.ToString();
            }
        }

        /// <summary>The extension without its dot, e.g. "csv".</summary>
        public string Extension { get { return Path.GetExtension(WinSafeFileName).TrimStart('.'); } }

        public int ContentLength { get { return _file.ContentLength; } }
        public string ContentType { get { return _file.ContentType; } }
        public Stream DataStream { get { return _file.InputStream; } }

        /// <summary>
        /// True for a MacBinary-encoded upload: a 128-byte header with zero bytes at 0, 74 and 82 and a
        /// name length of 1 to 63 at byte 1.
        /// </summary>
        public bool MacBinary
        {
            get
            {
                if (_file.ContentLength < 128) return false;
                var s = _file.InputStream;
                long pos = s.Position;
                var h = new byte[128];
                s.Position = 0;
                int n = s.Read(h, 0, 128);
                s.Position = pos;
                return n == 128 && h[0] == 0 && h[74] == 0 && h[82] == 0 && h[1] >= 1 && h[1] <= 63;
            }
        }

        public void SaveAs(string path) { _file.SaveAs(path); }

        /// <summary>
        /// Saves a MacBinary upload into the folder under its file name, keeping only the data fork
        /// (the bytes after the 128-byte header, as long as the header's data-fork length says).
        /// </summary>
        public void SaveSFM(string folder)
        {
            var s = _file.InputStream;
            s.Position = 0;
            var h = new byte[128];
            s.Read(h, 0, 128);
            int length = (h[83] << 24) | (h[84] << 16) | (h[85] << 8) | h[86];
            var data = new byte[length];
            int read = 0;
            while (read < length)
            {
                int n = s.Read(data, read, length - read);
                if (n <= 0) break;
                read += n;
            }
            File.WriteAllBytes(Path.Combine(folder, WinSafeFileName), data);
        }
    }
}
