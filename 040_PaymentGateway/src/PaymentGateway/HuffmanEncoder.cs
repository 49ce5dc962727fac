/*
 * Collects up to 16384 literal and match records while counting how often each literal/length code
 * and distance code occurs, then WriteBlock turns those counts into trees and emits one dynamic
 * block in the deflate layout. The expected cycle is AddLiteral/AddMatch until one returns true or
 * the input ends, then WriteBlock, then Reset. WriteBlock alters the trees' frequencies and
 * lengths, so Reset must run before the next block. The three trees are connected: the literal and
 * distance trees' run-length-encoded code lengths are themselves coded with CodeLengthTree.
 */
using System;

namespace PaymentGateway {
	// Collects literals and matches and writes them as a dynamic Huffman block.
	internal sealed class HuffmanEncoder 
	{			
		/// <summary>
		/// LiteralTree covers 0-255 literals, 256 end of block and 257-285 length codes.
		/// DistanceTree covers 30 distance codes. CodeLengthTree codes the 19 run-length symbols
		/// with at most 7 bits each.
		/// </summary>
		internal HuffmanTreeEncoder LiteralTree;
        internal HuffmanTreeEncoder DistanceTree;
        internal HuffmanTree CodeLengthTree;
        /// <summary>
        /// Symbols and Distances are parallel. A zero distance marks Symbols[i] as a literal byte;
        /// otherwise Symbols[i] holds the match length minus 3.
        /// </summary>
        internal byte[] Symbols;
        internal short[] Distances;
        internal int PendingSymbols;
        /// <summary>
        /// This is the order in which the 3-bit code-length-tree lengths are sent in the block
        /// header; WriteBlock trims trailing entries of this order.
        /// </summary>
        internal byte[] CodeLengthOrder =new byte[19];
        public HuffmanEncoder()
        {
            CodeLengthOrder[0] = 16;
            CodeLengthOrder[1] = 17;
            CodeLengthOrder[2] = 18;
            CodeLengthOrder[3] = 0;
            CodeLengthOrder[4] = 8;
            CodeLengthOrder[5] = 7;
            CodeLengthOrder[6] = 9;
            CodeLengthOrder[7] = 6;
            CodeLengthOrder[8] = 10;
            CodeLengthOrder[9] = 5;
            CodeLengthOrder[10] = 11;
            CodeLengthOrder[11] = 4;
            CodeLengthOrder[12] = 12;
            CodeLengthOrder[13] = 3;
            CodeLengthOrder[14] = 13;
            CodeLengthOrder[15] = 2;
            CodeLengthOrder[16] = 14;
            CodeLengthOrder[17] = 1;
            CodeLengthOrder[18] = 15;
            LiteralTree = new HuffmanTreeEncoder(286, 15);
            DistanceTree = new HuffmanTreeEncoder(30, 15);
            CodeLengthTree = new HuffmanTree(19, 7);
            Symbols = new byte[16384];
            Distances = new System.Int16[16384];
            PendingSymbols = 0;
        }

