/*
 * Runs a TCP listener on its own thread for channel classes, which decide through
 * HasFreeConnectionSlot and AcceptConnection what happens to each accepted socket. SetListening
 * resolves the bind address, creates and configures the server socket, and binds it, optionally
 * walking port ranges. It then starts AcceptLoop and waits for it to set IsListening. Close stops
 * the loop by clearing IsListening and closing the socket. IsListening, serverSocket and
 * ListenerThread are shared between threads and are mostly accessed under the SyncObject monitor.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using tSYS=System;
using PaymentGateway;

namespace PaymentGateway {
	internal abstract class ListenerBase : ChannelBase {
		protected internal abstract bool HasFreeConnectionSlot();
		protected internal abstract bool AcceptConnection(Socket c);
		public Thread ListenerThread = null;
		private Socket serverSocket = null;
		protected internal bool ExclusiveBinding = true;
		protected internal int Backlog = 0;
		protected internal bool IsListening = false;
		protected internal bool UseDefaultAddress = false;
		protected internal bool AllowFallbackAddress = false;
		private string portRanges = "";
		private int currentPort = -1;
		private bool useBackgroundThread = false;
		internal ListenerBase(object b, object c) : base(b, c) {}
		internal ListenerBase(object b) : this(null, b) {}

		/// <summary>
		/// Handles the named settings BindExclusively, ServerSocketHandle (query only) and
		/// UseBackgroundThread. A query returns the value as text, a set returns an empty string,
		/// and any other name is passed to the base class.
		/// </summary>
		protected internal override string ResolveField(IParameterSource a) {
			if (a.HasName("BindExclusively")) {
				if (a.IsQuery()) {
					return "" + GetExclusiveBinding();
				}
				else {
					SetExclusiveBinding(a.GetBool());
					return "";
				}
			}
			if (a.HasName("ServerSocketHandle") && a.IsQuery()) {
				return serverSocket != null && serverSocket.Handle != IntPtr.Zero ? serverSocket.Handle.ToString() : "";
			}
			if (a.HasName("UseBackgroundThread")) {
				if (a.IsQuery()) {
					return "" + useBackgroundThread;
				}
				else {
					useBackgroundThread = a.GetBool();
					return "";
				}
			}
			else {
				return base.ResolveField(a);
			}
		}

		// 
		// Property Overrides
		//
		public override void SetLocalPort(int b) {
			try {
				Monitor.Enter(((ChannelState) this).SyncObject);
				// Refused while listening with code 106; SetLocalHost refuses the same way with
				// code 107.
				if (IsListening) {
					throw new CodedException(106, "Cannot change LocalPort when Listening is true.");
				}
				base.SetLocalPort(b);
			}
			finally {
				Monitor.Exit(((ChannelState) this).SyncObject);
			}
		}

		public override void SetLocalHost(string b) {
			try {
				Monitor.Enter(((ChannelState) this).SyncObject);
				if (IsListening) {
					throw new CodedException(107, "Cannot change LocalHost when Listening is true.");
				}
				this.md = b;
				ml.SY(BufferUtil.NullToEmpty(b));
			}
			finally {
				Monitor.Exit(((ChannelState) this).SyncObject);
			}
		}

		public override int GetLocalPort() {
			try {
				Monitor.Enter(((ChannelState) this).SyncObject);
				// While listening, reports the port actually bound, which can differ from the
				// configured one when that was 0 or came from a port range.
				return IsListening ? RuntimeHelper.GetLocalPort(serverSocket) : base.GetLocalPort();
			}
			finally {
				Monitor.Exit(((ChannelState) this).SyncObject);
			}
		}

		public override string GetLocalHost() {
			try {
				Monitor.Enter(((ChannelState) this).SyncObject);
				// Tries the bound address first, then the configured host, then the machine host
				// name when UseDefaultAddress is set, and finally an empty string.
				if (IsListening) {
					return RuntimeHelper.GetLocalAddress(serverSocket);
				}
				else if (this.md != null && this.md.Length > 0) {
					return this.md;
				}
				else if (UseDefaultAddress) {
					return GetDefaultHost();
				}
				return "";
			}
			finally {
				Monitor.Exit(((ChannelState) this).SyncObject);
			}
		}

		protected internal virtual String GetDefaultHost() {
			return RuntimeHelper.GetHostName();
		}

		// 
		// Properties
		//
		public void SetExclusiveBinding(bool b) {
			ExclusiveBinding = b;
		}

		public bool GetExclusiveBinding() {
			return ExclusiveBinding;
		}

		public string GetPortRanges() {
			return portRanges;
		}

		public void SetPortRanges(string b) {
			// Resetting to -1 makes the next SetListening start from the first port of the new
			// ranges.
			currentPort = -1;
			portRanges = b == null ? "" : b;
		}

		// 
		// Instance Methods
		//
		public virtual void SetListening(bool b) {
			if (b) {
				if (IsListening) {
					Stop();
				}
				ResolveSslStartMode();
				if (sslEnabled && GetSslStartMode() == 1 && GetSslCertificate() == null) {
					string s = "A valid certificate is required before the server can be activated.";
					throw new CodedException(282, s);
				}

				IPAddress ip = null;
				string localHost = GetLocalHost();
				int port = GetLocalPort();
				Exception createError = null;
				try {
					// Defaults to IPv6Any when x() is true and Any otherwise. A named host
					// replaces this with its first resolved address of the matching family
					// (InterNetworkV6 or InterNetwork), or with the last listed address if none
					// matches.
					ip = this.x() ? IPAddress.IPv6Any : IPAddress.Any;
					if (localHost.Length > 0) {
						IPHostEntry host = Dns.GetHostByName(localHost);
						if (host.AddressList.Length > 0) {
							for (int k = 0; k < host.AddressList.Length; k++) {
								ip = host.AddressList[k];
								if (host.AddressList[k].AddressFamily == (this.x() ? AddressFamily.InterNetworkV6 : AddressFamily.InterNetwork)) {
									break;
								}
							}
						}
					}
					serverSocket = new Socket(ip.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
				}
				catch (Exception e) {
					serverSocket = null;
					createError = e;
				}
				try {
					// This second attempt happens only when creation failed, no local host was
					// given, and AllowFallbackAddress is set.
					if (serverSocket == null && (localHost == null || localHost.Length == 0) && AllowFallbackAddress) {
						ip = HostResolver.GetLocalAddress();
						serverSocket = new Socket(ip.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
					}
				}
				catch (Exception e) {
					serverSocket = null;
					createError = e;
				}
				if (serverSocket == null) {
					string message = "Could not create server socket";
					if (createError != null) {
						message += ": " + CodedException.GetMessage(createError);
					}
					else {
						message += ".";
					}
					throw new CodedException(createError is SocketException ? ((SocketException) createError).ErrorCode : 0, message);
				}
				try {
					// ExclusiveAddressUse is not set when the Mono.Runtime type exists, that is,
					// when running on Mono.
					if (Type.GetType("Mono.Runtime", false) == null) {
						serverSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ExclusiveAddressUse, ExclusiveBinding ? 1 : 0);
					}
					// Sets ReuseAddress to the inverse of ExclusiveBinding, writing only when the
					// two differ. With ExclusiveBinding true and reuse at 1, the test is true and
					// reuse becomes 0; with reuse already 0, nothing is written.
					if (!((int) serverSocket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress) == 1) != ExclusiveBinding) {
						serverSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, ExclusiveBinding ? 0 : 1);
					}
				}
				catch (Exception e) {
					serverSocket = null;
					string message = "Could not configure server socket: " + CodedException.GetMessage(e);
					throw new CodedException(e is SocketException ? ((SocketException) e).ErrorCode : 0, message);
				}
				// bring ephemeral port assignments into range rather than letting os choose when port is 0
				if (portRanges != null && portRanges.Length > 0) {
					// currentPort persists across calls, so a restart reuses the last bound port
					// rather than the first port in the range.
					if (currentPort == -1) {
						currentPort = NextPortInRange(portRanges, currentPort);
					}
					port = currentPort;
				}
				// try all ports in range until bound successfully
				while (true) {
					try {
						serverSocket.Bind(new IPEndPoint(ip, port));
						// A Backlog of 0 means 50. When a bind fails and port ranges are set, the
						// error is fired and the next port is tried. Once the ranges are
						// exhausted, or when none are set, the socket is dropped and the error is
						// thrown.
						serverSocket.Listen(Backlog == 0 ? 50 : Backlog);
						currentPort = port;
						break;
					}
					catch (Exception e) {
						int code = CodedException.GetErrorCode(e);
						string message = "Could not bind server socket: " + CodedException.GetMessage(e);
						if (portRanges != null && portRanges.Length > 0 && (currentPort = NextPortInRange(portRanges, currentPort)) != -1) {
							port = currentPort;
							FireError(code, message);
							continue;
						}
						serverSocket = null;
						throw new CodedException(code, message);
					}
				}

				try {
					// IsBackground follows UseBackgroundThread, and the caller waits until
					// AcceptLoop sets IsListening. A CodedException during startup stops the
					// listener before it is rethrown.
					ListenerThread = new Thread(new ThreadStart(AcceptLoop));
					ListenerThread.IsBackground = useBackgroundThread;
					ListenerThread.Start();
					while (!IsListening) {
						WaitStep();
					}
				}
				catch (CodedException e) {
					Stop();
					throw e;
				}
			}
			else {
				if (IsListening) {
					Stop();
				}
			}
		}

		/// <summary>
		/// Returns the next port after c from a comma-separated list of single ports and low-high
		/// ranges, or -1 when none remains. For "5000-5002,6000", the steps from -1 are 5000, 5001,
		/// 5002, 6000 and then -1. Entries that fail to parse are skipped.
		/// </summary>
		private static int NextPortInRange(string b, int c) {
			string[] strings = BufferUtil.Split(b, ",", true);
			for (int k = 0; k < strings.Length; k++) {
				if (strings[k].Length == 0) {
					continue;
				}
				string[] range = BufferUtil.Split(strings[k], "-", true);
				int low = 0;
				int high = 0;
				try {
					if (range.Length > 0) {
						low = int.Parse(range[0]);
						if (low > c) {
							return low;
						}
					}
					if (range.Length > 1) {
						high = int.Parse(range[1]);
						if (c < high) {
							return c + 1;
						}
					}
					else if (low == c) {
						continue;
					}
				}
				catch (Exception) {
				}
			}
			return -1;
		}

		protected internal void Stop() {
			Close(true);
		}

		protected internal virtual void Close(bool b) {
			try {
				Monitor.Enter(((ChannelState) this).SyncObject);
				if (!(IsListening || ListenerThread != null)) {
					return;
				}
				IsListening = false;
				// Errors from shutdown are ignored. Closing the socket makes a blocked Accept in
				// AcceptLoop throw, which lets that loop reach its IsListening check.
				if (serverSocket != null) {
					try {
						serverSocket.Shutdown(SocketShutdown.Receive);
					}
					catch (Exception) {
					}
					try {
						serverSocket.Close();
					}
					catch (IOException) {}
				}
				RuntimeHelper.PulseAll(((ChannelState) this).SyncObject);
				if (b) {
					// With b true, the caller waits until AcceptLoop has exited and cleared
					// ListenerThread.
					while (ListenerThread != null) {
						WaitStep();
					}
				}
			}
			finally {
				Monitor.Exit(((ChannelState) this).SyncObject);
			}
		}

		protected internal virtual void AcceptLoop() {
			IsListening = true;
			while (true) {
				lock (((ChannelState) this).SyncObject) {
					if (!IsListening) {
						break;
					}
				}
				try {
					// Accept blocks until a client arrives. Socket and IO errors, including the
					// one caused by Close, only end the current pass before IsListening is checked
					// again; other errors are fired.
					Socket client = serverSocket.Accept();
					lock (((ChannelState) this).SyncObject) {
						// Checked under the monitor, so the slot test and AcceptConnection see the
						// same connection state. A refused client is shut down and closed after a
						// FireError notice.
						if (!HasFreeConnectionSlot()) {
							FireError(0, "Out of connection slots.");
							try {
								client.Shutdown(SocketShutdown.Both);
							}
							catch (Exception) {
							}
							try {
								client.Close();
							}
							catch (Exception) {
							}
						}
						else {
							bool b;
							try {
								b = AcceptConnection(client);
							}
							catch (Exception ex) {
								// A throwing AcceptConnection gets the client closed, a Listening
								// error fired, and the exception forwarded, and the loop then
								// continues.
								try {
									client.Shutdown(SocketShutdown.Both);
								}
								catch (Exception) {
								}
								try {
									client.Close();
								}
								catch (Exception) {
								}
								string message = "Listening error: " + CodedException.GetMessage(ex);
								FireError(0, message);
								ForwardError(ex);
								continue;
							}
							if (!b) {
								try {
									client.Shutdown(SocketShutdown.Both);
								}
								catch (Exception) {
								}
								try {
									client.Close();
								}
								catch (Exception) {
								}
							}
						}
					}
				}
				catch (SocketException) {}
				catch (IOException) {}
				catch (Exception ex) {
					FireError(0, CodedException.GetMessage(ex));
				}
			}
			// On exit the socket is dropped and waiters are pulsed. ListenerThread is cleared
			// last, which lets a waiting Close(true) return.
			lock (((ChannelState) this).SyncObject) {
				serverSocket = null;
				RuntimeHelper.PulseAll(((ChannelState) this).SyncObject);
			}
			ListenerThread = null;
		}
	}
}
