// Stands in for Chilkat's ZipEntry: one file or folder of an opened Zip, held in memory.
using System;
using System.IO;

namespace Chilkat
{
    public class ZipEntry
    {
        private readonly byte[] _data;

        internal ZipEntry(string fileName, byte[] data)
        {
            FileName = fileName;
            _data = data;
        }

        /// <summary>The path stored in the zip.</summary>
        public string FileName { get; private set; }
        public bool IsDirectory { get { return FileName.EndsWith("/") || FileName.EndsWith("\\"); } }

        /// <summary>Writes the file into dirPath by its name alone, without the stored folders.</summary>
        public bool ExtractInto(string dirPath)
        {
            try { ExtractTo(dirPath, false); return true; }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException) { return false; }
        }

        internal void ExtractTo(string dirPath, bool withFolders)
        {
            string relative = FileName.Replace('\\', '/').Replace('/', Path.DirectorySeparatorChar);
            if (!withFolders) relative = Path.GetFileName(relative.TrimEnd(Path.DirectorySeparatorChar));
            string target = Path.Combine(dirPath, relative);
            if (IsDirectory) { Directory.CreateDirectory(target); return; }
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            File.WriteAllBytes(target, _data);
        }
    }
}
