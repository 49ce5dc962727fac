using System;

namespace PaymentGateway {
  /// <summary>
  /// The running state of one AES-GCM message (see GcmCore): the key schedule (keySchedule, rounds),
  /// the GHASH accumulator (hash) with the multiples of H (hTableLow, hTableHigh halves), the counter,
  /// the first counter block (firstCounter), the pending bytes (pending, pendingCount of them), the
  /// phase (0 IV, 1 header, 2 data), whether the IV is short enough for the 12-byte shortcut
  /// (shortIv), the bit lengths of header (headerBits) and data (dataBits), and the tag.
  /// </summary>
  internal sealed class GcmState {
    internal UInt32[] keySchedule;
    internal int rounds;
    internal byte[] hash;
    internal byte[] counter;
    internal byte[] firstCounter;
    internal byte[] pending;
    internal int pendingCount;
    internal int phase;
    internal bool shortIv;
    internal long headerBits;
    internal long dataBits;
    internal UInt64[] hTableLow;
    internal UInt64[] hTableHigh;
    internal byte[] tag;
  }
}
