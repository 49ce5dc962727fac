/*
 * Opens an existing file read-only, letting others read and write it, and stores it as the
 * buffer's stream; IOExceptions propagate unchanged and other failures are wrapped in an
 * IOException.
 */
using System;
using System.IO;

namespace PaymentGateway{
    internal sealed class FileByteStream : StreamBuffer{
        internal FileByteStream(TempFile file) : this(file.GetPath()) {
        }

        internal FileByteStream(String fileName) {
            try{
                stream = TempFile.OpenStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite);
            }
            catch(System.IO.IOException){
                throw;
            }
            catch(Exception e){
                throw new IOException(e.Message, e);
            }
        }
    }
}
