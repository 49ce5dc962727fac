// Stands in for NtfsStreamsEngine's AlternateDataStreamInfo (NTFS alternate data streams): no such streams here, so each item's named streams are entries of one sidecar zip, kept outside the served tree under the temp folder.
using System;
using System.ComponentModel;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Text;

namespace NtfsStreamsEngine
{
    public class AlternateDataStreamInfo
    {
        private const int ErrorFileNotFound = 2;
        private static readonly object Sync = new object();
        private readonly string _sidecar;
        private readonly string _stream;

        public AlternateDataStreamInfo(string filePath, string streamName)
        {
            _stream = streamName;
            _sidecar = SidecarPath(filePath);
        }

        // The folder holding the sidecars.
        private static readonly string StoreFolder = Path.Combine(Path.GetTempPath(), "ntfs-streams");

        // One sidecar per item, named by a hash of its full path (case-folded, as NTFS names are).
        private static string SidecarPath(string filePath)
        {
            string full = Path.GetFullPath(filePath).TrimEnd('\\', '/').ToLowerInvariant();
            using (var sha = SHA1.Create())
            {
                var hash = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(full))).Replace("-", "");
                return Path.Combine(StoreFolder, hash + ".zip");
            }
        }

        /// <summary>The stream's text; a stream that does not exist throws Win32Exception (file not found), as on NTFS.</summary>
        public StreamReader OpenText()
        {
            lock (Sync)
            {
                if (File.Exists(_sidecar))
                {
                    using (ZipArchive zip = ZipFile.OpenRead(_sidecar))
                    {
                        ZipArchiveEntry entry = zip.GetEntry(_stream);
                        if (entry != null)
                        {
                            var copy = new MemoryStream();
                            using (Stream s = entry.Open()) s.CopyTo(copy);
                            copy.Position = 0;
                            return new StreamReader(copy, Encoding.UTF8);
                        }
                    }
                }
            }
            throw new Win32Exception(ErrorFileNotFound, "The stream '" + _stream + "' does not exist.");
        }

        /// <summary>A stream that replaces the stream's content when it is closed.</summary>
        public Stream OpenWrite()
        {
            return new PendingStream(this);
        }

        public void Delete()
        {
            lock (Sync)
            {
                if (!File.Exists(_sidecar)) return;
                bool empty;
                using (ZipArchive zip = ZipFile.Open(_sidecar, ZipArchiveMode.Update))
                {
                    ZipArchiveEntry entry = zip.GetEntry(_stream);
                    if (entry != null) entry.Delete();
                    empty = zip.Entries.Count == 0;
                }
                if (empty) File.Delete(_sidecar);
            }
        }

        private void Save(byte[] content)
        {
            lock (Sync)
            {
                Directory.CreateDirectory(StoreFolder);
                using (ZipArchive zip = ZipFile.Open(_sidecar, ZipArchiveMode.Update))
                {
                    ZipArchiveEntry old = zip.GetEntry(_stream);
                    if (old != null) old.Delete();
                    using (Stream s = zip.CreateEntry(_stream).Open()) s.Write(content, 0, content.Length);
                }
            }
        }

        private sealed class PendingStream : MemoryStream
        {
            private AlternateDataStreamInfo _owner;

            internal PendingStream(AlternateDataStreamInfo owner) { _owner = owner; }

            protected override void Dispose(bool disposing)
            {
                if (disposing && _owner != null)
                {
                    AlternateDataStreamInfo owner = _owner;
                    _owner = null;
                    owner.Save(ToArray());
                }
                base.Dispose(disposing);
            }
        }
    }
}
