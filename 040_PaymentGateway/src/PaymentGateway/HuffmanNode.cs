using System;

namespace PaymentGateway {
    /// <summary>
    /// Huffman tree node; a leaf has no children and carries a symbol, and an internal node has
    /// Symbol -1.
    /// </summary>
    internal sealed class HuffmanNode {
        // frequency count
		public int Frequency; 
		public int Symbol;
		public HuffmanNode Left=null, Right=null;
        // Leaf node for a symbol and its frequency.
        public HuffmanNode(int frequency, int symbol) 
		{
			Frequency = frequency;
            Symbol = symbol;
            Left = null;
            this.Right = null;
		}

        // Internal node joining two subtrees.
		public HuffmanNode(HuffmanNode left, HuffmanNode right) 
		{ 
			Left = left; 
			this.Right = right; 
			Frequency = left.Frequency + right.Frequency;
            Symbol = -1;
		}
        
		// Assigns the depth of each leaf as the code length of its symbol.
		public void SetCodeLengths(byte[] lengths, int depth)
		{			
			if (Left == null)
				lengths[Symbol] = (System.Byte)depth;
			else
			{                
                // recurse down the tree
				Left.SetCodeLengths(lengths, depth + 1);
                this.Right.SetCodeLengths(lengths, depth + 1);
			}
		}
    }
}
