/*
 * Finds LZ77 matches in a sliding byte window and feeds literals and matches to a HuffmanEncoder,
 * which writes blocks into Output for Deflate to hand out. FillWindow copies CompressorBase input
 * into a 65535-byte Window and slides it down to keep 32768 bytes of history. Three-byte hashes
 * index HashHead, the latest position per hash, and HashPrev, the previous position with the same
 * hash. These form chains that FindLongestMatch walks within a MaxChainLength budget.
 * CompressBlock stops when the encoder's buffer fills, and Deflate then writes a block and copies
 * output, so Deflate is called repeatedly.
 */
using System;

namespace PaymentGateway {
    internal sealed class LzCompressor : CompressorBase
    {
        internal HuffmanEncoder Trees;
        /// <summary>
        /// These are the chain-walk budgets for levels 1-6, filled in by the constructor.
        /// </summary>
        private int[] chainLengths = new int[6];
        internal int MaxChainLength = 80;
        internal int MaxMatchLength;
        /// <summary>
        /// Positions are stored as Int16 and read back with &amp; 65535; a masked 65535 ends a
        /// chain.
        /// </summary>
        internal short[] HashHead;
        internal short[] HashPrev;
        internal int BestMatchLength;
        internal int BestMatchPosition;
        public static int HashSize = 16384;
        /// <summary>
        /// Clamps the level to 1..6. For example, level 9 becomes 6 and allows 1000 links.
        /// </summary>
        public void SetLevel(int level)
        {
            if (level < 1)
                level = 1;
            if (level > 6)
                level = 6;
            MaxChainLength = chainLengths[level - 1];
        }
        /// <summary>
        /// Mixes three bytes into 14 bits. Example: bytes 1, 2, 3 give 64 ^ 16 ^ 3 = 83.
        /// </summary>
        private int Hash(int first, int second, int third)
        {
            return (first << 6 ^ second << 3 ^ third) & 16383;
        }
        /// <summary>
        /// Pushes position onto the front of its hash chain, linking it to the former head.
        /// </summary>
        private void InsertHash(int first, int second, int third, int position)
        {
            int index = (first << 6 ^ second << 3 ^ third) & 16383;
            System.Int16 previous = HashHead[index];
            HashHead[index] = (System.Int16)(position);
            HashPrev[position] = previous;
        }
        /// <summary>
        /// Runs after Window was moved down by shift but before WindowPosition is reduced. Every
        /// link is lowered by shift, and links into the discarded part become NoLink. Example: with
        /// shift 1000, a head of 1500 becomes 500 and a head of 900 becomes NoLink.
        /// </summary>
        private void SlideHashes(int shift)
        {
            for (int b = 0; b < HashSize; b++)
            {
                int head = HashHead[b] & 65535;
                if (head != 65535)
                {
                    if (head < shift)
                        HashHead[b] = CompressorBase.NoLink;
                    else
                        HashHead[b] -= (System.Int16)shift;
                }
            }
            for (int d = shift; d < WindowPosition; d++)
            {
                int previous = HashPrev[d] & 65535;
                if (previous != 65535 && previous >= shift)
                {
                    HashPrev[d - shift] = (System.Int16)(previous - shift);
                }
                else
                    HashPrev[d - shift] = CompressorBase.NoLink;
            }
        }
        public LzCompressor()
        {
            chainLengths[0] = 6;
            chainLengths[1] = 20;
            chainLengths[2] = 45;
            chainLengths[3] = 80;
            chainLengths[4] = 200;
            chainLengths[5] = 1000;
            Trees = new HuffmanEncoder();
            this.Output = new BitWriter();
            FinishState = 0;
            aec = 0;
            // 65535 slots keep every position below the masked value 65535 that marks an empty
            // link.
            Window = new byte[65535];
            WindowPosition = 0;
            WindowEnd = 0;
            HashHead = new System.Int16[HashSize];
            for (int d = 0; d < HashSize; d++)
            {
                HashHead[d] = CompressorBase.NoLink;
            }
            HashPrev = new System.Int16[65535];
            for (int e = 0; e < 65535; e++)
            {
                HashPrev[e] = CompressorBase.NoLink;
            }
            Reset();
        }

