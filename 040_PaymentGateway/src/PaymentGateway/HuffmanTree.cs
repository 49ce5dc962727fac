/*
 * Turns symbol frequencies into length-limited canonical Huffman codes and writes symbols through
 * a BitWriter. BuildTree merges NodeHeap nodes into a tree and reads leaf depths as code lengths.
 * When a depth exceeds MaxLength, it clamps that depth and rebalances the per-length counts. It
 * then assigns canonical codes, stored bit-reversed. When fewer than two symbols have a nonzero
 * frequency, the heap throws code 132 and HandleTrivialTree gives one symbol length 1. SetWriter
 * must be called before WriteSymbol.
 */
using System;

namespace PaymentGateway {
	internal class HuffmanTree
	{
		// bit-reversed values of 0-15
		private static byte[] ReverseTable;
		/// <summary>
		/// Entries 4-15 come from entries 0-3: setting bit 2, bit 3 or both of i adds 2, 1 or 3 to
		/// its reversal.
		/// </summary>
		static HuffmanTree() {
			ReverseTable = new byte[16];
			ReverseTable[0] = 0;
			ReverseTable[1] = 8;
			ReverseTable[2] = 4;
			ReverseTable[3] = 12;
			for (int i = 0; i < 4; i++)
			{
				ReverseTable[4 + i] = (System.Byte)(((ReverseTable[i] + 2) & 15));
				ReverseTable[8 + i] = (System.Byte)(((ReverseTable[i] + 1) & 15));
				ReverseTable[12 + i] = (System.Byte)(((ReverseTable[i] + 3) & 15));
			}
		}        

		public byte MaxLength = 15;
		/// <summary>
		/// These counts are Int16. HuffmanEncoder stops a block at 16384 symbols plus the end
		/// marker, which keeps each count below 32767.
		/// </summary>
		public System.Int16[] Frequencies;

        public System.Int16[] Codes;
        public byte[] Lengths;

        /// <summary>
        /// Reverses the low 16 bits by reversing each 4-bit group and placing it at the mirrored
        /// position. AssignCodes only passes values below 65536.
        /// </summary>
        public static System.Int16 ReverseBits(int value)
        {
            return ((System.Int16)((ReverseTable[value & 15] << 12) | (ReverseTable[(value >> 4) & 15] << 8) | (ReverseTable[(value >> 8) & 15] << 4) | (ReverseTable[(value >> 12)] & 15)));
        }
        private BitWriter writer = null;

        /// <summary>
        /// Writes Lengths[symbol] bits of the stored code. A symbol with length 0 writes no bits.
        /// </summary>
        public void WriteSymbol(int symbol)
        {
            writer.WriteBits(Codes[symbol], Lengths[symbol]);
        }

        public HuffmanTree(int symbolCount, int maxLength)
		{
			this.MaxLength = (System.Byte)maxLength;
            Frequencies = new System.Int16[symbolCount];
            Codes = new System.Int16[symbolCount];
            Lengths = new byte[symbolCount];
            for (int d = 0; d < symbolCount; d++)
            {
                Frequencies[d] = 0;
                Codes[d] = 0;
                Lengths[d] = 0;
            }
		}

        public void SetWriter(BitWriter bitWriter)
        {
            this.writer = bitWriter;
        }

        /// <summary>
        /// Returns the index of the last nonzero length plus one, with a minimum of 1. For example,
        /// an all-zero array returns 1.
        /// </summary>
        public int CountUsedCodes()
        {
            int a = Lengths.Length - 1;
            while (a > 0 && Lengths[a] == 0)
            {
                a--;
            }
            return (a + 1);
        }

        /// <summary>
        /// Repeatedly merges the two lowest-frequency nodes into one until a single root remains.
        /// The heap constructor throws code 132 when fewer than two symbols are in use.
        /// </summary>
        private HuffmanNode CreateTree(System.Int16[] frequencies)
        {
            NodeHeap heap = new NodeHeap(frequencies, frequencies.Length);
            while (heap.Count > 1) 
            {
                HuffmanNode a1 = heap.ExtractMin();
                HuffmanNode a2 = heap.ExtractMin();							
                heap.Insert(new HuffmanNode(a1, a2));
            }
			return heap.ExtractMin();
        }

