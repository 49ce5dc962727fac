/*
 * Exposes a window of a source stream: the constructor skips offset bytes, then reads return at
 * most length bytes, or everything left when length is -1. A failed skip is stored and thrown on
 * the first read.
 */
namespace PaymentGateway {
	internal sealed class LimitedStream: StreamBuffer {
		private StreamBuffer source;
		private long remaining;
		private System.IO.IOException openError = null;
		private bool closeSource      = true;

		internal LimitedStream(StreamBuffer source, long offset, long length, bool closeSource) {
			this.source = source;

			try {
				// A seek that moves less than offset also counts as a failure.
				if(!(source.SeekRelative(offset) == offset)) {
					openError = new System.IO.IOException();
				} //if
			} catch (System.IO.IOException ex) {
				openError = ex;
			} //try

			remaining = length;
			this.closeSource = closeSource;
		} //LimitedStream

		public override int Read(byte[] target, int offset, int count) {
			int index, value;

			// count is clamped to the space left in target after offset.
			if((offset + count) > target.Length) {
				count = target.Length - offset;
			} //if

			for(index = 0; index < count; index++) {
				value = ReadByte();

				if(value == -1) {
					break;
				} //if

				target[offset++] = (byte)value;
			} //for

			// Returns the number of bytes copied, so the end of data gives 0 rather than -1.
			return index;
		} //Read

		public override int ReadByte() {
			bool check = openError != null;

			if (check) {
				throw openError;
			} else  {
				check = (remaining == -1L);

				if (check) {
					return source.ReadByte();
				} else {
					check = remaining > 0L;

					if (check) {
						remaining--;
						return source.ReadByte();
					} else {
						return -1;
					} //if
				} //if
			} //if
		} //ReadByte

		public override void CloseStream() {
			// When closeSource is false, the source is left open for its owner.
			if(closeSource) {
				source.CloseStream();
			} //if
		} //CloseStream
	} //LimitedStream
} //PaymentGateway
