using System.IO;

namespace PaymentGateway {
  /// <summary>
  /// A write-only stream that deflates what is written into the output u, with the engine's own
  /// deflater (LzCompressor). Subclasses frame the deflate data: WriteHeader runs before the
  /// first compressed byte, WriteFooter after the last (SetFramed(false) leaves the frame out).
  /// SetLevel(level) sets the level, SyncFlush() ends a block and byte-aligns it (sync flush) so everything
  /// written so far can be inflated at the other end, Finish() ends the data.
  /// </summary>
  internal abstract class CompressionStreamBase : Stream {
    protected internal StreamBuffer output;
    private LzCompressor deflater = new LzCompressor();
    private byte[] chunk = new byte[16384];
    private bool started = false;
    private bool finished = false;
    private bool framed = true;

    protected CompressionStreamBase(StreamBuffer output) {
      this.output = output;
      deflater.SetLevel(6);
    }

    protected internal virtual void WriteHeader() {
    }

    protected internal virtual void WriteFooter() {
    }

    /// <summary>Whether the header and footer frame the deflate data.</summary>
    public void SetFramed(bool value) {
      framed = value;
    }

    /// <summary>The compression level (1 to 6; lower and higher values are clamped).</summary>
    public void SetLevel(int level) {
      deflater.SetLevel(level);
    }

    /// <summary>Writes out all data compressed so far, ending on a byte boundary.</summary>
    public void SyncFlush() {
      Start();
      deflater.FinishState = 3;
      Drain();
      // An empty stored block aligns the output to a byte (the zlib sync flush marker).
      deflater.Output.WriteBits(0, 3);
      deflater.Output.FlushBits();
      deflater.Output.WriteBits(0, 16);
      deflater.Output.WriteBits(0xFFFF, 16);
      Drain();
    }

    /// <summary>Ends the deflate data (writes the footer).</summary>
    public void Finish() {
      Close();
    }

    private void Start() {
      if (!started) {
        started = true;
        if (framed) WriteHeader();
      }
    }

    private void Drain() {
      int count;
      while ((count = deflater.Deflate(chunk, 0, chunk.Length)) > 0) {
        output.WriteRange(chunk, 0, count);
      }
    }

    /// <summary>Compresses the data in pieces of at most 16K (the window keeps 32K of history
    /// when it slides, so a piece must not overrun it).</summary>
    public override void Write(byte[] buffer, int offset, int count) {
      Start();
      for (int done = 0; done < count; done += chunk.Length) {
        int piece = System.Math.Min(chunk.Length, count - done);
        deflater.Input = BufferUtil.CopyRange(buffer, offset + done, piece);
        deflater.InputEnd = piece;
        deflater.InputPosition = 0;
        do {
          Drain();
        } while (deflater.InputPosition < deflater.InputEnd);
      }
    }

    /// <summary>Ends the deflate data and writes the footer; the output stays open.</summary>
    protected override void Dispose(bool disposing) {
      if (disposing && !finished) {
        finished = true;
        Start();
        deflater.FinishState = 1;
        while (deflater.FinishState != 2 || !deflater.Output.IsEmpty()) {
          Drain();
        }
        if (framed) WriteFooter();
      }
      base.Dispose(disposing);
    }

    public override bool CanRead { get { return false; } }
    public override bool CanSeek { get { return false; } }
    public override bool CanWrite { get { return !finished; } }
    public override long Length { get { throw new System.NotSupportedException(); } }
    public override long Position { get { throw new System.NotSupportedException(); } set { throw new System.NotSupportedException(); } }
    public override void Flush() { }
    public override int Read(byte[] buffer, int offset, int count) { throw new System.NotSupportedException(); }
    public override long Seek(long offset, SeekOrigin origin) { throw new System.NotSupportedException(); }
    public override void SetLength(long value) { throw new System.NotSupportedException(); }
  }
}
