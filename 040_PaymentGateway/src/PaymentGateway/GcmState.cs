using System;

namespace PaymentGateway {
  /// <summary>
  /// The running state of one AES-GCM message (see GcmCore): the key schedule (gb, p), the
  /// GHASH accumulator S with the multiples of H (G low, j high halves), the counter i, the
  /// first counter block R, the pending bytes U (q of them), the phase V (0 IV, 1 header,
  /// 2 data), whether the IV is short enough for the 12-byte shortcut (v), the bit lengths of
  /// header (m) and data (s), and the tag E.
  /// </summary>
  internal sealed class GcmState {
    internal UInt32[] gb;
    internal int p;
    internal byte[] S;
    internal byte[] i;
    internal byte[] R;
    internal byte[] U;
    internal int q;
    internal int V;
    internal bool v;
    internal long m;
    internal long s;
    internal UInt64[] G;
    internal UInt64[] j;
    internal byte[] E;
  }
}