        /// <summary>
        /// New trees replace the old ones, so the frequencies, lengths and codes from the previous
        /// block all restart at zero.
        /// </summary>
        public void Reset()
        {
            LiteralTree = new HuffmanTreeEncoder(286, 15);
            DistanceTree = new HuffmanTreeEncoder(30, 15);
            CodeLengthTree = new HuffmanTree(19, 7);

            for(int h = 0; h < 16384; h++)
            {
                Symbols[h] = 0;
                Distances[h] = 0;
            }
            PendingSymbols = 0;
        }
        /// <summary>
        /// Takes the match length minus 3 (0-255). Example: 10 (length 13) halves once to 5 while
        /// code becomes 261, returning 266. The value 255 (length 258) maps directly to 285.
        /// </summary>
        private int LengthCode(int length)
        {
            if (length == 255)
            {
                return 285;
            }
            int code = 257;
            while (length >= 8) 
            {
                code += 4;
                length >>= 1;
            }
            return code + length;
        }
        /// <summary>
        /// Maps distance 1..32768 to a code by stripping bits of distance-1 in steps. Example:
        /// distance 5 gives 4, which is greater than 3, so code becomes 2 and the value becomes 2,
        /// returning 4. Distance 1 returns 0.
        /// </summary>
        private int DistanceCode(int distance)
        {
            distance--;
			int code = 0;
			if (distance > 511) 
            {
                code += 16;
                distance >>= 8;
            }
			if (distance > 31) 
            {
                code += 8;
                distance >>= 4;
            }
			if (distance > 7) 
            {
                code += 4;
                distance >>= 2;
            }
			if (distance > 3) 
            {
                code += 2;
                distance >>= 1;
            }
			return code + distance;
        }
        /// <summary>
        /// Returns true once the buffer holds 16384 entries. The caller must then write the block
        /// before adding more entries.
        /// </summary>
        public bool AddLiteral(int literal)
        {
			Symbols[PendingSymbols] = ((System.Byte)(literal));
			Distances[PendingSymbols] = 0;
			PendingSymbols++;
			((HuffmanTree)this.LiteralTree).Frequencies[literal]++;
			return PendingSymbols == 16384;
        }
        /// <summary>
        /// Expects length 3..258 and distance 1..32768. Distances above 32767 wrap when stored in
        /// Int16; WriteBlock's &amp; 65535 restores them.
        /// </summary>
        public bool AddMatch(int length,int distance)
        {
			Symbols[PendingSymbols] = ((System.Byte)(length - 3));
			Distances[PendingSymbols] = ((System.Int16)(distance));
			PendingSymbols++;
			((HuffmanTree)this.LiteralTree).Frequencies[LengthCode(length - 3)]++;
			((HuffmanTree)this.DistanceTree).Frequencies[DistanceCode(distance)]++;

			return PendingSymbols == 16384;
        }
        /// <summary>
        /// The end-of-block symbol is counted first so that it receives a code. The steps must run
        /// in this order because CodeLengthTree can only be built from the run-length symbols of
        /// both other trees.
        /// </summary>
        public void WriteBlock(BitWriter writer, bool last)
        {
            ((HuffmanTree)this.LiteralTree).Frequencies[256]++;

			this.LiteralTree.BuildTree();
			this.DistanceTree.BuildTree();

			this.LiteralTree.RunLengthEncode();
			this.DistanceTree.RunLengthEncode();

			this.LiteralTree.CountFrequencies(this.CodeLengthTree);
			this.DistanceTree.CountFrequencies(this.CodeLengthTree);

			this.CodeLengthTree.BuildTree();

			// h is how many code-length-tree lengths are sent, following CodeLengthOrder and
			// dropping trailing zero entries, with a minimum of 4. Example: if the last nonzero
			// entry is at j=10, h becomes 11 and the header field holds 7.
			int h = 4;
			for (int j = 18; j > h; j--) 
			{
				if (this.CodeLengthTree.Lengths[this.CodeLengthOrder[j]] != 0)
					h = j + 1;
			}
			// Writes the block header: a final-block flag, then block type 2.
			writer.WriteBits(last ? 1 : 0, 1);
			writer.WriteBits(2, 2);
			// These fields are the used literal/length code count minus 257, the used distance
			// code count minus 1, and h minus 4.
			writer.WriteBits(this.LiteralTree.CountUsedCodes() - 257, 5);
			writer.WriteBits(this.DistanceTree.CountUsedCodes() - 1, 5);
			writer.WriteBits(h - 4, 4);
			for (int d = 0; d < h; d++)
				writer.WriteBits(this.CodeLengthTree.Lengths[this.CodeLengthOrder[d]], 3);

			this.LiteralTree.WriteTree(writer, this.CodeLengthTree);
			this.DistanceTree.WriteTree(writer, this.CodeLengthTree);
			
			this.LiteralTree.SetWriter(writer);
			this.DistanceTree.SetWriter(writer);

			for (int i = 0; i < PendingSymbols; i++)
			{
				if (Distances[i] == 0) 
				{
					this.LiteralTree.WriteSymbol(Symbols[i] & 255);
					continue;
				}
                int lengthValue = Symbols[i] & 255;
                int distance = Distances[i] & 65535;
                int lengthCode = LengthCode(lengthValue);
                int distanceCode = DistanceCode(distance);
				this.LiteralTree.WriteSymbol(lengthCode);
				// Length codes 261-284 carry (code-261)/4 extra bits. Example: value 10 gives code
				// 266, which takes 1 extra bit equal to 10 & 1 = 0.
				if (lengthCode >= 261 && lengthCode <= 284) 
				{
					int x = (lengthCode - 261) / 4;
					writer.WriteBits(lengthValue & (1 << x) - 1, x);
				}

				this.DistanceTree.WriteSymbol(distanceCode);
				// Distance codes from 4 upward carry (code-2)/2 extra bits taken from distance-1.
				// Example: distance 5 gives code 4, which takes 1 extra bit equal to 4 & 1 = 0.
				if (distanceCode >= 4) 
				{
					int x = (distanceCode - 2) / 2;
					writer.WriteBits(distance - 1 & (1 << x) - 1, x);
				}
			}
			// Closes the block with symbol 256, whose frequency was raised at the start of
			// WriteBlock.
			this.LiteralTree.WriteSymbol(256);
        }
    }
}
