/*
 * Opens a file for writing through TempFile.OpenStream, creating or truncating it unless append is
 * set, with no sharing unless a FileShare is given; the other overloads only fill in defaults.
 */
using System;
using System.IO;
using PaymentGateway;

namespace PaymentGateway {
    internal sealed class FileWriteStream : StreamBuffer {
        internal FileWriteStream(TempFile file) : this(file.GetFullPath(), false) {
        }

        internal FileWriteStream(TempFile file, bool append) : this(file.GetPath(), append) {
        }

        internal FileWriteStream(string path) : this(path, false) {
        }

        internal FileWriteStream(string path, bool append) : this(path, append, FileShare.None) {
        }

        internal FileWriteStream(string path, bool append, FileShare share) {
            try {
                stream = TempFile.OpenStream(path, (append ? FileMode.Append : FileMode.Create), FileAccess.Write, share);
            } catch (Exception exc) {
                throw new IOException(exc.Message, exc);
            }
        }
    }
}
