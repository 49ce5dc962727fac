// Stands in for the COM Scripting Folder: a folder's total size.
using System.IO;

namespace Scripting
{
    public class Folder
    {
        private readonly string _path;

        internal Folder(string path) { _path = path; }

        public string Path { get { return _path; } }

        /// <summary>The bytes of all files in the folder and its subfolders.</summary>
        public double Size
        {
            get
            {
                double total = 0;
                foreach (var f in new DirectoryInfo(_path).GetFiles("*", SearchOption.AllDirectories)) total += f.Length;
                return total;
            }
        }
    }
}
