// Stands in for the COM Scripting File: a file's size.
using System.IO;

namespace Scripting
{
    public class File
    {
        private readonly string _path;

        internal File(string path) { _path = path; }

        public string Path { get { return _path; } }

        public double Size { get { return new FileInfo(_path).Length; } }
    }
}
