/*
 * Adds a run-length form of the inherited Lengths array. RunLengthEncode turns the lengths into
 * code-length symbols 0-18 plus extra bits, CountFrequencies adds those symbols to the shared
 * code-length tree, and WriteTree emits them after that tree is built. HuffmanEncoder.WriteBlock
 * performs this sequence. RunLengthEncode appends from SymbolCount, so it runs once per new tree.
 */
using System;

namespace PaymentGateway {
    // Huffman tree whose code lengths are run-length encoded for writing.
    internal sealed class HuffmanTreeEncoder : HuffmanTree
	{    
		/// <summary>
		/// Symbols, ExtraBits and ExtraCodes are parallel: ExtraBits holds the extra value and
		/// ExtraCodes holds its bit width.
		/// </summary>
		internal byte[] Symbols;
        internal int[] ExtraBits;
        internal int[] ExtraCodes;
        // Count of elements in above arrays (used to help calling classes)
		internal int SymbolCount = 0; 
		public HuffmanTreeEncoder(int symbolCount, int maxLength) : base(symbolCount, maxLength)
		{
			SymbolCount = 0;
		}

		// Counts the following lengths equal to value, starting at start, up to max.
		private int CountRun(int value, int start, int max)
		{ 
			// Stops at the array end, at the first different length, or after max matches.
			int x = 0;
			while (start < Lengths.Length) 
			{
				if (x >= max)
					break;
				if (Lengths[start++] != value)
					break;
				x++;
			}
			return x;
		}
        
		/// <summary>
		/// A zero run of 11-138 becomes 18 with 7 bits, a run of 3-10 becomes 17 with 3 bits, and a
		/// shorter run is written as plain 0s. Trailing zeros are dropped, except that an all-zero
		/// array still emits one 0. A nonzero length is written once; if 3-6 more copies follow, a
		/// 16 with 2 bits repeats it. Example: five 5s produce 5 then 16 with extra bits 1.
		/// </summary>
		public void RunLengthEncode()
		{
            int h = 0;
			Symbols = new byte[(int) Lengths.Length];
            ExtraBits = new int[(int) Lengths.Length];
            ExtraCodes = new int[(int) Lengths.Length];

			while (h < Lengths.Length) 
			{
				if (Lengths[h] == 0) 
				{
					int run = 1 + CountRun(0, h + 1, 137);
					if ((h + run) == Lengths.Length) 
					{
						if (SymbolCount == 0)
						{
							Symbols[SymbolCount++] = 0;
						}
						return;
					}
					if (run >= 11)
					{
						ExtraCodes[SymbolCount] = 7;
						ExtraBits[SymbolCount] = run - 11;
						Symbols[SymbolCount++] = (System.Byte)(18);
						h += run;
					}
					else if (run >= 3)
					{
						ExtraCodes[SymbolCount] = 3;
						ExtraBits[SymbolCount] = run - 3;
						Symbols[SymbolCount++] = (System.Byte)(17);
						h += run;
					} 
					else 
					{
						Symbols[SymbolCount++] = 0;
						h++;
					} 
				}
				else 
				{
					int run = 1 + CountRun(Lengths[h], h + 1, 6);
					Symbols[SymbolCount++] = (System.Byte)(Lengths[h]);
					h++;
					if (run >= 4)
					{
						ExtraBits[SymbolCount] = (System.Byte)(run - 4);
						ExtraCodes[SymbolCount] = 2;
						Symbols[SymbolCount++] = (System.Byte)(16);
						h += run - 1;
					}
				}
			}
		}

		/// <summary>
		/// Symbols 16, 17 and 18 are followed by their extra bits.
		/// </summary>
		public void WriteTree(BitWriter writer, HuffmanTree codeLengthTree)
		{ 
			codeLengthTree.SetWriter(writer);
			for (int h = 0; h < SymbolCount; h++)
			{
				codeLengthTree.WriteSymbol(Symbols[h]);
				if (Symbols[h] > 15)
					writer.WriteBits(ExtraBits[h], ExtraCodes[h]);
			}
		}
	
		// Adds the run-length symbols to the frequencies of the given tree.
		public void CountFrequencies(HuffmanTree codeLengthTree) 
		{
			for (int h = 0; h < SymbolCount; h++)
				codeLengthTree.Frequencies[Symbols[h]]++;
		}
    }
}
