/*
 * Reads a source stream in chunks through a fixed buffer and splits it at a delimiter byte
 * sequence. Read and ReadByte hand out bytes up to the next delimiter, then return -2 once and
 * step past it, and return -1 when the source is exhausted. FindBoundary keeps boundaryIndex and
 * refillAt in step with the buffer after every Refill, Grow or delimiter change, so reads never
 * hand out part of a delimiter that straddles the buffer end. SetDelimiter switches delimiters
 * between sections, and BytesConsumed reports how far into the source the caller has got.
 */
using System.IO;

namespace PaymentGateway {
	internal sealed class BoundaryReader: StreamBuffer {
		//Members
		private bool moreInput = true;
		private int bufferSize = 20000;
		private int totalRead = 0;

		/// <summary>
		/// position is the read cursor into buffer; dataEnd marks the end of the valid bytes.
		/// </summary>
		private int position = 0;

		/// <summary>
		/// One past the buffer size, so before the first fill no position can match it.
		/// </summary>
		private int boundaryIndex = 20001;
		/// <summary>
		/// Starting at 0 makes the first read hit refillAt and fill the buffer.
		/// </summary>
		private int refillAt = 0;
		private int dataEnd = 0;
		
		private byte[] buffer = new byte[20000];
		
		internal static byte[] SharedBuffer;
		/// <summary>
		/// An IOException from the source is kept here and thrown by the next Read or ReadByte.
		/// </summary>
		internal System.IO.IOException pendingException = null;
		
		private StreamBuffer source;
		private byte[] delimiter;
		bool boundaryHit = false;
		bool strictBoundary = false;

		//Constructor
		internal BoundaryReader(StreamBuffer source, byte[] delimiter) {
			this.source = source;
			this.delimiter = delimiter;
		} //BoundaryReader

		private void FindBoundary() {
			// Past refillAt a delimiter could be cut off by the end of the data. For example,
			// dataEnd 20000 and a 6-byte delimiter give 19995, so reads must refill before
			// crossing it.
			refillAt = dataEnd - delimiter.Length + 1;
			int index = position;
			while(true) {
				index = ByteArrayBuilder.FindFirst(buffer, delimiter, index, dataEnd);
				byte next;
				// In strict mode, a match followed by a byte other than '-', CR, LF, space or tab
				// is skipped, and the search resumes after it; a match with no following byte yet
				// is accepted.
				if (!(strictBoundary && index != -1) || !((dataEnd > index + delimiter.Length) && !(((next = buffer[index + delimiter.Length]) == 45) || (next == 13) || (next == 10) || (next == 32) || (next == 9)))) {
					break;
				} else {
					index = index + delimiter.Length;
				} //if
			} //while

			// With no match, dataEnd + 1 is used, a position the cursor never reaches.
			boundaryIndex = (index != -1) ? index : dataEnd + 1;
		} //FindBoundary

		public void SetStrictBoundary(bool value) {
			strictBoundary = value;
		} //SetStrictBoundary

		internal void SetDelimiter(byte[] value) {
			boundaryHit = false;
			delimiter = value;

			// Refills first when fewer bytes than the new delimiter remain unread, so a match at
			// the cursor can still be found.
			if (position + value.Length > dataEnd) {
				Refill();
			} //if

			FindBoundary();
		} //SetDelimiter

		private void Refill() {
			int remaining = dataEnd - position;

			// Unread bytes move to the front so the read can fill the rest of the buffer.
			TimeHelper.SafeCopy(buffer, position, buffer, 0, remaining);
			refillAt = refillAt - position;
			position = 0;

			try {
				int read = source.Read(buffer, remaining, (bufferSize - remaining));

				// A -1 from the source ends input and counts as zero bytes.
				if (!((moreInput = (read != -1)))) {
					read = 0;
				} //if

				dataEnd = remaining + read;
				totalRead = totalRead + read;
			} catch (System.IO.IOException ex) {
				pendingException = ex;
			} //try
		} //Refill

		/// <summary>
		/// Replaces the buffer with one of the given size, keeps the unread bytes and fills the
		/// rest from the source.
		/// </summary>
		private void Grow(int size) {
			int remaining = dataEnd - position;
			byte[] old = buffer;

			bufferSize = size;
			buffer = new byte[bufferSize];

			TimeHelper.SafeCopy(old, position, buffer, 0, remaining);
			position = 0;

			try {
				int read = source.Read(buffer, remaining, size - remaining);

				if (!((moreInput = (read != -1)))) {
					read = 0;
				} //if

				dataEnd = remaining + read;
				totalRead = totalRead + read;
			} catch (System.IO.IOException ex) {
				pendingException = ex;
			} //try
		} //Grow

