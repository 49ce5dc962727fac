/*
 * Declares the managed view of a COM USB I/O object and routes its connection-point events to .NET
 * delegates. A caller builds _IUSBIOInterfaceEvents_EventProvider around the COM object. Each add_
 * method locks the provider, finds the connection point on first use, and Advises a fresh
 * _IUSBIOInterfaceEvents_SinkHelper that carries one delegate and the cookie Advise returns. The
 * COM source then calls the sink's methods, which forward to whichever delegate is set. Each
 * remove_ method Unadvises the first sink whose delegate equals the one given, and releases the
 * connection point once the last sink is gone.
 */
namespace USBIOCOMLib {
	using System;
	using System.Runtime.InteropServices;
	/// <summary>
	/// Event sink handed to IConnectionPoint.Advise. The provider creates one instance per
	/// subscribed handler, so at most one of its delegate fields is set, and the other callbacks on
	/// that instance do nothing.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class _IUSBIOInterfaceEvents_SinkHelper : USBIOCOMLib._IUSBIOInterfaceEvents {
		/// <summary>
		/// Each delegate field stays null until the provider's matching add_ method assigns it,
		/// which happens only after Advise has succeeded.
		/// </summary>
		public _IUSBIOInterfaceEvents_ReadCompleteEventHandler m_ReadCompleteDelegate;
		public _IUSBIOInterfaceEvents_WriteCompleteEventHandler m_WriteCompleteDelegate;
		public _IUSBIOInterfaceEvents_WriteStatusAvailableEventHandler m_WriteStatusAvailableDelegate;
		public _IUSBIOInterfaceEvents_PnPAddNotificationEventHandler m_PnPAddNotificationDelegate;
		public _IUSBIOInterfaceEvents_PnPRemoveNotificationEventHandler m_PnPRemoveNotificationDelegate;
		/// <summary>
		/// Cookie returned by Advise; the remove_ methods pass it to Unadvise to end exactly this
		/// sink's subscription.
		/// </summary>
		public int m_dwCookie;
		/// <summary>
		/// Called by the COM source. The null check drops the event when this sink was made for a
		/// different event, or when the event arrives after Advise but before the delegate is
		/// stored.
		/// </summary>
		public void ReadComplete(System.Object obj) {
			if ((m_ReadCompleteDelegate != null)) {
				m_ReadCompleteDelegate(obj);
			}
		}
		/// <summary>
		/// Forwards the event object unchanged and takes no lock, so the handler runs on whatever
		/// thread the COM source calls this method on.
		/// </summary>
		public void WriteComplete(System.Object obj) {
			if ((m_WriteCompleteDelegate != null)) {
				m_WriteCompleteDelegate(obj);
			}
		}
		public void WriteStatusAvailable(System.Object obj) {
			if ((m_WriteStatusAvailableDelegate != null)) {
				m_WriteStatusAvailableDelegate(obj);
			}
		}
		public void PnPAddNotification(System.Object obj) {
			if ((m_PnPAddNotificationDelegate != null)) {
				m_PnPAddNotificationDelegate(obj);
			}
		}
		public void PnPRemoveNotification(System.Object obj) {
			if ((m_PnPRemoveNotificationDelegate != null)) {
				m_PnPRemoveNotificationDelegate(obj);
			}
		}
		/// <summary>
		/// Internal, so sinks are created only inside this assembly, by the add_ methods, which
		/// fill in the cookie and one delegate after construction.
		/// </summary>
		internal _IUSBIOInterfaceEvents_SinkHelper() {
			m_dwCookie = 0;
			m_ReadCompleteDelegate = null;
			m_WriteCompleteDelegate = null;
			m_WriteStatusAvailableDelegate = null;
			m_PnPAddNotificationDelegate = null;
			m_PnPRemoveNotificationDelegate = null;
		}
	}
	internal sealed partial class _IUSBIOInterfaceEvents_EventProvider : USBIOCOMLib._IUSBIOInterfaceEvents_Event, System.IDisposable {
		/// <summary>
		/// COM object given to the constructor and kept for the provider's lifetime, so Init can
		/// look up the connection point again after the last handler has been removed.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Sinks currently advised, in subscription order. The list is null before the first add
		/// and again after the last remove.
		/// </summary>
		private System.Collections.ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Connection point found by Init; a null value is also the signal that Init must run
		/// before the next Advise.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
		/// <summary>
		/// Looks up the connection point whose identifier is built from the 16-byte array, then
		/// starts an empty sink list. If FindConnectionPoint throws, neither field is assigned, and
		/// the exception reaches the add_ caller after its finally block releases the lock.
		/// </summary>
		private void Init() {
			System.Runtime.InteropServices.ComTypes.IConnectionPoint tempConnectionPoint = null;
			System.Guid tmpGuid = new System.Guid(new System.Byte[] {
										63,
										164,
										67,
										0,
										212,
										207,
										129,
										71,
										137,
										73,
										4,
										237,
										219,
										211,
										225,
										145});
			m_ConnectionPointContainer.FindConnectionPoint(ref tmpGuid, out tempConnectionPoint);
			m_ConnectionPoint = tempConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}
		/// <summary>
		/// Subscribes one handler by advising a new sink. The lock on this instance is shared by
		/// every add_ and remove_ method, so the list and the connection point always change
		/// together. Adding the same delegate twice advises two sinks, and the handler then runs
		/// twice per event.
		/// </summary>
		public void add_ReadComplete(USBIOCOMLib._IUSBIOInterfaceEvents_ReadCompleteEventHandler New) {
			USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
			int tempInt;
			System.Threading.Monitor.Enter(this);
			try {
				if ((this.m_ConnectionPoint == null)) {
					this.Init();
				}
				helper = new USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper();
				tempInt = 0;
				// Advise runs before the helper joins the list, so if it throws, the list is
				// unchanged and the finally block still releases the lock.
				this.m_ConnectionPoint.Advise(helper, out tempInt);
				helper.m_dwCookie = tempInt;
				helper.m_ReadCompleteDelegate = New;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally {
				System.Threading.Monitor.Exit(this);
			}
		}
		/// <summary>
		/// Delegate.Equals matches by target and method, so a different delegate instance that
		/// wraps the same method also matches. Only the first matching sink is removed. Passing a
		/// delegate that was never added, or calling this when no sinks exist, changes nothing.
		/// </summary>
		public void remove_ReadComplete(USBIOCOMLib._IUSBIOInterfaceEvents_ReadCompleteEventHandler Old) {
			checked {
				int count;
				int index;
				USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
				System.Threading.Monitor.Enter(this);
				try {
					if ((m_aEventSinkHelpers != null)) {
						count = this.m_aEventSinkHelpers.Count;
						for (index = 0; (index < count); index++) {
							helper = ((USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
							if (((helper.m_ReadCompleteDelegate != null) 
										&& (helper.m_ReadCompleteDelegate.Equals(Old) != false))) {
								this.m_aEventSinkHelpers.RemoveAt(index);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								// count was read before RemoveAt, so a value of 1 means the list
								// is now empty. Example: with two handlers added, the first
								// removal sees count 2 and keeps the connection point. The second
								// removal sees count 1, releases the connection point and nulls
								// both fields, so the next add_ runs Init again.
								if ((count <= 1)) {
									System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								// Stops after one match. The loop bound count is not updated by
								// RemoveAt, so continuing would index past the shortened list.
								break;
							}
						}
					}
				}
				finally {
					System.Threading.Monitor.Exit(this);
				}
			}
		}
		/// <summary>
		/// Same subscription steps as add_ReadComplete, but the handler goes only into the sink's
		/// WriteComplete slot.
		/// </summary>
		public void add_WriteComplete(USBIOCOMLib._IUSBIOInterfaceEvents_WriteCompleteEventHandler New) {
			USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
			int tempInt;
			System.Threading.Monitor.Enter(this);
			try {
				if ((this.m_ConnectionPoint == null)) {
					this.Init();
				}
				helper = new USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper();
				tempInt = 0;
				this.m_ConnectionPoint.Advise(helper, out tempInt);
				helper.m_dwCookie = tempInt;
				helper.m_WriteCompleteDelegate = New;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally {
				System.Threading.Monitor.Exit(this);
			}
		}
		/// <summary>
		/// Same matching and release rules as remove_ReadComplete, applied to sinks whose
		/// WriteComplete delegate is set.
		/// </summary>
		public void remove_WriteComplete(USBIOCOMLib._IUSBIOInterfaceEvents_WriteCompleteEventHandler Old) {
			checked {
				int count;
				int index;
				USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
				System.Threading.Monitor.Enter(this);
				try {
					if ((m_aEventSinkHelpers != null)) {
						count = this.m_aEventSinkHelpers.Count;
						for (index = 0; (index < count); index++) {
							helper = ((USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
							if (((helper.m_WriteCompleteDelegate != null) 
										&& (helper.m_WriteCompleteDelegate.Equals(Old) != false))) {
								this.m_aEventSinkHelpers.RemoveAt(index);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if ((count <= 1)) {
									System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
						}
					}
				}
				finally {
					System.Threading.Monitor.Exit(this);
				}
			}
		}
		/// <summary>
		/// Same subscription steps as add_ReadComplete, storing the handler in the
		/// WriteStatusAvailable slot.
		/// </summary>
		public void add_WriteStatusAvailable(USBIOCOMLib._IUSBIOInterfaceEvents_WriteStatusAvailableEventHandler New) {
			USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
			int tempInt;
			System.Threading.Monitor.Enter(this);
			try {
				if ((this.m_ConnectionPoint == null)) {
					this.Init();
				}
				helper = new USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper();
				tempInt = 0;
				this.m_ConnectionPoint.Advise(helper, out tempInt);
				helper.m_dwCookie = tempInt;
				helper.m_WriteStatusAvailableDelegate = New;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally {
				System.Threading.Monitor.Exit(this);
			}
		}
		/// <summary>
		/// Same matching and release rules as remove_ReadComplete, checked against the
		/// WriteStatusAvailable delegate of each sink.
		/// </summary>
		public void remove_WriteStatusAvailable(USBIOCOMLib._IUSBIOInterfaceEvents_WriteStatusAvailableEventHandler Old) {
			checked {
				int count;
				int index;
				USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
				System.Threading.Monitor.Enter(this);
				try {
					if ((m_aEventSinkHelpers != null)) {
						count = this.m_aEventSinkHelpers.Count;
						for (index = 0; (index < count); index++) {
							helper = ((USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
							if (((helper.m_WriteStatusAvailableDelegate != null) 
										&& (helper.m_WriteStatusAvailableDelegate.Equals(Old) != false))) {
								this.m_aEventSinkHelpers.RemoveAt(index);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if ((count <= 1)) {
									System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
						}
					}
				}
				finally {
					System.Threading.Monitor.Exit(this);
				}
			}
		}
		/// <summary>
		/// Same subscription steps as add_ReadComplete, storing the handler in the
		/// PnPAddNotification slot.
		/// </summary>
		public void add_PnPAddNotification(USBIOCOMLib._IUSBIOInterfaceEvents_PnPAddNotificationEventHandler New) {
			USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
			int tempInt;
			System.Threading.Monitor.Enter(this);
			try {
				if ((this.m_ConnectionPoint == null)) {
					this.Init();
				}
				helper = new USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper();
				tempInt = 0;
				this.m_ConnectionPoint.Advise(helper, out tempInt);
				helper.m_dwCookie = tempInt;
				helper.m_PnPAddNotificationDelegate = New;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally {
				System.Threading.Monitor.Exit(this);
			}
		}
		/// <summary>
		/// Same matching and release rules as remove_ReadComplete, checked against the
		/// PnPAddNotification delegate.
		/// </summary>
		public void remove_PnPAddNotification(USBIOCOMLib._IUSBIOInterfaceEvents_PnPAddNotificationEventHandler Old) {
			checked {
				int count;
				int index;
				USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
				System.Threading.Monitor.Enter(this);
				try {
					if ((m_aEventSinkHelpers != null)) {
						count = this.m_aEventSinkHelpers.Count;
						for (index = 0; (index < count); index++) {
							helper = ((USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
							if (((helper.m_PnPAddNotificationDelegate != null) 
										&& (helper.m_PnPAddNotificationDelegate.Equals(Old) != false))) {
								this.m_aEventSinkHelpers.RemoveAt(index);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if ((count <= 1)) {
									System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
						}
					}
				}
				finally {
					System.Threading.Monitor.Exit(this);
				}
			}
		}
		/// <summary>
		/// Same subscription steps as add_ReadComplete, storing the handler in the
		/// PnPRemoveNotification slot.
		/// </summary>
		public void add_PnPRemoveNotification(USBIOCOMLib._IUSBIOInterfaceEvents_PnPRemoveNotificationEventHandler New) {
			USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
			int tempInt;
			System.Threading.Monitor.Enter(this);
			try {
				if ((this.m_ConnectionPoint == null)) {
					this.Init();
				}
				helper = new USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper();
				tempInt = 0;
				this.m_ConnectionPoint.Advise(helper, out tempInt);
				helper.m_dwCookie = tempInt;
				helper.m_PnPRemoveNotificationDelegate = New;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally {
				System.Threading.Monitor.Exit(this);
			}
		}
		/// <summary>
		/// Same matching and release rules as remove_ReadComplete, checked against the
		/// PnPRemoveNotification delegate.
		/// </summary>
		public void remove_PnPRemoveNotification(USBIOCOMLib._IUSBIOInterfaceEvents_PnPRemoveNotificationEventHandler Old) {
			checked {
				int count;
				int index;
				USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper helper;
				System.Threading.Monitor.Enter(this);
				try {
					if ((m_aEventSinkHelpers != null)) {
						count = this.m_aEventSinkHelpers.Count;
						for (index = 0; (index < count); index++) {
							helper = ((USBIOCOMLib._IUSBIOInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
							if (((helper.m_PnPRemoveNotificationDelegate != null) 
										&& (helper.m_PnPRemoveNotificationDelegate.Equals(Old) != false))) {
								this.m_aEventSinkHelpers.RemoveAt(index);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if ((count <= 1)) {
									System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
						}
					}
				}
				finally {
					System.Threading.Monitor.Exit(this);
				}
			}
		}
		/// <summary>
		/// The cast queries the COM object for IConnectionPointContainer and throws
		/// InvalidCastException if the object lacks that interface. No connection is made until the
		/// first add_ call.
		/// </summary>
		public _IUSBIOInterfaceEvents_EventProvider(System.Object pObj) {
			this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(pObj));
		}
		/// <summary>
		/// Invokes Finalize through reflection. Because this is a virtual call, it dispatches to
		/// the most derived override on this instance. SuppressFinalize then stops the runtime from
		/// finalizing the object again.
		/// </summary>
		public void Dispose() {
			typeof(System.Object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
			System.GC.SuppressFinalize(this);
		}
	}
	/// <summary>
	/// Early-bound COM view of the device object. Each DispId must match the COM type's dispatch
	/// ID, and IDs absent here cannot be called through this interface. Apart from failed HRESULTs,
	/// which interop raises as exceptions, methods report results through the out Status value.
	/// </summary>
	[Guid("004938FE-790A-476E-BA6D-20BE61EFE5BC")]
	[TypeLibType(4160)]
	[ComImport()]
	public interface IUSBIOInterface {
		/// <summary>
		/// The driver interface GUID is passed as a BStr string, not as a System.Guid, and the
		/// number of devices found comes back through NumberOfDevices.
		/// </summary>
		[DispId(1)]
		void EnumerateDevices([In(), MarshalAs(UnmanagedType.BStr)] System.String GUIDDriverInterface, out System.Int32 NumberOfDevices);
		[DispId(2)]
		void OpenDevice([In()] System.Int32 DeviceNumber, out System.Int32 Status);
		[DispId(3)]
		void CloseDevice();
		[DispId(5)]
		void GetDriverInfo(out System.Int32 APIVersion, out System.Int32 DriverVersion, out System.Int32 DriverBuildNumber, out System.Int32 Flags, out System.Int32 Status);
		/// <summary>
		/// Buffers are passed as System.Array by reference, marshaled as a SAFEARRAY, with DescSize
		/// passed in and out. The callee can therefore replace the array and report the size it
		/// filled.
		/// </summary>
		[DispId(12)]
		void GetDescriptor([In(), Out()] ref System.Array Descriptor, [In(), Out()] ref System.Int32 DescSize, [In()] System.Int32 Recipient, [In()] System.Int32 DescriptorType, [In()] System.Int32 DescriptorIndex, [In()] System.Int32 LanguageId, out System.Int32 Status);
		[DispId(13)]
		void GetDeviceDescriptor([In(), Out()] ref System.Array DeviceDescriptor, [In(), Out()] ref System.Int32 DescSize, out System.Int32 Status);
		[DispId(14)]
		void GetConfigurationDescriptor([In(), Out()] ref System.Array ConfigDescriptor, [In(), Out()] ref System.Int32 DescSize, [In()] System.Byte Index, out System.Int32 Status);
		[DispId(15)]
		void GetStringDescriptor([In(), Out()] ref System.Array StringDescriptor, [In(), Out()] ref System.Int32 DescSize, [In()] System.Byte Index, [In()] System.Int32 LanguageId, out System.Int32 Status);
		[DispId(16)]
		void SetDescriptor([In(), Out()] ref System.Array Descriptor, [In()] System.Int32 Recipient, [In()] System.Int32 DescriptorType, [In()] System.Int32 DescriptorIndex, [In()] System.Int32 LanguageId, out System.Int32 Status);
		[DispId(17)]
		void AddInterface([In()] System.Int32 InterfaceIndex, [In()] System.Int32 AlternateSettingIndex, [In()] System.Int32 MaximumTransferSize, out System.Int32 Status);
		[DispId(18)]
		void DeleteInterfaces();
		[DispId(19)]
		void SetConfiguration([In()] System.Int32 ConfigurationIndex, out System.Int32 Status);
		[DispId(20)]
		void GetConfiguration(out System.Byte ConfigurationValue, out System.Int32 Status);
		[DispId(21)]
		void UnconfigureDevice(out System.Int32 Status);
		[DispId(22)]
		void SetInterface([In()] System.Int32 InterfaceIndex, [In()] System.Int32 AlternateSettingIndex, [In()] System.Int32 MaximumTransferSize, out System.Int32 Status);
		[DispId(23)]
		void GetInterface(out System.Byte AlternateSetting, [In()] System.Int32 InterfaceIndex, out System.Int32 Status);
		/// <summary>
		/// Unlike ClassOrVendorOutRequest below, ByteCount is by reference here, so a count goes in
		/// and a count comes back. The request fields are passed as separate Int32 values.
		/// </summary>
		[DispId(24)]
		void ClassOrVendorInRequest([In(), Out()] ref System.Array Buffer, [In(), Out()] ref System.Int32 ByteCount, [In()] System.Int32 Flags, [In()] System.Int32 Type, [In()] System.Int32 Recipient, [In()] System.Int32 RequestTypeReservedBits, [In()] System.Int32 Request, [In()] System.Int32 Value, [In()] System.Int32 Index, out System.Int32 Status);
		[DispId(25)]
		void ClassOrVendorOutRequest([In(), Out()] ref System.Array Buffer, [In()] System.Int32 Flags, [In()] System.Int32 Type, [In()] System.Int32 Recipient, [In()] System.Int32 RequestTypeReservedBits, [In()] System.Int32 Request, [In()] System.Int32 Value, [In()] System.Int32 Index, out System.Int32 Status);
		[DispId(26)]
		void SetFeature([In()] System.Int32 Recipient, [In()] System.Int32 FeatureSelector, [In()] System.Int32 Index, out System.Int32 Status);
		[DispId(27)]
		void ClearFeature([In()] System.Int32 Recipient, [In()] System.Int32 FeatureSelector, [In()] System.Int32 Index, out System.Int32 Status);
		[DispId(28)]
		void GetDevicePowerState(out System.Int32 DevicePowerState, out System.Int32 Status);
		[DispId(29)]
		void SetDevicePowerState([In()] System.Int32 DevicePowerState, out System.Int32 Status);
		[DispId(30)]
		void ResetDevice(out System.Int32 Status);
		[DispId(31)]
		void CyclePort(out System.Int32 Status);
		[DispId(32)]
		void GetStatus(out System.Int32 StatusValue, [In()] System.Int32 Recipient, [In()] System.Int32 Index, out System.Int32 Status);
		[DispId(33)]
		void GetCurrentFrameNumber(out System.Int32 FrameNumber, out System.Int32 Status);
		/// <summary>
		/// Returns, as a BStr marshaled to String, the text for a Status value produced by the
		/// other methods here.
		/// </summary>
		[DispId(34)]
		[return: MarshalAs(UnmanagedType.BStr)]
		System.String ErrorText([In()] System.Int32 Status);
		[DispId(35)]
		void Bind([In()] System.Byte EndpointAddress, out System.Int32 Status);
		[DispId(36)]
		void Unbind(out System.Int32 Status);
		[DispId(37)]
		void StartReading([In()] System.Int32 SizeOfBuffer_IsoFramesInBuffer, [In()] System.Int32 NumberOfBuffers, [In()] System.Int32 MaxErrorCount, out System.Int32 Status);
		[DispId(38)]
		void ReadData([In(), Out()] ref System.Array Buffer, out System.Int32 ByteCount, out System.Int32 Status);
		[DispId(39)]
		void ReadIsoData([In(), Out()] ref System.Array Buffer, out System.Int32 ByteCount, [In(), Out()] ref System.Array SubBufferLength_ErrorCode, out System.Int32 Status);
		[DispId(40)]
		void StopReading();
		[DispId(41)]
		void StartWriting([In()] System.Int32 SizeOfBuffer_IsoFramesInBuffer, [In()] System.Int32 NumberOfBuffers, [In()] System.Int32 MaxErrorCount, [In()] System.Int32 WriteStatus, out System.Int32 Status);
		/// <summary>
		/// UserId goes in with each write, and GetWriteStatus and GetIsoWriteStatus hand a UserId
		/// back together with their Status.
		/// </summary>
		[DispId(42)]
		void WriteData([In(), Out()] ref System.Array Buffer, [In()] System.Int32 UserId, out System.Int32 Status);
		[DispId(43)]
		void GetWriteStatus(out System.Int32 UserId, out System.Int32 Status);
		[DispId(44)]
		void WriteIsoData([In(), Out()] ref System.Array Buffer, [In(), Out()] ref System.Array SubBufferLength, [In()] System.Int32 UserId, out System.Int32 Status);
		[DispId(45)]
		void GetIsoWriteStatus(out System.Int32 UserId, [In(), Out()] ref System.Array StatusArray, out System.Int32 FrameCount, out System.Int32 Status);
		[DispId(46)]
		void StopWriting();
		[DispId(47)]
		void ResetPipe(out System.Int32 Status);
		[DispId(48)]
		void AbortPipe(out System.Int32 Status);
		/// <summary>
		/// Takes the GUID as a BStr string, like EnumerateDevices; DisablePnPNotification takes the
		/// same form.
		/// </summary>
		[DispId(52)]
		void EnablePnPNotification([In(), MarshalAs(UnmanagedType.BStr)] System.String Guid, out System.Int32 Status);
		[DispId(53)]
		void DisablePnPNotification([In(), MarshalAs(UnmanagedType.BStr)] System.String Guid, out System.Int32 Status);
		[DispId(54)]
		void GetBandwidthInfo(out System.Int32 TotalBandwidth, out System.Int32 ConsumedBandwidth, out System.Int32 Status);
		[DispId(56)]
		void SetupPipeStatistics([In()] System.Int32 AveragingInterval, out System.Int32 Status);
		/// <summary>
		/// The transferred byte count is split across two Int32 out values, BytesTransferred_L and
		/// BytesTransferred_H.
		/// </summary>
		[DispId(57)]
		void QueryPipeStatistics(out System.Int32 ActualAveragingInterval, out System.Int32 AverageRate, out System.Int32 BytesTransferred_L, out System.Int32 BytesTransferred_H, out System.Int32 RequestsSucceeded, out System.Int32 RequestsFailed, [In()] System.Int32 Flags, out System.Int32 Status);
		[DispId(58)]
		void AcquireDevice(out System.Int32 Status);
		[DispId(59)]
		void ReleaseDevice(out System.Int32 Status);
	}
	
	/// <summary>
	/// The values are the USB descriptor type codes; USB_HID_DescriptorType is 33, which is 0x21.
	/// Cast a value to Int32 to pass it as the DescriptorType argument of GetDescriptor or
	/// SetDescriptor.
	/// </summary>
	public enum USBIOCOM_DESCRIPTOR_TYPE {
		USB_DeviceDescriptorType = 1,
		USB_ConfigurationDescriptorType = 2,
		USB_StringDescriptorType = 3,
		USB_InterfaceDescriptorType = 4,
		USB_EndpointDescriptorType = 5,
		USB_HID_DescriptorType = 33,
	}
}
