// Stands in for the COM Scripting.FileSystemObject: hands out folder and file objects for a path.
using System.IO;
using System.Runtime.InteropServices;

namespace Scripting
{
    [ComVisible(true), ProgId("Scripting.FileSystemObject")]
    public class FileSystemObject
    {
        /// <summary>The folder at the path; a missing folder throws as the COM object does.</summary>
        public Folder GetFolder(string path)
        {
            if (!Directory.Exists(path)) throw new DirectoryNotFoundException("Path not found: " + path);
            return new Folder(path);
        }

        /// <summary>The file at the path; a missing file throws as the COM object does.</summary>
        public File GetFile(string path)
        {
            if (!System.IO.File.Exists(path)) throw new FileNotFoundException("File not found", path);
            return new File(path);
        }
    }
}
