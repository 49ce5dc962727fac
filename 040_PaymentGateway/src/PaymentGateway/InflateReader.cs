using System;
using System.IO;
using System.IO.Compression;

namespace PaymentGateway {
  /// <summary>
  /// Reads the inflated form of the deflate data held in a StreamBuffer (Compressor's receive
  /// side). SetZlibHeader(true): the data starts with a two-byte zlib header, skipped before inflating.
  /// SetPartialInput(true): running out of input within the header ends a read instead of being an error, so
  /// more input may follow; a cut-off body always just ends the read with what was inflated.
  /// </summary>
  internal sealed class InflateReader {
    private readonly StreamBuffer input;
    private DeflateStream inflate;
    private bool zlibHeader = false;
    private bool partialInput = false;
    private bool headerSkipped = false;

    public InflateReader(StreamBuffer input) {
      this.input = input;
    }

    /// <summary>Whether the data starts with a zlib header.</summary>
    public void SetZlibHeader(bool value) {
      zlibHeader = value;
    }

    /// <summary>Whether input may arrive in parts.</summary>
    public void SetPartialInput(bool value) {
      partialInput = value;
    }

    /// <summary>Reads up to count inflated bytes into buffer at offset; 0 when none are ready.</summary>
    public int Read(byte[] buffer, int offset, int count) {
      if (zlibHeader && !headerSkipped) {
        if (input.ReadByte() < 0 || input.ReadByte() < 0) {
          if (partialInput) return 0;
          throw new IOException("Compressed data is truncated.");
        }
        headerSkipped = true;
      }
      if (inflate == null) inflate = new DeflateStream(new InputStream(input), CompressionMode.Decompress, true);
      try {
        return inflate.Read(buffer, offset, count);
      } catch (InvalidDataException ex) {
        throw new IOException(ex.Message, ex);
      }
    }

    /// <summary>Ends inflating.</summary>
    public void Finish() {
      if (inflate != null) inflate.Dispose();
      inflate = null;
    }

    // The input buffer read byte by byte as a Stream (ReadByte gives -1 at its current end).
    private sealed class InputStream : Stream {
      private readonly StreamBuffer source;

      public InputStream(StreamBuffer source) {
        this.source = source;
      }

      public override int Read(byte[] buffer, int offset, int count) {
        int read = 0;
        int b;
        while (read < count && (b = source.ReadByte()) >= 0) buffer[offset + read++] = (byte)b;
        return read;
      }

      public override bool CanRead { get { return true; } }
      public override bool CanSeek { get { return false; } }
      public override bool CanWrite { get { return false; } }
      public override long Length { get { throw new NotSupportedException(); } }
      public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
      public override void Flush() { }
      public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
      public override void SetLength(long value) { throw new NotSupportedException(); }
      public override void Write(byte[] buffer, int offset, int count) { throw new NotSupportedException(); }
    }
  }
}
