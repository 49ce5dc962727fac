using System;

namespace PaymentGateway {
    /// <summary>
    /// LZ77 matcher over a 64K window; it passes literals and matches to Trees, which builds
    /// dynamic Huffman blocks.
    /// </summary>
    internal sealed class LzCompressor : CompressorBase
    {
        internal HuffmanEncoder Trees;
        private int[] chainLengths = new int[6];
        internal int MaxChainLength = 80;
        internal int MaxMatchLength;
        internal short[] HashHead;
        internal short[] HashPrev;
        internal int BestMatchLength;
        internal int BestMatchPosition;
        public static int HashSize = 16384;
        /// <summary>
        /// Levels are clamped to 1..6, and each level sets how many hash-chain links a match search
        /// may follow.
        /// </summary>
        public void SetLevel(int level)
        {
            if (level < 1)
                level = 1;
            if (level > 6)
                level = 6;
            MaxChainLength = chainLengths[level - 1];
        }
        private int Hash(int first, int second, int third)
        {
            // Hashes three bytes into 14 bits, which matches HashSize of 16384.
            return (first << 6 ^ second << 3 ^ third) & 16383;
        }
        private void InsertHash(int first, int second, int third, int position)
        {
            int index = (first << 6 ^ second << 3 ^ third) & 16383;
            System.Int16 previous = HashHead[index];
            HashHead[index] = (System.Int16)(position);
            // HashPrev is indexed by window position and chains back to the previous position that
            // had the same hash.
            HashPrev[position] = previous;
        }
        /// <summary>
        /// After the window slides left by shift, stored positions are moved down too; positions
        /// that now fall before the start are cleared to the empty marker.
        /// </summary>
        private void SlideHashes(int shift)
        {
            for (int b = 0; b < HashSize; b++)
            {
                // 65535 as an unsigned short is taken to mean an empty link.
                int head = HashHead[b] & 65535;
                if (head != 65535)
                {
                    if (head < shift)
                        HashHead[b] = CompressorBase.C;
                    else
                        HashHead[b] -= (System.Int16)shift;
                }
            }
            for (int d = shift; d < y; d++)
            {
                int previous = HashPrev[d] & 65535;
                if (previous != 65535 && previous >= shift)
                {
                    HashPrev[d - shift] = (System.Int16)(previous - shift);
                }
                else
                    HashPrev[d - shift] = CompressorBase.C;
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
            this.E = new BitWriter();
            I = 0;
            aec = 0;
            N = new byte[65535];
            y = 0;
            aea = 0;
            HashHead = new System.Int16[HashSize];
            for (int d = 0; d < HashSize; d++)
            {
                HashHead[d] = CompressorBase.C;
            }
            HashPrev = new System.Int16[65535];
            for (int e = 0; e < 65535; e++)
            {
                HashPrev[e] = CompressorBase.C;
            }
            Reset();
        }

        // Clears the encoder state.
		public override void Reset() 
		{
			base.Reset();
            Trees.Reset();
            int j;
            for (j = 0; j < HashSize; j++)
            {
                HashHead[j] = CompressorBase.C;
            }
            for (j = 0; j < 65535; j++)
            {
                HashPrev[j] = CompressorBase.C;
            }
		}
        /// <summary>
        /// Walks the hash chain for the longest match within 32768 bytes, at most MaxChainLength
        /// links, and leaves the result in BestMatchLength and BestMatchPosition.
        /// </summary>
        private void FindLongestMatch(int hash, int offset)
        {
            int chain = MaxChainLength;
            int candidate = HashHead[hash] & 65535;
            int current = y + offset;
            while (candidate != 65535 && candidate >= current - 32768 && chain-- > 0)
            {
                // Checks the byte just past the current best length first, because a candidate
                // that differs there cannot beat the current best.
                if (N[candidate + BestMatchLength] == N[current + BestMatchLength])
                {
                    int length;
                    for (length = 0; length < MaxMatchLength && N[candidate + length] == N[current + length]; length++)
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
                // chain is decremented here and again in the loop condition, so each candidate
                // costs two steps; when the budget runs out, this candidate's link is cut off.
                if (--chain == 0)
                {
                    HashPrev[candidate] = CompressorBase.C;
                    return;
                }
                candidate = HashPrev[candidate] & 65535;
            }
        }
        private System.Boolean CompressBlock(bool moreInput)
        {
            // Stops while at least 259 bytes are still ahead, so a 258-byte match and the 3-byte
            // hash lookups never read past the filled data.
            int limit = aea - 257 - 2;
            MaxMatchLength = 258;
            bool full = false;
            while (y < limit)
            {
                int hash = Hash(N[y], N[y + 1], N[y + 2]);
                BestMatchLength = 0;
                if (CompressorBase.C != HashHead[hash])
                {
                    FindLongestMatch(hash, 0);
                }
                // Lazy matching: if the match that starts one byte later is longer, the current
                // byte goes out as a literal instead.
                if (BestMatchLength > 2)
                {
                    int previousLength = BestMatchLength;
                    hash = Hash(N[y + 1], N[y + 2], N[y + 3]);
                    if (HashHead[hash] != CompressorBase.C)
                    {
                        FindLongestMatch(hash, 1);
                        if (previousLength < BestMatchLength)
                        {
                            InsertHash(N[y], N[y + 1], N[y + 2], y);
                            full = Trees.AddLiteral(N[y++] & 255);
                            if (full)
                            {
                                return true;
                            }
                        }
                    }
                    InsertHash(N[y], N[y + 1], N[y + 2], y);
                    // A return value of true means the symbol buffer is full and the block has to
                    // be written out.
                    full = Trees.AddMatch(BestMatchLength, y - BestMatchPosition);

                    int end = y + BestMatchLength;
                    y++;
                    if (full)
                    {
                        y = end;
                        return true;
                    }
                    // Every byte inside the match is added to the hash chains so later searches
                    // can find it.
                    for (; y < end; y++)
                    {
                        hash = (N[y] << 6 ^ N[y + 1] << 3 ^ N[y + 2]) & 16383;
                        int previous = HashHead[hash];
                        HashHead[hash] = (System.Int16)(y);
                        HashPrev[y] = (System.Int16)(previous);
                    }
                }
                else
                {
                    hash = (N[y] << 6 ^ N[y + 1] << 3 ^ N[y + 2]) & 16383;
                    int previous = HashHead[hash];
                    HashHead[hash] = (System.Int16)(y);
                    HashPrev[y] = (System.Int16)(previous);
                    full = Trees.AddLiteral(N[y++] & 255);
                }
                if (full)
                {
                    return true;
                }
            }
            // With more input expected, the tail shorter than a full match is kept for the next
            // call.
            if (moreInput)
                return false;
            CompressRemaining();
            return true;
        }
        /// <summary>
        /// Compresses the last bytes; match length is capped by the bytes left, and the last two
        /// bytes always go out as literals.
        /// </summary>
        private void CompressRemaining()
        {
            bool full = true;
            for (; y < aea - 2; )
            {
                int hash = Hash(N[y], N[y + 1], N[y + 2]);
                BestMatchLength = 0;
                if (CompressorBase.C != HashHead[hash])
                {
                    MaxMatchLength = aea - y < 258 ? aea - y : 258;
                    FindLongestMatch(hash, 0);
                }
                InsertHash(N[y], N[y + 1], N[y + 2], y);
                if (BestMatchLength >= 3)
                {
                    full = Trees.AddMatch(BestMatchLength, y - BestMatchPosition);
                    int end = y + BestMatchLength;
                    y++;
                    for(; y < end; y++)
                    {
                        if (y < aea - 2)
                        {
                            InsertHash(N[y], N[y + 1], N[y + 2], y);
                        }
                    }
                }
                else
                {
                    full = Trees.AddLiteral(N[y++] & 255);
                }
                if (full)
                {
                    return;
                }
            }
            while (y < aea)
            {
                full = Trees.AddLiteral(N[y++] & 255);
                if (full)
                {
                    return;
                }
            }
        }
        private void FillWindow()
        {
            // When the incoming data would overflow the 64K buffer, it is slid so that only the
            // last 32768 bytes before y are kept as match history.
            if (aea + base.L - aeb >= 65535)
            {
                int shift = System.Math.Max(0, y - 32768);
                TimeHelper.SafeCopy(N, shift, N, 0, aea - shift);
                SlideHashes(shift);
                y -= shift;
                aea -= shift;
            }
            int count = System.Math.Min(65535 - aea, base.L - aeb);
            TimeHelper.SafeCopy(base.d, aeb, N, aea, count);
            aea += count;
            aeb += count;
        }

        // Compress a buffer.
        // Return the number of output bytes copied to the buffer.
        public override int Deflate(byte[] output, int offset, int length)
        {
            if (!this.E.V())
            {
                return J(output, offset, length);
            }
            if (aeb < base.L)
                FillWindow();
            // Compresses only while a full-length match could fit ahead of y; a full buffer writes
            // a non-final block.
            if (y + 257 <= aea && CompressBlock(true))
            {
                Trees.WriteBlock(this.E, false);
                Trees.Reset();
                return J(output, offset, length);
            }
            if (I == 1 || I == 3)
            {
                CompressBlock(false);
                if (y != aea)
                {
                    Trees.WriteBlock(this.E, false);
                    Trees.Reset();
                    return J(output, offset, length);
                }
                else
                {
                    Trees.WriteBlock(this.E, (I == 1));
                    Trees.Reset();
                    if (I == 1)
                    {
                        this.E.b();
                    }
                    I = (I == 1) ? 2 : 0;
                    return J(output, offset, length);
                }
            }
            else if (I == 2)
            {
                return J(output, offset, length);
            }
            return 0;
        }
    }
}
