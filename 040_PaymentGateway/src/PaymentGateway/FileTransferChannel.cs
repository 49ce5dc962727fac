/*
 * Parses and formats header blocks, computes an HMAC over a 64-byte block, and implements a
 * channel that sends text or bytes and reads lines ended by GetLineEnd(). Incoming bytes collect
 * in ReadBuffer through HandleData. TryReceive cuts the first complete line into ResponseText, and
 * ReceiveLine or ReceiveData drive WaitStep until that happens. File content goes to OutputStream
 * when one is set, otherwise to the writer opened by OpenFile, and CloseStreams releases both.
 * ComputeHmac reads 64 key bytes, so its key should first pass through NormalizeKey.
 */
using System;
using System.Text;

namespace PaymentGateway {
	internal sealed class HeaderParser {
		/// <summary>
		/// Space and tab are the only characters treated as folding whitespace.
		/// </summary>
		private static bool IsBlank(char c) {
			return c == ' ' || c == '\t';
		}

		private String text = "";

		private ObjectList headers = new ObjectList();

		internal HeaderParser() {
		}

		/// <summary>
		/// A line that begins with a blank is a continuation and has no name, so it yields "".
		/// Otherwise the name is everything before the first colon, so "Host: a" gives "Host". With
		/// no colon the whole line is returned.
		/// </summary>
		internal static String GetHeaderName(String line) {
			bool flag = line != null && line.Length != 0 && !IsBlank(line[0]);
			if (!flag) {
				return "";
			}

			int i = line.IndexOf(':');
			flag = i == -1;
			if (flag) {
				i = line.Length;
			}

			return BufferUtil.Substring(line, 0, i);
		}

		/// <summary>
		/// A continuation line or empty input returns the whole line as the value. Otherwise ": "
		/// is tried first, so "X: a" gives "a". "X:a" gives "a" through the plain-colon fallback,
		/// and a line with no colon gives "".
		/// </summary>
		internal static String GetHeaderValue(String line) {
			bool flag = line != null && line.Length != 0 && !IsBlank(line[0]);
			if (!flag) {
				return BufferUtil.SubstringFrom(line, 0);
			}

			int i = line.IndexOf(": ");
			flag = i == -1;
			if (!flag) {
				return BufferUtil.SubstringFrom(line, i + 2);
			}

			i = line.IndexOf(':');
			return i == -1 ? "" : BufferUtil.SubstringFrom(line, i + 1);
		}

		/// <summary>
		/// Rebuilds list from a header block. Each logical header joins physical lines whose next
		/// line starts with a blank, keeping the CRLF between them. Blank lines and lines without
		/// an unquoted colon are skipped. For "A: 1\r\n 2\r\nB:x" the result is A = "1\r\n 2" and B
		/// = "x".
		/// </summary>
		public static void ParseHeaders(ObjectList list, String data) {
			list.Clear();
			bool flag = data != null && data.Length != 0;
			if (!flag) {
				return;
			}

			int pos = 0;
			while (pos < data.Length) {
				String s = "";

				char ch;
				int i;
				int j;
				// A physical line ends at CRLF, and the loop goes on only while the following line
				// starts with a blank, which marks folding.
				while (pos < data.Length) {
					i = data.IndexOf("\r\n", pos);
					flag = i == -1;
					if (flag) {
						j = pos;
						pos = data.Length;
						s += BufferUtil.SubstringFrom(data, j);
						break;
					}

					s += BufferUtil.Substring(data, pos, i);

					pos = i + 2;
					flag = pos != data.Length && IsBlank(data[pos]);
					if (!flag) {
						break;
					}

					s += "\r\n";
				}

				flag = s.Length == 0;
				if (flag) {
					continue;
				}

				i = 0;
				bool quoted = false;
				// A colon inside double quotes does not split, so a quoted ':' stays part of the
				// name.
				while (i < s.Length) {
					ch = s[i];
					flag = ch == '"';
					if (flag) {
						quoted = !quoted;
					}

					flag = ch == ':' ? !quoted : false;
					if (flag)
						break;
					i++;
				}

				flag = i < s.Length;
				if (!flag) {
					continue;
				}

				String name = BufferUtil.Substring(s, 0, i++).Trim();
				while (i < s.Length && IsBlank(s[i])) {
					i++;
				}

				String value = BufferUtil.SubstringFrom(s, i).Trim();
				// A name that trims to empty, as in ": more", adds the value to the previous
				// header instead of creating a new entry.
				flag = name.Length == 0;
				if (flag) {
					((HeaderField) list.Last()).AppendValue(value);
				}
				else {
					list.AddItem(new HeaderField(name, value));
				}
			}
		}

