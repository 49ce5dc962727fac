// Stands in for Chilkat's Zip: builds a zip from a folder (with excluded folders), and opens one from a file or memory to read or extract its entries, done by System.IO.Compression.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;

namespace Chilkat
{
    public class Zip
    {
        private readonly List<string> _files = new List<string>();
        private readonly List<string> _excluded = new List<string>();
        private readonly List<ZipEntry> _entries = new List<ZipEntry>();
        private string _zipPath;
        private string _root;

        /// <summary>
        /// TempDir is kept here but never read, whereas Chilkat's Zip uses it as the folder for its
        /// temporary files.
        /// </summary>
        public string TempDir { get; set; } = Path.GetTempPath();
        public string AppendFromDir { get; set; } = "";
        public string LastErrorText { get; private set; } = "";

        public int NumEntries { get { return _entries.Count; } }

        public bool NewZip(string zipPath)
        {
            _zipPath = zipPath;
            _files.Clear();
            _entries.Clear();
            _root = null;
            return true;
        }

        /// <summary>Files under this folder are left out of AppendFiles.</summary>
        public void ExcludeDir(string dirPath)
        {
            if (!string.IsNullOrEmpty(dirPath)) _excluded.Add(Path.GetFullPath(dirPath).TrimEnd('\\', '/'));
        }

        /// <summary>Queues the files matching pattern ("*" or "folder\*.*"; a pattern without a folder is taken in AppendFromDir), with recurse also from subfolders.</summary>
        public bool AppendFiles(string pattern, bool recurse)
        {
            LastErrorText = "";
            try
            {
                int cut = Math.Max(pattern.LastIndexOf('\\'), pattern.LastIndexOf('/'));
                string dir = cut >= 0 ? pattern.Substring(0, cut) : AppendFromDir;
                if (cut >= 0) pattern = pattern.Substring(cut + 1);
                if (pattern == "*.*") pattern = "*";
                _root = Path.GetFullPath(dir).TrimEnd('\\', '/');
                foreach (string f in Directory.GetFiles(dir, pattern, recurse ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly))
                {
                    string full = Path.GetFullPath(f);
                    if (full.Equals(Path.GetFullPath(_zipPath ?? ""), StringComparison.OrdinalIgnoreCase)) continue;
                    if (!_excluded.Exists(x => full.StartsWith(x + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase))) _files.Add(full);
                }
                return true;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }

        public bool WriteZipAndClose()
        {
            LastErrorText = "";
            try
            {
                if (File.Exists(_zipPath)) File.Delete(_zipPath);
                using (ZipArchive zip = ZipFile.Open(_zipPath, ZipArchiveMode.Create))
                    foreach (string f in _files)
                        zip.CreateEntryFromFile(f, f.Substring(_root.Length + 1).Replace('\\', '/'));
                _files.Clear();
                return true;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException || ex is NullReferenceException)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }

        public bool OpenZip(string zipPath)
        {
            try { return OpenFromMemory(File.ReadAllBytes(zipPath)); }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// No password can be given to this stub, so it opens no password-protected zip, unlike
        /// Chilkat's Zip, which opens one after SetPassword.
        /// </summary>
        public bool OpenFromMemory(byte[] data)
        {
            LastErrorText = "";
            _entries.Clear();
            try
            {
                using (var zip = new ZipArchive(new MemoryStream(data), ZipArchiveMode.Read))
                    foreach (ZipArchiveEntry e in zip.Entries)
                    {
                        var content = new MemoryStream();
                        using (Stream s = e.Open()) s.CopyTo(content);
                        _entries.Add(new ZipEntry(e.FullName, content.ToArray()));
                    }
                return true;
            }
            catch (InvalidDataException ex)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }

        public ZipEntry GetEntryByIndex(int index) { return index >= 0 && index < _entries.Count ? _entries[index] : null; }

        public ZipEntry GetEntryByName(string name)
        {
            string wanted = (name ?? "").Replace('\\', '/');
            return _entries.Find(e => e.FileName.Replace('\\', '/').Equals(wanted, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Extracts every entry under dirPath with its folders, overwriting files; an entry that would land outside dirPath stops it.</summary>
        public bool Extract(string dirPath)
        {
            LastErrorText = "";
            string root = Path.GetFullPath(dirPath).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            try
            {
                foreach (ZipEntry e in _entries)
                {
                    string target = Path.GetFullPath(Path.Combine(root, e.FileName.Replace('\\', '/').Replace('/', Path.DirectorySeparatorChar)));
                    if (!target.StartsWith(root, StringComparison.OrdinalIgnoreCase)) { LastErrorText = "Entry outside the folder: " + e.FileName; return false; }
                    e.ExtractTo(root, true);
                }
                return true;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                LastErrorText = ex.Message;
                return false;
            }
        }
    }
}
