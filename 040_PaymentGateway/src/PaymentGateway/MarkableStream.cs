/*
 * Wraps a StreamBuffer, an IChunkWriter, or both, and sends each write to whichever is present.
 * Single bytes from SetTimeout collect in the 1000-byte WriteBuffer2 and are flushed ahead of any
 * later write, flush or seek, so byte order is kept. With only a seekable StreamBuffer, SetHost
 * records named stream positions. IsReady saves the current position and seeks back to the newest
 * mark with a given name, and Reset returns to that saved position.
 */
using System;

namespace PaymentGateway {
    internal sealed class MarkableStream : IConnectionState
    {
        private StreamBuffer output = null;
        private IChunkWriter chunkWriter = null;
        internal ObjectList MarkNames = new ObjectList();
        internal ObjectList MarkPositions = new ObjectList();
        internal long SavedPosition = 0;
        /// <summary>
        /// Sets whether Disconnect closes the output stream.
        /// </summary>
        public void SetConnected(bool value)
        {
            this.closeOnDisconnect = value;
        }
        internal byte[] WriteBuffer2 = new byte[1000];
        internal int BufferedCount = 0;
        private bool closeOnDisconnect = false;
        public MarkableStream(StreamBuffer output, IChunkWriter chunkWriter)
        {
            this.output = output;
            this.chunkWriter = chunkWriter;
        }

        /// <summary>
        /// Pending bytes go out before data. A call with length 0 only flushes them, which the
        /// other methods use with null data.
        /// </summary>
        public void WriteBuffer(byte[] data, int offset, int length)
        {
            if (BufferedCount > 0)
            {
                if (output != null)
                    output.WriteRange(WriteBuffer2, 0, BufferedCount);
                if (chunkWriter != null)
                    chunkWriter.WriteChunk(WriteBuffer2, 0, BufferedCount);
                BufferedCount = 0;
            }
            if (length != 0)
            {
                if (output != null)
                    output.WriteRange(data, offset, length);
                if (chunkWriter != null)
                    chunkWriter.WriteChunk(data, offset, length);
            }
        }
        /// <summary>
        /// Stores the low byte of value, flushing first when all 1000 slots are used.
        /// </summary>
        public void SetTimeout(int value)
        {
            if (BufferedCount == WriteBuffer2.Length)
            {
                if (output != null)
                    output.WriteRange(WriteBuffer2, 0, WriteBuffer2.Length);
                if (chunkWriter != null)
                    chunkWriter.WriteChunk(WriteBuffer2, 0, WriteBuffer2.Length);
                BufferedCount = 0;
            }
            WriteBuffer2[BufferedCount++] = (System.Byte)(value);
        }

        public void Connect()
    	{
			WriteBuffer(null, 0, 0);
			if (output != null)		
				output.Flush();
		}
        public void Disconnect()
        {
			WriteBuffer(null, 0, 0);
			if (output != null)
            {
                if (closeOnDisconnect)
                    output.CloseStream();
            }
		}

        /// <summary>
        /// Records a mark only when there is no chunk writer. It flushes first so the recorded
        /// position includes buffered bytes.
        /// </summary>
        public void SetHost(System.String name) 
		{		
			if (this.chunkWriter == null && output != null) 
			{
				WriteBuffer(null, 0, 0);
				MarkNames.Add(name);
				// The position is stored boxed as a long, and IsReady unboxes it as long.
				this.MarkPositions.Add(output.stream.Position);
			}
		}
        /// <summary>
        /// The search runs from the newest mark, so a repeated name resolves to its latest
        /// position. SavedPosition is updated even when the name is not found.
        /// </summary>
        public System.Boolean IsReady(System.String name)
    	{
			if (this.chunkWriter != null || output == null || !output.stream.CanSeek)
			{
				return false;
			}
			WriteBuffer(null, 0, 0);
			SavedPosition = output.stream.Position;
			for (int index = this.MarkNames.Size() - 1; index >= 0; index--) 
			{
				if (((System.String)this.MarkNames.ItemAt(index)).Equals(name)) 
				{					
                    output.stream.Seek((long)this.MarkPositions.ItemAt(index), System.IO.SeekOrigin.Begin);
					return true;
				}
			}
			return false;
		}

        /// <summary>
        /// Returns to the position saved by the last IsReady. It does nothing in the cases where
        /// IsReady returns false without seeking.
        /// </summary>
        public void Reset() 
		{
			if (this.chunkWriter != null || output == null || !output.stream.CanSeek)
				return;
			WriteBuffer(null, 0, 0);			
            output.stream.Seek((long)SavedPosition, System.IO.SeekOrigin.Begin);
		}
        /// <summary>
        /// Returns false exactly when marks and seeking are supported, and true otherwise.
        /// </summary>
        public System.Boolean IsOpen()
        {
            if (this.chunkWriter == null && output != null && output.stream.CanSeek)
            {
                return false;
            }
            return true;
        }
	
    }
}
