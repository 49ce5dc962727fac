using System;

namespace PaymentGateway {
    // Min-heap of Huffman nodes ordered by frequency.
    internal sealed class NodeHeap
    {
		/// <summary>
		/// Stands in for a child that does not exist, so a missing child is never picked as the
		/// smaller one.
		/// </summary>
		public static int InfiniteFrequency = 50000000;
	

		// Heap of the Huffman tree nodes, root at index 0.
		internal HuffmanNode[] Nodes;

		// Size starts at 0, during construction we add items to this heap.
		public int Count = 0; 				

        public NodeHeap(System.Int16[] frequencies, int capacity)
		{
			Nodes = new HuffmanNode[capacity];
			Count = 0;

			// Add a node for every symbol with a non-zero frequency
			for(int h= 0; h< frequencies.Length; h++)
			{
				if (frequencies[h] != 0) 
				{
					Nodes[Count++] = new HuffmanNode(frequencies[h], h);
				}
			}
			// Fewer than two used symbols cannot build a tree; code 132 tells callers to use the
			// single-symbol fallback.
			if (Count < 2)
			{
				throw new CodedException(132, "Trivial heap exception.");
			}			
			// Go from the bottom of the heap up, recursively heaping 
			for(int i = Count / 2 - 1; i >= 0; i--)
				SiftDown(i);
		}

        private void SiftDown(int i)
        {
            // frequencies of the children of the current element at "i"
            int left = 2 * i + 1 < Count ? Nodes[2 * i + 1].Frequency : InfiniteFrequency;
            int right = 2 * i + 2 < Count ? Nodes[2 * i + 2].Frequency : InfiniteFrequency;
            int smallest = i;
            // Find the descendent with the smallest frequency counter.
            if (left < Nodes[i].Frequency)
            {
                smallest = 2 * i + 1;
            }
            if (right < Nodes[smallest].Frequency)
            {
                smallest = 2 * i + 2;
            }
            // if needed, swap the small descendent with the current node and recurse.
            if (smallest != i)
            {
                HuffmanNode k = Nodes[i];
                Nodes[i] = Nodes[smallest];
                Nodes[smallest] = k;
                SiftDown(smallest);
            }
        }

		public HuffmanNode ExtractMin()
        {
            if (Count < 1)
			{
				throw new CodedException(199, "extract attempted of empty heap");
			}
			// The root node has the lowest count value.
			HuffmanNode tmp = Nodes[0];

			// Emplant the last element in the heap in the root position and re-heap.
			Nodes[0] = Nodes[Count - 1];
			Count--;
			SiftDown(0);			
			return tmp;
        }
        public void Insert(HuffmanNode node)
		{
			if (Count == Nodes.Length)
			{
				throw new CodedException(199, "heap too large");
			}
			
			// Add the item to the end the same way an array would and compare it to its parent.
			// If the the value(frequency) of the child < the parent, 
			// swap them and repeat recursively until parent>child.
			Count++; // increase the size by one and start assigning at the last location.
			int i = Count - 1;
			// Parents are moved down into the hole until the new node's frequency is no smaller
			// than its parent's.
			while(i > 0 && Nodes[(i-1)/2].Frequency > node.Frequency) 
			{
				Nodes[i] = Nodes[(i-1)/2];
				i = (i-1) / 2;
			}
			Nodes[i] = node;
		}
    }
}