		/// <summary>
		/// Each header is written as "Name: value\r\n". An entry with an empty name becomes "
		/// value\r\n", which is a folded continuation line.
		/// </summary>
		public static String FormatHeaders(ObjectList list) {
			String s = "";
			int i = 0;
			while (i < list.Size()) {
				HeaderField header = (HeaderField) list.ItemAt(i);
				bool flag = header.GetName().Length <= 0;
				if (!flag) {
					s = s + header.GetName() + ":";
				}

				s = s + " " + header.GetValue() + "\r\n";
				i++;
			}

			return s;
		}

		/// <summary>
		/// Returns true on the first header for which IsNamed matches. An empty list gives false.
		/// </summary>
		public static bool ContainsHeader(ObjectList list, String name) {
			int i = 0;
			while (i < list.Size()) {
				HeaderField header = (HeaderField) list.ItemAt(i);
				bool flag = !header.IsNamed(name);
				if (!flag) {
					return true;
				}

				i++;
			}

			return false;
		}

		/// <summary>
		/// Works like ContainsHeader but returns the first matching entry, and a null list gives
		/// null.
		/// </summary>
		public static HeaderField FindHeader(ObjectList list, String name) {
			bool flag = !(list != null);
			if (flag) {
				return null;
			}

			int i = 0;
			while (i < list.Size()) {
				HeaderField header = (HeaderField) list.ItemAt(i);
				flag = !header.IsNamed(name);
				if (!flag) {
					return header;
				}

				i++;
			}

			return null;
		}

		/// <summary>
		/// Removes each CRLF that is followed by a blank or ends the data, keeping the blank
		/// itself, so "a\r\n b\r\nc\r\n" becomes "a b\r\nc". Every other CRLF stays.
		/// </summary>
		public static String UnfoldLines(String data) {
			String s = "";
			int i = 0;
			while (i < data.Length) {
				int end = data.IndexOf("\r\n", i);
				bool flag = end >= 0;
				if (!flag) {
					s += BufferUtil.SubstringFrom(data, i);
					i = data.Length;
					continue;
				}

				s += BufferUtil.Substring(data, i, end);

				i = end + 2;
				flag = i >= data.Length || IsBlank(data[i]);
				if (!flag) {
					s += "\r\n";
				}
			}

			return s;
		}
	}

	internal sealed class HmacHelper {
		/// <summary>
		/// The inner hash covers the key XOR 0x36 followed by the data. The outer hash covers the
		/// key XOR 0x5C followed by the inner hash. The key must hold at least 64 bytes, which
		/// NormalizeKey guarantees.
		/// </summary>
		internal static byte[] ComputeHmac(System.Security.Cryptography.HashAlgorithm hash, byte[] key, byte[] data) {
			byte[] innerPad = new byte[64];
			int i = 0;
			while (i < 64) {innerPad[i] = (byte) (key[i] ^ 54); i++;}
			byte[] outerPad = new byte[64];
			i = 0;
			while (i < 64) {outerPad[i] = (byte) (key[i] ^ 92); i++;}

			byte[] innerData = new byte[64 + data.Length];
			TimeHelper.SafeCopy(innerPad, 0, innerData, 0, 64);
			TimeHelper.SafeCopy(data, 0, innerData, 64, data.Length);
			byte[] innerHash = hash.ComputeHash(innerData);

			byte[] outerData = new byte[64 + innerHash.Length];
			TimeHelper.SafeCopy(outerPad, 0, outerData, 0, 64);
			TimeHelper.SafeCopy(innerHash, 0, outerData, 64, innerHash.Length);

			return hash.ComputeHash(outerData);
		}

		/// <summary>
		/// A key longer than 64 bytes is replaced by its hash. The result is then copied into a
		/// zero-filled 64-byte array, so shorter keys are padded with zeros on the right.
		/// </summary>
		internal static byte[] NormalizeKey(System.Security.Cryptography.HashAlgorithm hash, byte[] key) {
			if (key.Length > 64) {
				key = hash.ComputeHash(key);
			}

			byte[] padded = new byte[64];
			TimeHelper.SafeCopy(key, 0, padded, 0, System.Math.Min(64, key.Length));
			return padded;
		}
	}

	internal class FileTransferChannel : ChannelBase {
		protected internal int TimeoutSeconds;

		internal FileTransferChannel(Object owner, Object context) : this(owner, (System.Net.Sockets.Socket) null, context) {
		}

