/*
 * Passes reads through to a source stream while counting bytes, and reports progress to the owning
 * MimeMessage as a percentage scaled into the range startPercent to endPercent. Reports are made
 * under the shared syncRoot lock, and only after more than notifyUnits bytes have passed since the
 * last one.
 */
using System.Threading;

namespace PaymentGateway {
	internal sealed class ProgressStream: StreamBuffer {
		private StreamBuffer source;							//Streamable Stream
		private long totalBytes;					//Total bytes expected
		private int startPercent;							//Start percent
		private int endPercent;							//End percent

		private long processed = 0L;				//Total processed
		private long lastNotified = 0L;				//Previous notification units processed.
		private long notifyUnits;					//Notification units

		private object syncRoot;					//Synchronization object
		private MimeMessage owner;					//Event sender object.

  		//Constructor(s)
		internal ProgressStream(StreamBuffer source, long totalBytes, int startPercent, int endPercent, MimeMessage owner, object syncRoot) {
			this.source = source;
			this.totalBytes = totalBytes;
			this.startPercent = startPercent;
			this.endPercent = endPercent;
			this.owner = owner;
			this.syncRoot = syncRoot;
			// notifyUnits is bytes per percent. For example, 5000 bytes over 0 to 100 gives 50, so
			// a read reaching 60 bytes reports 0 + 60 * 100 / 5000 = 1. An empty or reversed range
			// falls back to 1000000.
			notifyUnits = (endPercent > startPercent) ? (this.totalBytes / (endPercent - startPercent)) : 1000000L;
		} //ProgressStream

		private void Advance(int count) {
			processed += count;

			if (processed - lastNotified > notifyUnits) {
				object lockObject;
				System.Threading.Monitor.Enter(lockObject = syncRoot);

				try {
					// With totalBytes zero nothing is reported, but lastNotified still moves on.
					if (totalBytes != 0) {
						owner.NotifyProgress(startPercent + (int)((processed * (endPercent - startPercent)) / totalBytes));
					} //if
					lastNotified = processed;
				} finally {
					System.Threading.Monitor.Exit(lockObject);
				} //try
			} //if
		} //Advance

		public override int ReadByte() {
			int value = source.ReadByte();
			// Each call counts as one byte, whatever the source returns.
			Advance(1);
			return value;
		} //ReadByte

		public override int ReadInto(byte[] buffer) {
			int count = source.ReadInto(buffer);
			Advance(count);
			return count;
		} //ReadInto

		public override int Read(byte[] buffer, int offset, int count) {
			int read = source.Read(buffer, offset, count);
			Advance(read);
			return read;
		} //Read

		public override long SeekRelative(long offset) {
			long result = source.SeekRelative(offset);
			// Seeking moves the count by offset, so a backward seek lowers it.
			processed = processed + offset;
			return result;
		} //SeekRelative

		public override void CloseStream() {
			source.CloseStream();
		} //CloseStream
	} //ProgressStream
} //PaymentGateway
