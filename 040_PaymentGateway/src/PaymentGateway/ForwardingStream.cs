/*
 * Forwards each Stream member, including the capability flags, Position, Length, Read, Write,
 * Seek, SetLength and Flush, to the single inner stream held from construction, with no buffering
 * or transformation. Any exception or limit of the inner stream surfaces unchanged through this
 * wrapper.
 */
using System.IO;

namespace PaymentGateway{
    internal sealed class ForwardingStream : Stream {
        public ForwardingStream(Stream innerStream) {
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
        /// The base close runs first, then the inner stream is closed too, so disposing this
        /// wrapper releases the wrapped stream; the null check skips that second step when no inner
        /// stream was given.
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