		/// <summary>
		/// Holds received bytes that do not yet form a complete line. TryReceive consumes lines
		/// from its front.
		/// </summary>
		protected internal ByteArrayBuilder ReadBuffer = new ByteArrayBuilder();

		/// <summary>
		/// Holds the last line decoded by TryReceive or HandleData. ReceiveLine clears it and waits
		/// until it is non-null again.
		/// </summary>
		protected internal String ResponseText = null;

		protected internal StreamBuffer InputStream = null;

		protected internal String FilePath = "";

		protected internal String FileName = "";

		/// <summary>
		/// Chooses how OpenFile reports a failure to open the file; see the switch there.
		/// </summary>
		protected internal int ErrorMode = 0;

		protected internal StreamBuffer OutputStream = null;

		private FileWriter fileWriter = null;

		/// <summary>
		/// Running total passed to OnChunk as the position. It grows only while no error is
		/// pending.
		/// </summary>
		internal long BytesReceived = 0;

		protected internal ProgressTracker[] Buffers = new ProgressTracker[] { new ProgressTracker(), new ProgressTracker() };

		internal int ExpectedCode = 0;

		internal FileTransferChannel(Object owner, System.Net.Sockets.Socket socket, Object context) : base(owner, socket, context) {
			SetTimeoutSeconds(60);
			base.SetLingering(true);
		}

		internal override void ResolveSslStartMode() {
			effectiveSslStartMode = GetSslStartMode();
			if (effectiveSslStartMode == 0) {
				// A result of 0 becomes 2 when GetRemotePort() equals ExpectedCode and 1 otherwise. Any other
				// result is kept as it is.
				effectiveSslStartMode = GetRemotePort() == ExpectedCode ? 2 : 1;
			}
		}

		public virtual void SetTimeout(int seconds) {
			TimeoutSeconds = seconds;
		}

		public String GetFileName() {
			return FileName;
		}

		/// <summary>
		/// A null name is stored as "". A non-empty name clears OutputStream, so the named file
		/// becomes the destination for WriteLocal.
		/// </summary>
		public void SetFileName(String name) {
			FileName = BufferUtil.NullToEmpty(name);
			if (FileName.Length != 0) {
				OutputStream = null;
			}
		}

		/// <summary>
		/// EndTransfer runs before completionState is set to 1.
		/// </summary>
		internal void Complete() {
			EndTransfer();
			completionState = 1;
		}

		internal void SendString(String text, int mode) {
			SendWithMode(BufferUtil.ToBytes(text), mode);
		}

		internal void SendString(String text) {
			this.SendTextTo(text, (StreamBuffer) null);
		}

		/// <summary>
		/// Uses mode 1, so bytes written to a target are not reported through OnReceived.
		/// </summary>
		internal void SendTextTo(String text, StreamBuffer target) {
			this.SendBytesTo(BufferUtil.ToBytes(text), 1, target);
		}

		internal void SendBytes(byte[] data) {
			SendWithMode(data, 1);
		}

		private void SendWithMode(byte[] data, int mode) {
			WriteBytes(data, 0, data.Length, mode, (StreamBuffer) null);
		}

		internal void SendBytesTo(byte[] data, int mode, StreamBuffer target) {
			WriteBytes(data, 0, data.Length, mode, target);
		}

		/// <summary>
		/// With a target stream, the bytes go to it and, unless mode is 1, are reported through
		/// OnReceived. An IOException becomes CodedException 304. Without a target, the bytes go to
		/// SendRange with the same mode.
		/// </summary>
		internal void WriteBytes(byte[] data, int offset, int count, int mode, StreamBuffer target) {
			bool flag = target != null;
			if (flag) {
				try {
					target.WriteRange(data, offset, count);

					flag = mode == 1;
					if (!flag) {
						OnReceived(count, data);
					}
				} catch (System.IO.IOException ex) {
					throw new CodedException(304, ex.Message);
				}
			} else {
				this.SendRange(data, offset, count, mode);
			}
		}

		/// <summary>
		/// Does nothing while connected. After disconnection it stops waiting, drops any buffered
		/// partial line, and calls DisconnectAndClear.
		/// </summary>
		internal void Flush() {
			lock (((ChannelState) this).SyncObject) {
				if (IsConnected()) {
					return;
				}

				SetWaiting(false);
				ReadBuffer.Reset();
				this.DisconnectAndClear(true, true);
			}
		}

		/// <summary>
		/// Runs WaitStep at least once, then keeps running it until IsConnected() is false.
		/// </summary>
		internal void ReceiveAll() {
			lock (((ChannelState) this).SyncObject) {
				SetWaiting(true);
				do {
					WaitStep();
				} while (IsConnected());
			}
		}

