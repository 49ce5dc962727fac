/*
 * Serves a single data connection for an owning ObjectPairBase. It either sends a local stream or
 * receives into a stream, or hands received data to the owner as raw bytes or as text lines.
 * PrepareTransfer or SetListening copies settings from the owner, and AcceptConnection adopts the
 * accepted socket. SetTransferState then chooses how data is handled, after which SendLocalFile or
 * HandleData moves it and reports progress and errors to the owner. Compression, when configured,
 * applies in both directions and is finished when the connection closes.
 */
using System;
using System.IO;
using System.Net.Sockets;
using tSYS=System;
using PaymentGateway;

namespace PaymentGateway {
	internal sealed class FileTransferServer : ListenerBase {
		private ObjectPairBase owner = null;
		private long transferredBytes = 0;
		private int transferState = 0;
		private StreamBuffer inputStream = null;
		private StreamBuffer outputStream = null;
		private bool awaiting = false;
		private Compressor compressor = null;
		private string pendingLine = null;
		private bool streamUntilClosed = false;
		private int transferMode = 1;

		// 
		// Constructors
		//
		public FileTransferServer(ObjectPairBase a, object b) : base(b) {
			owner = a;
			d(true);
			Lr(65536);
		}

		public void PrepareTransfer() {
			A(owner.F());
			if (owner.T()) {
				i(((ChannelBase) owner).GetCultureName());
			}
			K(owner.J());
			if (!BufferUtil.IsEmpty(owner.md)) {
				SetLocalHost(owner.ja());
			}
			SetWaiting(false);
			awaiting = true;
			DisconnectAndClear(true, false);
		}

		public override void SetListening(bool b) {
			A(owner.F());
			if (owner.T()) {
				i(((ChannelBase) owner).GetCultureName());
			}
			K(owner.J());
			SetLocalHost(owner.ja());
			SetWaiting(false);
			if (b) {
				awaiting = true;
			}
			base.SetListening(b);
		}
			
		public void ClearAwaiting() {
			awaiting = false;
		}

		public override void SetConnectionLimit(int b) {
			base.SetConnectionLimit(b);
		}

		// 
		// Properties
		//
		public void SetInputStream(StreamBuffer v) {
			inputStream = v;
		}

		public void SetOutputStream(StreamBuffer v) {
			outputStream = v;
		}

		public void SetTransferredBytes(long j) {
			transferredBytes = j;
		}

		public override void ForwardError(Exception e) {
			if (e != null) {
				owner.ReportError(e);
			}
		}

		public int GetTransferState() {
			return transferState;
		}

		/// <summary>
		/// States 1 to 3 carry binary data with no line ending, and states 4 to 6 carry
		/// CRLF-terminated text. Any other value is stored without changing channel settings.
		/// </summary>
		public void SetTransferState(int v) {
			transferState = v;
			switch (v) {
				case 1:
				case 2:
				case 3:
					d(false);
					SetLineEnd(ChannelState.EmptyBytes);
					break;
				case 4:
				case 5:
				case 6:
					SetLineEnd(ChannelState.CrLf);
					d(true);
					break;
			}
		}

		public void ConfigureCompression(bool k, int a) {
			if (k) {
				compressor = new Compressor();
				// Maps a level from 0 to 9 onto 0 to 6, truncating: 9 gives 6 and 5 gives 3.
				compressor.SetCompressionLevel((int) (a / 9d * 6d));
				d(false);
				SetLineEnd(ChannelState.EmptyBytes);
				pendingLine = null;
			}
			else if (compressor != null) {
				compressor.FinishStreams();
				compressor = null;
			}
		}
			
		public bool GetStreamUntilClosed() {
			return streamUntilClosed;
		}

		public void SetStreamUntilClosed(bool v) {
			streamUntilClosed = v;
		}

		public int GetTransferMode() {
			return transferMode;
		}

		public void SetTransferMode(int v) {
			transferMode = v;
		}

		/// <summary>
		/// With compression, decoded text can stop mid-line. A last piece not followed by CRLF is
		/// held in pendingLine and prefixed to the first piece of the next chunk. If "AB\r\nCD"
		/// yields pieces AB and CD, AB is dispatched and CD is held; a following "EF\r\n" then
		/// dispatches CDEF. Without compression, the whole text goes to the owner at once.
		/// </summary>
		private void DispatchLines(byte[] b, int v) {
			string text = owner.headerCodec.DecodeBytes(b);
			if (compressor != null) {
				string[] lines = BufferUtil.G(text, "\r\n");
				for (int n = 0; n < lines.Length; n++) {
					if (n == lines.Length - 1 && !text.EndsWith("\r\n")) {
						pendingLine = (n == 0 && pendingLine != null ? pendingLine : "") + lines[n];
					}
					else {
						if (n == 0 && pendingLine != null) {
							lines[n] = pendingLine + lines[n];
							pendingLine = null;
						}
						owner.F(lines[n], v);
					}
				}
			}
			else {
				owner.F(text, v);
			}
		}

		/// <summary>
		/// A new connection is accepted only while none is connected.
		/// </summary>
		protected internal override bool HasFreeConnectionSlot() {
			return !IsConnected();
		}