        // Clears the encoder state.
		public override void Reset() 
		{
			// The constructor already filled both tables; Reset clears them and the encoder again
			// for a fresh stream.
			base.Reset();
            Trees.Reset();
            int j;
            for (j = 0; j < HashSize; j++)
            {
                HashHead[j] = CompressorBase.NoLink;
            }
            for (j = 0; j < 65535; j++)
            {
                HashPrev[j] = CompressorBase.NoLink;
            }
		}
        /// <summary>
        /// Searches matches for position WindowPosition+offset, only among candidates at most 32768
        /// bytes back. BestMatchLength carries over between calls, so a second call keeps the
        /// earlier match unless it finds a longer one.
        /// </summary>
        private void FindLongestMatch(int hash, int offset)
        {
            int chain = MaxChainLength;
            int candidate = HashHead[hash] & 65535;
            int current = WindowPosition + offset;
            while (candidate != 65535 && candidate >= current - 32768 && chain-- > 0)
            {
                // A candidate can only beat the current best if it also matches at the best
                // length, so that byte is checked before a full comparison.
                if (Window[candidate + BestMatchLength] == Window[current + BestMatchLength])
                {
                    int length;
                    for (length = 0; length < MaxMatchLength && Window[candidate + length] == Window[current + length]; length++)
                    {}
                    if (length > BestMatchLength)
                    {
                        BestMatchLength = length;
                        BestMatchPosition = candidate;
                        if (length == MaxMatchLength)
                        {
                            return;
                        }
                    }
                }
                // When the budget runs out, the candidate's onward link is cut, which shortens
                // later walks of this chain.
                if (--chain == 0)
                {
                    HashPrev[candidate] = CompressorBase.NoLink;
                    return;
                }
                candidate = HashPrev[candidate] & 65535;
            }
        }
        private System.Boolean CompressBlock(bool moreInput)
        {
            // Only positions with at least 259 bytes ahead are handled, so a 258-byte match and
            // its lookahead stay inside the data.
            int limit = WindowEnd - 257 - 2;
            MaxMatchLength = 258;
            bool full = false;
            while (WindowPosition < limit)
            {
                int hash = Hash(Window[WindowPosition], Window[WindowPosition + 1], Window[WindowPosition + 2]);
                BestMatchLength = 0;
                if (CompressorBase.NoLink != HashHead[hash])
                {
                    FindLongestMatch(hash, 0);
                }
                // A match must cover at least 3 bytes.
                if (BestMatchLength > 2)
                {
                    int previousLength = BestMatchLength;
                    // Lazy matching: if the next position has a longer match, the current byte
                    // goes out as a literal and the later match is used.
                    hash = Hash(Window[WindowPosition + 1], Window[WindowPosition + 2], Window[WindowPosition + 3]);
                    if (HashHead[hash] != CompressorBase.NoLink)
                    {
                        FindLongestMatch(hash, 1);
                        if (previousLength < BestMatchLength)
                        {
                            InsertHash(Window[WindowPosition], Window[WindowPosition + 1], Window[WindowPosition + 2], WindowPosition);
                            full = Trees.AddLiteral(Window[WindowPosition++] & 255);
                            if (full)
                            {
                                return true;
                            }
                        }
                    }
                    InsertHash(Window[WindowPosition], Window[WindowPosition + 1], Window[WindowPosition + 2], WindowPosition);
                    full = Trees.AddMatch(BestMatchLength, WindowPosition - BestMatchPosition);

                    // Every position the match covers is added to the hash chains, so later
                    // matches can reach them. If the buffer is full, the position jumps past the
                    // match without hashing those positions.
                    int end = WindowPosition + BestMatchLength;
                    WindowPosition++;
                    if (full)
                    {
                        WindowPosition = end;
                        return true;
                    }
                    for (; WindowPosition < end; WindowPosition++)
                    {
                        hash = (Window[WindowPosition] << 6 ^ Window[WindowPosition + 1] << 3 ^ Window[WindowPosition + 2]) & 16383;
                        int previous = HashHead[hash];
                        HashHead[hash] = (System.Int16)(WindowPosition);
                        HashPrev[WindowPosition] = (System.Int16)(previous);
                    }
                }
                else
                {
                    hash = (Window[WindowPosition] << 6 ^ Window[WindowPosition + 1] << 3 ^ Window[WindowPosition + 2]) & 16383;
                    int previous = HashHead[hash];
                    HashHead[hash] = (System.Int16)(WindowPosition);
                    HashPrev[WindowPosition] = (System.Int16)(previous);
                    full = Trees.AddLiteral(Window[WindowPosition++] & 255);
                }
                if (full)
                {
                    return true;
                }
            }
            // With more input expected, the tail bytes wait for the next FillWindow.
            if (moreInput)
                return false;
            // The returned true tells Deflate the window has been processed as far as the encoder
            // buffer allowed.
            CompressRemaining();
            return true;
        }
        /// <summary>
        /// Compresses the final tail, capping matches at the bytes left. The last two bytes cannot
        /// be hashed, so they become literals. It returns early when the encoder fills, and Deflate
        /// then finds WindowPosition short of WindowEnd.
        /// </summary>
        private void CompressRemaining()
        {
            bool full = true;
            for (; WindowPosition < WindowEnd - 2; )
            {
                int hash = Hash(Window[WindowPosition], Window[WindowPosition + 1], Window[WindowPosition + 2]);
                BestMatchLength = 0;
                if (CompressorBase.NoLink != HashHead[hash])
                {
                    MaxMatchLength = WindowEnd - WindowPosition < 258 ? WindowEnd - WindowPosition : 258;
                    FindLongestMatch(hash, 0);
                }
                InsertHash(Window[WindowPosition], Window[WindowPosition + 1], Window[WindowPosition + 2], WindowPosition);
                if (BestMatchLength >= 3)
                {
                    full = Trees.AddMatch(BestMatchLength, WindowPosition - BestMatchPosition);
                    int end = WindowPosition + BestMatchLength;
                    WindowPosition++;
                    for(; WindowPosition < end; WindowPosition++)
                    {
                        if (WindowPosition < WindowEnd - 2)
                        {
                            InsertHash(Window[WindowPosition], Window[WindowPosition + 1], Window[WindowPosition + 2], WindowPosition);
                        }
                    }
                }
                else
                {
                    full = Trees.AddLiteral(Window[WindowPosition++] & 255);
                }
                if (full)
                {
                    return;
                }
            }
            while (WindowPosition < WindowEnd)
            {
                full = Trees.AddLiteral(Window[WindowPosition++] & 255);
                if (full)
                {
                    return;
                }
            }
        }
        /// <summary>
        /// When pending input will not fit, the window slides so that the byte 32768 before
        /// WindowPosition moves to index 0. Example: WindowPosition 40000 gives shift 7232. Then as
        /// much input as fits is appended.
        /// </summary>
        private void FillWindow()
        {
            if (WindowEnd + base.InputEnd - InputPosition >= 65535)
            {
                int shift = System.Math.Max(0, WindowPosition - 32768);
                TimeHelper.SafeCopy(Window, shift, Window, 0, WindowEnd - shift);
                SlideHashes(shift);
                WindowPosition -= shift;
                WindowEnd -= shift;
            }
            int count = System.Math.Min(65535 - WindowEnd, base.InputEnd - InputPosition);
            TimeHelper.SafeCopy(base.Input, InputPosition, Window, WindowEnd, count);
            WindowEnd += count;
            InputPosition += count;
        }