        /// <summary>
        /// Receives counts with every over-long code already clamped to MaxLength. It moves codes
        /// from the deepest nonempty shorter length one level down, subtracting 2^(MaxLength-j)
        /// from overflow each time, until the overflow is used up. It then hands out lengths from a
        /// fresh heap of Frequencies, from longest to shortest, so the rarest symbols get the
        /// longest codes.
        /// </summary>
        private void RedistributeOverflow(byte[] lengths, System.Int16[] counts, int overflow)
        {
            int j = this.MaxLength;
            do
            {
                do
                {
                    j--;
                } while (counts[j] == 0);
                do 
                {
                    counts[j]--;
                    counts[j + 1]++;
                    overflow -= (1 << (this.MaxLength - j));
                    j++;
                } while (overflow > 0 && j < this.MaxLength);
            } while (overflow > 0);
            if (overflow < 0)
            {
                counts[this.MaxLength] += (System.Int16)(overflow / 2);
                counts[(this.MaxLength - 1)] -= (System.Int16)(overflow / 2);
            }
            try 
            {
                NodeHeap heap = new NodeHeap(Frequencies, Frequencies.Length);
                for (int length = this.MaxLength; length >= 1; length--) 
                {
                    for (int k = 0; k < counts[length]; k++) 
                    {
                        lengths[heap.ExtractMin().Symbol] = ((System.Byte)(length));
                    }
                } 
            } catch		(CodedException ex)
            {		
                if (ex.ErrorCode() == 132)
                {
                    throw new CodedException(199, "Unexpected trivial heap.");
                }
                throw ex;
            }
        }

		/// <summary>
		/// Walks from the deepest tracked depth up to MaxLength+1. carry halves at each level
		/// because two nodes at one depth join into one above; an odd carry throws. Example: two
		/// leaves at depth 17 with MaxLength 15 gives total 2 at depth 17, then carry 1 at depth
		/// 16, so it returns 3.
		/// </summary>
		private int CountOverflow(byte[] overflowCounts) 
		{
			int total = 0;
			int carry = 0;
			for (int x = this.MaxLength + 100 - 1; x >= this.MaxLength + 1;x--) {
				if (carry % 2 != 0)
                {
					throw new CodedException(199, "Uneven overflow.");
				}
				carry /= 2;
				total += overflowCounts[x] + carry;
				carry += overflowCounts[x];
			}
			return total;
		}

		/// <summary>
		/// Builds a histogram of code lengths, where counts[0] counts unused symbols. Any length
		/// above MaxLength is rewritten in place to MaxLength, and its true depth is recorded for
		/// CountOverflow.
		/// </summary>
		private System.Int16[] CountLengths(byte[] lengths)
		{
			byte[] overflowCounts = new byte[this.MaxLength + 100];
			for (int j = 0; j < this.MaxLength + 100; j++) 
            {
                overflowCounts[j] = 0;
            }
			bool overflowed = false;
            System.Int16[] counts = new System.Int16[this.MaxLength +1];
            for (int j = 0; j <= this.MaxLength; j++)
			 {
                 counts[j] = 0;
             }
			for (int h = 0; h < lengths.Length; h++) 
			{
				if (lengths[h] > this.MaxLength)
				{
					overflowCounts[lengths[h]]++;
					lengths[h] = this.MaxLength;
					overflowed = true;
				}
				counts[lengths[h]]++;
			}
			if (overflowed)
            {
                RedistributeOverflow(lengths, counts, CountOverflow(overflowCounts));
            }
			return counts;
		}
		// Use the length counts to generate the codes of the symbols.
		private void AssignCodes(byte[] lengths, System.Int16[] counts)
		{
			// Each length's first code follows all shorter codes, kept left-aligned in 16 bits,
			// and the total must be exactly 2^16. Example: lengths 1, 2, 2 give starts 0, 32768
			// and 49152 before bit reversal.
			int code = 0;
			counts[0] = 0;
			int[] nextCode = new int[this.MaxLength + 1];
			for (int x = 1; x <= this.MaxLength; x++)
			{
				nextCode[x] = code;
				code += counts[x] << (16 - x);
			}
			if (code != 1 << 16)
			{
				throw new CodedException(199, "Codes do not add up");
			}
			for (int p = 0; p < lengths.Length; p++) 
			{
				if (lengths[p] != 0) 
				{
					Codes[p] = ReverseBits(nextCode[lengths[p]]);
					nextCode[lengths[p]] += 1 << (16 - lengths[p]);
				}
			}
		}

        /// <summary>
        /// CountLengths must run before AssignCodes, because it may rewrite Lengths. Only code 132
        /// (too few symbols) is recovered from; every other error propagates.
        /// </summary>
        public void BuildTree()
        {
            try 
            {
                HuffmanNode root = CreateTree(Frequencies);
                root.SetCodeLengths(Lengths, 0);
                System.Int16[] counts = CountLengths(Lengths);
                this.AssignCodes(Lengths, counts);
            } catch (CodedException exception) 
            {
                if (exception.ErrorCode() == 132) {
                    HandleTrivialTree();
                } else {
                    throw exception;
                }
            }
		}

		/// <summary>
		/// Gives length 1 to the first symbol with a nonzero frequency, or to symbol 0 when every
		/// frequency is zero, such as a distance tree in a block without matches. Codes keeps its
		/// zero value.
		/// </summary>
		private void HandleTrivialTree() 
		{
			int index = 0;
			for (;index < Frequencies.Length && Frequencies[index] == 0;index++)
			{
			}
			if (index == Frequencies.Length)
				Lengths[0] = 1;
			else
				Lengths[index] = 1;
		}
    }
}