		/// <summary>
		/// Records the peer address and port, closes any previous connection, then adopts the new
		/// socket. The address recorded is owner.Ja() instead of the real one when the peer equals
		/// owner.JF(), differs from owner.Ja(), and owner.T() holds.
		/// </summary>
		protected internal override bool AcceptConnection(Socket a) {
			string remoteAddress = RuntimeHelper.GetRemoteAddress(a);
			if (remoteAddress.Equals(owner.JF()) && !remoteAddress.Equals(owner.Ja()) && owner.T()) {
				LP(owner.Ja());
			}
			else {
				LP(remoteAddress);
			}
			LQ(RuntimeHelper.GetRemotePort(a));
			Close(false);
			LC(a);
			DisconnectAndClear(true, false);
			return true;
		}

		/// <summary>
		/// Only state 2 sends from inputStream. Every other state marks the transfer as started and
		/// waits for HandleData to receive.
		/// </summary>
		public override void SendLocalFile(int v, string str) {
			// Blocks until ClearAwaiting is called or the connection drops.
			while (awaiting && IsConnected()) {
				WaitStep();
			}
			if (!IsConnected()) {
				if (v != 0) {
					transferState = 0;
				}
			}
			else if (GetSslStartMode() == 2 && completionState == 0) {
				completionState = 2;
				Lf(0);
			}
			else if (owner != null) {
				switch (transferState) {
					case 2:
						try {
							owner.OnStartTransfer(0);
							byte[] buff = new byte[Np() == 0 ? 65536 : Np()];
							int bytes_read = 0;
							// limiter is a deadline transferMode seconds ahead, moved forward
							// after every chunk sent.
							DateValue limiter = new DateValue().AddSeconds(transferMode);
							bool flag;
							while (true) {
								while ((bytes_read = inputStream.Read(buff, 0, buff.Length)) > 0) {
									if (!IsConnected()) {
										break;
									}
									if (compressor != null) {
										byte[] packed = compressor.Compress(buff, 0, bytes_read);
										SendRange(packed, 0, packed.Length, 3);
									}
									else {
										SendRange(buff, 0, bytes_read, 3);
									}
									transferredBytes += bytes_read;
									owner.OnTransfer(0, streamUntilClosed ? -1 : transferredBytes, ChannelState.EmptyBytes);
									limiter = new DateValue().AddSeconds(transferMode);
								}
								// With streamUntilClosed set, an empty read does not end the send.
								// The loop keeps polling until transferMode seconds pass with no
								// data; with the default of 1, it stops one second after the last
								// chunk.
								flag = streamUntilClosed && bytes_read <= 0 && limiter.CompareTo2(DateValue.Now()) > 0;
								if (flag) {
									owner.WaitStep();
								}
								if (!flag) {
									break;
								}
							}
						}
						catch (IOException ex) {
							string msg = "Could not read LocalFile: " + CodedException.GetMessage(ex);
							owner.ReportError(new CodedException(303, msg));
						}
						catch (Exception) {
						}
						finally {
							// Runs after success and failure alike, so the owner always receives
							// OnEndTransfer(0) and the connection is dropped. Exceptions other
							// than IOException produce no report.
							owner.OnEndTransfer(0);
							DisconnectAndClear(false, false);
						}
						break;
					default:
						owner.OnStartTransfer(1);
						SetWaiting(true);
						break;
				}
			}
		}

		public override void HandleClosed(int v, string str) {
			// State 2 is skipped because the finally block in SendLocalFile already raises the end
			// event for sends.
			if (transferState != 2) {
				owner.OnEndTransfer(1);
			}
			if (compressor != null) {
				compressor.FinishStreams();
				compressor = null;
			}
			transferState = 0;
		}

		/// <summary>
		/// Data is decompressed before it is counted, so transferredBytes holds uncompressed sizes.
		/// State 3 writes to outputStream, state 1 passes bytes to the owner, states 4 to 6 go
		/// through DispatchLines, and any other state only counts.
		/// </summary>
		public override void HandleData(byte[] b, bool v) {
			if (compressor != null) {
				b = compressor.Decompress(b, 0, b.Length);
			}
			transferredBytes += b.Length;
			switch (transferState) {
				case 3:
					try {
						outputStream.WriteRange(b, 0, b.Length);
						owner.OnTransfer(1, transferredBytes, ChannelState.EmptyBytes);
					}
					catch (IOException ex) {
						string msg = "Can't write to LocalFile: " + CodedException.GetMessage(ex);
						throw new CodedException(304, msg);
					}
					break;
				case 1:
					owner.OnTransfer(1, transferredBytes, b);
					break;
				case 4:
				case 5:
				case 6:
					DispatchLines(b, transferState);
					break;
			}
		}

		public override void FireError(int a, string b) {
			owner.FireError(a, "[DI] " + b);
		}

		public override void NotifyProgress(int b) {
			owner.OnDataDelivered(b);
			base.NotifyProgress(b);
		}
		public override void FireSSLStatus(string a) {
			owner.FireSSLStatus("[DI] " + a);
		}
	}
}
