namespace PaymentGateway {
  /// <summary>
  /// State of a deflate compressor: the input (d up to L, read position aeb), the window N
  /// (y the next byte to compress, aea its end), the output bits E and the finish state I
  /// (0 running, 1 finish asked, 2 finished, 3 flush asked).
  /// </summary>
  internal abstract class CompressorBase {
    /// <summary>The empty hash-chain link.</summary>
    public const short C = -1;

    protected internal BitWriter E;
    protected internal int I;
    protected internal int aec;
    protected internal byte[] N;
    protected internal int y;
    protected internal int aea;
    protected internal int aeb;
    protected internal byte[] d = ChannelState.O;
    protected internal int L;

    /// <summary>Starts over: no input, an empty window and no output.</summary>
    public virtual void Reset() {
      E = new BitWriter();
      I = 0;
      aec = 0;
      y = 0;
      aea = 0;
      aeb = 0;
      L = 0;
      d = ChannelState.O;
    }

    /// <summary>Compresses into output; returns the number of bytes written.</summary>
    public abstract int Deflate(byte[] output, int offset, int length);

    /// <summary>Copies waiting compressed bytes into output.</summary>
    protected int J(byte[] output, int offset, int length) {
      return E.Read(output, offset, length);
    }
  }
}
