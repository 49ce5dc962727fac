/*
 * Adapts any Stream by passing every read, write, seek, length, position and flush call straight
 * to the wrapped stream given at construction, so a caller sees exactly the inner stream's
 * capabilities and data. The wrapper keeps no buffer or state of its own beyond that one
 * reference.
 */
using System.IO;

namespace PaymentGateway{
    internal sealed class DelegatingStream : Stream {
        public DelegatingStream(Stream innerStream) {
            inner = innerStream;
        }

        public override bool CanRead {
            get {
                return inner.CanRead;
            }
        }

        public override bool CanSeek {
            get {
                return inner.CanSeek;
            }
        }

        public override bool CanWrite {
            get {
                return inner.CanWrite;
            }
        }

        public override void Flush() {
            inner.Flush();
        }

        public override long Length {
            get {
                return inner.Length;
            }
        }

        public override long Position {
            get {
                return inner.Position;
            }
            set{
                inner.Position = value;
            }
        }

        public override int Read(byte[] buffer, int offset, int count) {
            return inner.Read(buffer, offset, count);
        }

        public override long Seek(long offset, SeekOrigin origin) {
            return inner.Seek(offset, origin);
        }

        public override void SetLength(long value) {
            inner.SetLength(value);
        }

        public override void Write(byte[] buffer, int offset, int count) {
            inner.Write(buffer, offset, count);         
        }

        /// <summary>
        /// Closing the wrapper first runs the base Stream close and then closes the wrapped stream
        /// as well, so a caller does not need to close the inner stream separately.
        /// </summary>
        public override void Close() {
            base.Close();
            if (inner != null){
                inner.Close();
            }
        }

        private Stream inner;
    }
}
