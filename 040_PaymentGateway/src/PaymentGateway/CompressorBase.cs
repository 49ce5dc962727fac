namespace PaymentGateway {
  /// <summary>
  /// State of a deflate compressor: the input (Input up to InputEnd, read position InputPosition), the window Window
  /// (WindowPosition the next byte to compress, WindowEnd its end), the output bits Output and the finish state FinishState
  /// (0 running, 1 finish asked, 2 finished, 3 flush asked).
  /// </summary>
  internal abstract class CompressorBase {
    /// <summary>The empty hash-chain link.</summary>
    public const short NoLink = -1;

    protected internal BitWriter Output;
    protected internal int FinishState;
    protected internal int aec;
    protected internal byte[] Window;
    protected internal int WindowPosition;
    protected internal int WindowEnd;
    protected internal int InputPosition;
    protected internal byte[] Input = ChannelState.EmptyBytes;
    protected internal int InputEnd;

    /// <summary>Starts over: no input, an empty window and no output.</summary>
    public virtual void Reset() {
      Output = new BitWriter();
      FinishState = 0;
      aec = 0;
      WindowPosition = 0;
      WindowEnd = 0;
      InputPosition = 0;
      InputEnd = 0;
      Input = ChannelState.EmptyBytes;
    }

    /// <summary>Compresses into output; returns the number of bytes written.</summary>
    public abstract int Deflate(byte[] output, int offset, int length);

    /// <summary>Copies waiting compressed bytes into output.</summary>
    protected int CopyOutput(byte[] output, int offset, int length) {
      return Output.Read(output, offset, length);
    }
  }
}
