using System.IO;
using System.IO.Compression;

namespace PaymentGateway {
  /// <summary>
  /// A write-only stream that deflates what is written into the output u. Subclasses frame the
  /// deflate data: WriteHeader runs before the first compressed byte, WriteFooter after the last.
  /// </summary>
  internal abstract class CompressionStreamBase : Stream {
    protected internal StreamBuffer u;
    private DeflateStream deflate;
    private bool started = false;
    private bool finished = false;

    protected CompressionStreamBase(StreamBuffer output) {
      u = output;
      deflate = new DeflateStream((Stream)output, CompressionMode.Compress, true);
    }

    protected internal virtual void WriteHeader() {
    }

    protected internal virtual void WriteFooter() {
    }

    public override void Write(byte[] buffer, int offset, int count) {
      if (!started) {
        started = true;
        WriteHeader();
      }
      deflate.Write(buffer, offset, count);
    }

    /// <summary>Ends the deflate data and writes the footer; the output stays open.</summary>
    protected override void Dispose(bool disposing) {
      if (disposing && !finished) {
        finished = true;
        if (!started) {
          started = true;
          WriteHeader();
        }
        deflate.Dispose();
        WriteFooter();
      }
      base.Dispose(disposing);
    }

    public override bool CanRead { get { return false; } }
    public override bool CanSeek { get { return false; } }
    public override bool CanWrite { get { return !finished; } }
    public override long Length { get { throw new System.NotSupportedException(); } }
    public override long Position { get { throw new System.NotSupportedException(); } set { throw new System.NotSupportedException(); } }
    public override void Flush() { deflate.Flush(); }
    public override int Read(byte[] buffer, int offset, int count) { throw new System.NotSupportedException(); }
    public override long Seek(long offset, SeekOrigin origin) { throw new System.NotSupportedException(); }
    public override void SetLength(long value) { throw new System.NotSupportedException(); }
  }
}
