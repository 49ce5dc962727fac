/*
 * Runs one long-lived zlib-framed deflate stream and one inflate reader, each created on first use
 * and then reused, so deflate history and inflate state carry over from call to call. Compress
 * writes a message, sync-flushes it, then takes the buffered output and empties the buffer.
 * Decompress appends its input to a growing ByteBufferStream and reads inflated bytes until a read
 * returns none. IOExceptions surface as CodedException.
 */
using System.IO;

namespace PaymentGateway
{
	internal sealed class Compressor
	{
		System.IO.MemoryStream memoryStream = null;
		ByteBufferStream input = null;
		ZlibStream deflater = null;
		InflateReader inflater = null;

		/// <summary>
		/// Read only when the deflate stream is first built, so SetCompressionLevel takes effect
		/// only if it is called before the first Compress.
		/// </summary>
		int compressionLevel = 4;

		public Compressor() { }

		public byte[] Compress(byte[] data, int offset, int length)
		{
			try
			{
				if(memoryStream == null)
				{
					memoryStream = new System.IO.MemoryStream();
					deflater = new ZlibStream(memoryStream);
					deflater.SetFramed(true);
					deflater.SetLevel(compressionLevel);
				}
				deflater.Write(data, offset, length);
				// Without the sync flush, part of this message could stay inside the compressor
				// and the other end could not inflate it yet.
				deflater.SyncFlush();
				byte[] result = memoryStream.ToArray();
				// Emptying the buffer makes the next result hold only the next message's bytes.
				memoryStream.SetLength(0);
				return result;
			}
			catch(System.IO.IOException ex)
			{
				throw new CodedException(ex);
			}
		}

		public byte[] Decompress(byte[] data, int offset, int length)
		{   
			BeginInflate(data, offset, length);
			byte[] buffer = new byte[2000];
			ByteArrayBuilder result = new ByteArrayBuilder();
			for(int count; (count = ReadInflated(buffer, 0, buffer.Length)) > 0;)
				result.AppendBytes(buffer, 0, count);
			return result.ToArray();
		}		

		public void BeginInflate(byte[] data, int offset, int length)
		{
			try
			{
				if(input == null)
				{
					input = new ByteBufferStream(BufferUtil.CopyRange(data, offset, length));
					inflater = new InflateReader(input);
					inflater.SetZlibHeader(true);
					inflater.SetPartialInput(true);
				}
				else
				{
					// Later chunks are appended to the same buffer, so the inflater carries on in
					// the stream the first chunk began.
					input.WriteRange(data, offset, length);			
				}
			}
			catch(System.IO.IOException ex)
			{
				throw new CodedException(ex);
			}
		}
 
		public int ReadInflated(byte[] buffer, int offset, int length)
		{
			try
			{
				return inflater.Read(buffer, offset, length);
			}
			catch(System.IO.IOException ex)
			{
				throw new CodedException(ex);
			}
		}
		public void FinishStreams()
		{
			try
			{
				if(deflater != null)
				{
					deflater.Finish();
				}
				if(inflater != null)
				{
					inflater.Finish();
				}
			}
			catch(System.IO.IOException ex)
			{
				throw new CodedException(ex);
			}
		}
		public void SetCompressionLevel(int level)
		{
			this.compressionLevel = level;
		}
	}

	// Class ByteBufferStream
	internal sealed class ByteBufferStream: StreamBuffer
	{
		internal int Position = 0;
		internal byte[] Data = null;

		public ByteBufferStream(byte[] data)
		{
			Data = data;
		}

		public override void WriteBytes(byte[] data)
		{
			WriteRange(data, 0, data.Length);
		}

		public override void WriteRange(byte[] data, int offset, int length)
		{
			if(length > 0)
			{
				byte[] old = new byte[this.Data.Length];
				TimeHelper.SafeCopy(this.Data, 0, old, 0, this.Data.Length);
				this.Data = new byte[old.Length + length];
				TimeHelper.SafeCopy(old, 0, this.Data, 0, old.Length);
			}
			
			TimeHelper.SafeCopy(data, offset, this.Data, this.Data.Length - length, length);
		}
		
		public override int ReadByte()
		{
			// Once more than 64K has been read, the consumed head is dropped so the array does not
			// keep growing with every appended chunk.
			if(Position > 65536)
			{
				byte[] rest = new byte[this.Data.Length - Position];
				TimeHelper.SafeCopy(this.Data, Position, rest, 0, this.Data.Length - Position);
				this.Data = rest;
				Position = 0;
			}
			return Position < this.Data.Length ? this.Data[Position++] & 255 : -1;
		}

		public override int ReadInto(byte[] buffer)
		{
			return this.Read(buffer, 0, buffer.Length);
		}

		public override int Read(byte[] buffer, int offset, int length)
		{
			int count = 0;
			int value=-1;
			while(count < length && (value = this.ReadByte()) != -1)
			{
				// A null buffer skips bytes but still counts them.
				if(buffer != null)
				{
					buffer[offset + count] = (byte)value;
				}
				count++;
			}
			return count;
		}
	}
}