        // Compress a buffer.
        // Return the number of output bytes copied to the buffer.
        public override int Deflate(byte[] output, int offset, int length)
        {
            // Output left from an earlier block is drained before any more compression happens.
            if (!this.Output.IsEmpty())
            {
                return CopyOutput(output, offset, length);
            }
            if (InputPosition < base.InputEnd)
                FillWindow();
            // The call needs 257 bytes in the window; a full encoder buffer produces a non-final
            // block.
            if (WindowPosition + 257 <= WindowEnd && CompressBlock(true))
            {
                Trees.WriteBlock(this.Output, false);
                Trees.Reset();
                return CopyOutput(output, offset, length);
            }
            // In FinishState 1 or 3, everything left is compressed. State 1 ends with a final
            // block and a bit flush and moves to 2; state 3 writes a non-final block and returns
            // to 0.
            if (FinishState == 1 || FinishState == 3)
            {
                CompressBlock(false);
                // The encoder filled before the window was drained, so a non-final block is
                // written and the next call continues.
                if (WindowPosition != WindowEnd)
                {
                    Trees.WriteBlock(this.Output, false);
                    Trees.Reset();
                    return CopyOutput(output, offset, length);
                }
                else
                {
                    Trees.WriteBlock(this.Output, (FinishState == 1));
                    Trees.Reset();
                    if (FinishState == 1)
                    {
                        this.Output.FlushBits();
                    }
                    FinishState = (FinishState == 1) ? 2 : 0;
                    return CopyOutput(output, offset, length);
                }
            }
            else if (FinishState == 2)
            {
                return CopyOutput(output, offset, length);
            }
            // Returns 0 when there is nothing to compress and no output to copy.
            return 0;
        }
    }
}