		/// <summary>
		/// Cuts the text at its first blank line and makes it end with one CRLF. "A: 1" becomes "A:
		/// 1\r\n", and "A\r\n\r\nB" becomes "A\r\n". A trailing lone "\r" is completed instead of
		/// doubled, and null or empty input gives "".
		/// </summary>
		protected internal static String TerminateHeaders(String headers) {
			if (!(headers != null && !(headers.Length == 0))) {
				return "";
			}

			String padded = headers.EndsWith("\r") ? (headers + "\n\r\n") : (headers + "\r\n\r\n");
			int i = padded.IndexOf("\r\n\r\n");

			return BufferUtil.Substring(padded, 0, (i + 2));
		}

		/// <summary>
		/// True when either a stream or a file name is set as the destination.
		/// </summary>
		protected internal bool HasPendingFile() {
			return OutputStream != null || FileName.Length != 0;
		}

		/// <summary>
		/// For InputStream, the length is the bytes left after the current position. Only an
		/// IOException falls back to RemainingLength(), and any other exception gives 0. With
		/// FilePath set, a missing file raises 303; otherwise the result is 0.
		/// </summary>
		protected internal long GetContentLength() {
			bool flag = InputStream != null;
			if (flag) {
				try {
					try {
						System.IO.Stream stream = InputStream.stream;
						return stream.Length - stream.Position;
					} catch (System.IO.IOException) {
					}

					return InputStream.RemainingLength();
				} catch (Exception) {
					return 0;
				}
			}

			flag = FilePath != null && (FilePath.Length > 0);
			if (flag) {
				TempFile file = new TempFile(FilePath);
				flag = file.Exists();
				if (!flag) {
					throw new CodedException(303, "Specified file does not exist.");
				}

				return file.Length();
			}

			return 0;
		}

		/// <summary>
		/// Offset 0 deletes any existing file first. The writer's length is then set to offset and
		/// positioned there. A resume at 1000 therefore keeps the first 1000 bytes and writes from
		/// byte 1000.
		/// </summary>
		protected internal virtual void OpenFile(long offset) {
			try {
				bool flag = offset == 0;
				if (flag) {
					TempFile file = new TempFile(FileName);
					flag = file.Exists();
					if (flag) file.Delete();
				}

				fileWriter = new FileWriter(FileName, "w");

				fileWriter.SetLength(offset);
				flag = offset > 0;
				if (flag) fileWriter.Seek(offset);
			} catch (System.IO.IOException) {
				CodedException error = new CodedException(304, "Cannot open/write file \"" + FileName + "\".");
				// ErrorMode 0 throws. Mode 1 passes the error to RaiseError() and returns with no writer
				// open. Other values swallow the error.
				switch (ErrorMode) {
				case (0):
					throw error;
				case (1):
					RaiseError(error);
					break;
				}
			}
		}

		/// <summary>
		/// OutputStream takes precedence over the file writer, and with neither one nothing is
		/// written. suffix must be non-null and is appended after the data when non-empty. A write
		/// failure closes both destinations before CodedException 304 is thrown.
		/// </summary>
		protected internal void WriteLocal(byte[] data, int offset, int count, byte[] suffix) {
			bool flag = OutputStream != null;
			if (flag) {
				try {
					OutputStream.WriteRange(data, offset, count);

					flag = suffix.Length > 0;
					if (flag) {
						OutputStream.WriteBytes(suffix);
					}
				} catch (System.IO.IOException) {
					this.CloseStreams();
					throw new CodedException(304, "Cannot write to local stream.");
				}
			} else {
				flag = fileWriter != null;
				if (flag) {
					try {
						fileWriter.Write(data, offset, count);

						flag = suffix.Length > 0;
						if (flag) {
							fileWriter.WriteAll(suffix);
						}
					} catch (System.IO.IOException) {
						this.CloseStreams();
						throw new CodedException(304, "Cannot write file \"" + FileName + "\".");
					}
				}
			}
		}

		protected internal void CloseStreams() {
			// The stream is closed only when GetCloseStreams() allows it. The reference is still cleared
			// whenever closing is attempted, even if the close fails.
			bool flag = OutputStream != null && GetCloseStreams();
			if (flag) {
				try {
					try {
						OutputStream.CloseStream();
					} catch (System.IO.IOException) {
					}
				} finally {
					OutputStream = null;
				}
			}

			// The file writer is closed whenever it is open, regardless of GetCloseStreams(). Its
			// reference is cleared even if Close throws.
			flag = fileWriter != null;
			if (flag) {
				try {
					try {
						fileWriter.Close();
					} catch (System.IO.IOException) {
					}
				} finally {
					fileWriter = null;
				}
			}
		}