		public override int ReadByte() {
			bool check = pendingException != null;

			if (check) {
				throw pendingException;
			} else {
				check = !moreInput;

				if (check) {
					// Once the source is exhausted, buffered bytes are returned without a
					// delimiter check, then -1.
					if (position >= dataEnd) {
						return -1;
					}else  {
						return buffer[position++];
					} //if
				} else {
					check = (position == boundaryIndex);

					if (check) {
						position = position + delimiter.Length;
						FindBoundary();
						boundaryHit = true;
						return -2;
					} else {
						check = (position == refillAt);

						if (check) {
							Refill();
							FindBoundary();
							return ReadByte();
						} else {
							return buffer[position++];
						} //if
					} //if
				} //if
			} //if
		} //ReadByte

		public override int Read(byte[] target, int offset, int count) {
			int available, length;
			bool check = pendingException != null;

			if (check) {
				throw pendingException;
			} else {
				check = !moreInput;

				if (check) {
					available = (count < dataEnd - position) ? (count) : dataEnd - position;

					check = available == 0;
					
					if (check) {
						return -1;
					} else {
						TimeHelper.SafeCopy(buffer, position, target, offset, available);
						position = position + available;
						return available;
					} //if
				} else {
					check = (position == boundaryIndex);

					if (check) {
						position = position + delimiter.Length;
						FindBoundary();
						boundaryHit = true;
						return -2;
					} else {
						// A delimiter inside the requested range cuts the copy short. Position
						// 100, boundaryIndex 150 and count 200 return 50 bytes, and the next call
						// returns -2.
						check = (position + count) >= boundaryIndex && boundaryIndex < dataEnd;

						if (check) {
							length = (boundaryIndex - position);
							TimeHelper.SafeCopy(buffer, position, target, offset, length);
							position = boundaryIndex;
							return length;
						} else {
							// A request that cannot fit with room left for a delimiter grows the
							// buffer to count plus the delimiter length.
							check = (count + delimiter.Length) <= bufferSize;

							if (!check) {
								Grow((count + delimiter.Length));
								FindBoundary();
								return Read(target, offset, count);
							} else {
								check = ((position + count) <= refillAt);

								if (!check) {
									Refill();
									FindBoundary();
									return Read(target, offset, count);
								} else {
									TimeHelper.SafeCopy(buffer, position, target, offset, count);
									position = position + count;
									return count;
								} //if
							} //if
						} //if
					} //if
				} //if
			} //if
		} //Read

		internal string ReadToString(IDecoder decoder) {
			byte[] chunk = new byte[20000];
			ByteArrayBuilder builder = new ByteArrayBuilder();

			try {
				int read;
				// Collects chunks until ReadInto returns a negative count.
				while ((read = ReadInto(chunk)) >= 0) {
					builder.AppendRange(chunk, 0, read);
				} //while

				return decoder.DecodeBytes(builder.ToArray());
			} catch (System.IO.IOException ex) {
				throw new CodedException(ex);
			} //try
		} //ReadToString

		internal byte[] ReadAllBytes() {
			byte[] chunk = new byte[20000];
			ByteArrayBuilder builder = new ByteArrayBuilder();

			try {
				int read;
				while ((read = ReadInto(chunk)) >= 0) builder.AppendRange(chunk, 0, read);
				return builder.ToArray();
			} catch (System.IO.IOException ex) {
				throw new CodedException(ex);
			} //try

		} //ReadAllBytes

		internal long BytesConsumed() {
			// Buffered bytes not yet handed out are subtracted, with delimiters counted as
			// consumed. For example, 20000 read with 5000 unread gives 15000.
			return totalRead - (dataEnd - position);
		} //BytesConsumed

		internal long TotalRead() {
			return totalRead;
		} //TotalRead

		internal bool ReadToBoundary() {
			byte[] chunk = new byte[20000];
			int read;

			try {
				while ((read = ReadInto(chunk)) >= 0);
			} catch (System.IO.IOException) {
				throw new CodedException(305, "Could not read file.");
			} //try

			// True when reading stopped at the delimiter (-2) rather than at the end of input.
			return (read == -2);
		} //ReadToBoundary

		public override void CloseStream() {
			source.CloseStream();
		} //CloseStream
	} //BoundaryReader
} //PaymentGateway