		internal bool ReceiveHeaders() {
			return this.TryReceive(true);
		}

		/// <summary>
		/// Searches ReadBuffer for GetLineEnd(), and an empty delimiter never matches. When a
		/// delimiter is found and parse is true, the bytes before it become ResponseText. The line
		/// and its delimiter are then removed from the buffer. Returns whether a delimiter was
		/// found.
		/// </summary>
		internal bool TryReceive(bool parse) {
			int index = -1;
			int length = 0;

			byte[] delimiter = GetLineEnd();
			bool flag = delimiter.Length > 0;
			if (flag) {
				index = ReadBuffer.IndexOfInBuffer(delimiter);
				length = delimiter.Length;
			}

			flag = index != -1 && parse;
			if (flag) {
				byte[] bytes = ReadBuffer.ToArray();
				ResponseText = this.DecodeText(bytes, 0, index);

				ReadBuffer.RemoveRange(0, index + length);
			}

			return !(index == -1);
		}

		/// <summary>
		/// Returns at once if a complete line is already buffered. Otherwise it drives WaitStep
		/// until HandleData sets ResponseText. If the connection drops first, it throws the pending
		/// error or CodedException 32000.
		/// </summary>
		internal virtual void ReceiveLine() {
			this.ThrowPendingError();

			ResponseText = null;

			bool flag = ReadBuffer.GetLength() <= 0 || !this.ReceiveHeaders();
			if (!flag) {
				return;
			}

			SetWaiting(true);
			RestartIdleTimer(0);
			while (ResponseText == null) {
				flag = IsConnected();
				if (!flag) {
					throw ((ChannelState) this).currentError == null ? new CodedException(32000, "Connection closed.") : ((ChannelState) this).currentError;
				}

				WaitStep();
			}
		}

		/// <summary>
		/// Works like ReceiveLine but holds the lock and runs only one WaitStep, so ResponseText
		/// may still be null on return.
		/// </summary>
		internal virtual void ReceiveData() {
			lock (((ChannelState) this).SyncObject) {
				this.ThrowPendingError();

				ResponseText = null;

				bool flag = ReadBuffer.GetLength() <= 0;
				if (!flag) {
					flag = !this.ReceiveHeaders();
					if (!flag) {
						return;
					}
				}

				SetWaiting(true);
				WaitStep();
				SetWaiting(false);
			}
		}

		protected internal virtual String DecodeText(byte[] data, int offset, int count) {
			return BufferUtil.GetStringRange(data, offset, count);
		}

		/// <summary>
		/// A complete chunk that arrives with an empty buffer becomes ResponseText directly.
		/// Otherwise the chunk is appended, and a complete chunk also gets the line end appended so
		/// its last partial line is terminated. SetWaiting(false) is reached only once a line has
		/// been extracted.
		/// </summary>
		public override void HandleData(byte[] data, bool complete) {
			bool flag = ReadBuffer.GetLength() != 0 || !complete;
			if (!flag) {
				ResponseText = this.DecodeText(data, 0, data.Length);
			}
			else {
				ReadBuffer.Append(data);

				flag = !complete;
				if (!flag) {
					ReadBuffer.AppendText(BufferUtil.GetString(GetLineEnd()));
				}

				flag = this.ReceiveHeaders();
				if (!flag) {
					return;
				}
			}

			SetWaiting(false);
		}

		/// <summary>
		/// Reports direction 0 with the cumulative BytesReceived as the position.
		/// </summary>
		public override void OnReceived(int count, byte[] data) {
			if (((ChannelState) this).currentError == null) {
				BytesReceived += count;
				OnChunk(0, BytesReceived, data);
			}
		}

		/// <summary>
		/// Empty override, so errors produce no callback through this hook.
		/// </summary>
		public override void FireError(int code, String description) {
		}

		public virtual void OnMessage(int code, String message) {
		}

		public virtual void OnClosed(int code) {
		}

		/// <summary>
		/// Copies the range so OnChunk receives an array holding only count bytes.
		/// </summary>
		public virtual void OnDataChunk(int direction, long position, byte[] data, int offset, int count) {
			OnChunk(direction, position, BufferUtil.CopyRange(data, offset, count));
		}

		public virtual void OnChunk(int direction, long position, byte[] data) {
		}

		public virtual void OnStart(int code) {
		}

		protected internal static byte[] SpaceBytes = BufferUtil.ToLatin1Bytes(" ");

		protected internal static byte[] DashBytes = BufferUtil.ToLatin1Bytes("-");
	}
}
