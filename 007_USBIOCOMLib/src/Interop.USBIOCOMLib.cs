/*
 * Gives managed code typed access to a COM automation object for USB device I/O. It has three
 * parts: enums of named int constants, a dispatch-only event interface with its delegate types,
 * and a COM-imported class whose bodiless extern methods the runtime forwards to the COM object by
 * DispId. Every parameter of the class's methods is an int, byte, string or System.Array, so enum
 * members must be cast to int before they are passed. Most methods put their outcome in a trailing
 * out int Status, which can be cast to USBIOCOM_ERR_CODES or turned into text with ErrorText.
 * Events come back through _IUSBIOInterfaceEvents, which the class names as its source interface,
 * and each event carries a single IDispatch object.
 */
namespace USBIOCOMLib {
    /// <summary>
    /// Each member is its own bit (1, 2, 4), so options combine with |; for example
    /// RESET_DEVICE_ON_CLOSE | ENABLE_REMOTE_WAKEUP is 5. The type has no [Flags] attribute, so
    /// ToString on 5 yields "5" rather than member names, and the value 0 has no member.
    /// </summary>
    public enum USBIOCOM_DEVICE_OPTION_FLAGS : int {
        USBIOCOM_RESET_DEVICE_ON_CLOSE = 1,
        USBIOCOM_UNCONFIGURE_ON_CLOSE = 2,
        USBIOCOM_ENABLE_REMOTE_WAKEUP = 4,
    }
    /// <summary>
    /// Values run 0 through 3 with no gaps, so default(USBIOCOM_DEVICE_POWER_STATE) is D0. Any
    /// other int still casts without error but matches no member, so check Enum.IsDefined before
    /// trusting a cast from a raw out value.
    /// </summary>
    public enum USBIOCOM_DEVICE_POWER_STATE : int {
        USBIOCOM_DevicePowerStateD0 = 0,
        USBIOCOM_DevicePowerStateD1 = 1,
        USBIOCOM_DevicePowerStateD2 = 2,
        USBIOCOM_DevicePowerStateD3 = 3,
    }

    /// <summary>
    /// USBIO_ERR_SUCCESS is the only member at zero or above; every other member is negative. A raw
    /// Status casts directly: (USBIOCOM_ERR_CODES)(-536866804) is USBIO_ERR_TIMEOUT. An unlisted
    /// value also casts without error, but ToString prints it as digits.
    /// </summary>
    public enum USBIOCOM_ERR_CODES : int {
        USBIO_ERR_SUCCESS = 0,
        USBIO_ERR_CRC = -536870911,
        USBIO_ERR_BTSTUFF = -536870910,
        USBIO_ERR_DATA_TOGGLE_MISMATCH = -536870909,
        USBIO_ERR_STALL_PID = -536870908,
        USBIO_ERR_DEV_NOT_RESPONDING = -536870907,
        USBIO_ERR_PID_CHECK_FAILURE = -536870906,
        USBIO_ERR_UNEXPECTED_PID = -536870905,
        USBIO_ERR_DATA_OVERRUN = -536870904,
        USBIO_ERR_DATA_UNDERRUN = -536870903,
        USBIO_ERR_RESERVED1 = -536870902,
        USBIO_ERR_RESERVED2 = -536870901,
        USBIO_ERR_BUFFER_OVERRUN = -536870900,
        USBIO_ERR_BUFFER_UNDERRUN = -536870899,
        USBIO_ERR_NOT_ACCESSED = -536870897,
        USBIO_ERR_FIFO = -536870896,
        USBIO_ERR_XACT_ERROR = -536870895,
        USBIO_ERR_BABBLE_DETECTED = -536870894,
        USBIO_ERR_DATA_BUFFER_ERROR = -536870893,
        USBIO_ERR_ENDPOINT_HALTED = -536870864,
        USBIO_ERR_NO_MEMORY = -536870656,
        USBIO_ERR_INVALID_URB_FUNCTION = -536870400,
        USBIO_ERR_INVALID_PARAMETER = -536870144,
        USBIO_ERR_ERROR_BUSY = -536869888,
        USBIO_ERR_REQUEST_FAILED = -536869632,
        USBIO_ERR_INVALID_PIPE_HANDLE = -536869376,
        USBIO_ERR_NO_BANDWIDTH = -536869120,
        USBIO_ERR_INTERNAL_HC_ERROR = -536868864,
        USBIO_ERR_ERROR_SHORT_TRANSFER = -536868608,
        USBIO_ERR_BAD_START_FRAME = -536868352,
        USBIO_ERR_ISOCH_REQUEST_FAILED = -536868096,
        USBIO_ERR_FRAME_CONTROL_OWNED = -536867840,
        USBIO_ERR_FRAME_CONTROL_NOT_OWNED = -536867584,
        USBIO_ERR_NOT_SUPPORTED = -536867328,
        USBIO_ERR_INVALID_CONFIGURATION_DESCRIPTOR = -536867072,
        USBIO_ERR_INSUFFICIENT_RESOURCES = -402649088,
        USBIO_ERR_SET_CONFIG_FAILED = -536862720,
        USBIO_ERR_USBD_BUFFER_TOO_SMALL = -536858624,
        USBIO_ERR_USBD_INTERFACE_NOT_FOUND = -536854528,
        USBIO_ERR_INVALID_PIPE_FLAGS = -536850432,
        USBIO_ERR_USBD_TIMEOUT = -536846336,
        USBIO_ERR_DEVICE_GONE = -536842240,
        USBIO_ERR_STATUS_NOT_MAPPED = -536838144,
        USBIO_ERR_CANCELED = -536805376,
        USBIO_ERR_ISO_NOT_ACCESSED_BY_HW = -536739840,
        USBIO_ERR_ISO_TD_ERROR = -536674304,
        USBIO_ERR_ISO_NA_LATE_USBPORT = -536608768,
        USBIO_ERR_ISO_NOT_ACCESSED_LATE = -536543232,
        /// <summary>
        /// Members are not in numeric order; USBIO_ERR_FAILED at -536866816 follows codes near
        /// -536543232. Match on values, never on member position. A new member must not reuse an
        /// existing value, or ToString and switch labels could not tell the two apart.
        /// </summary>
        USBIO_ERR_FAILED = -536866816,
        USBIO_ERR_INVALID_INBUFFER = -536866815,
        USBIO_ERR_INVALID_OUTBUFFER = -536866814,
        USBIO_ERR_OUT_OF_MEMORY = -536866813,
        USBIO_ERR_PENDING_REQUESTS = -536866812,
        USBIO_ERR_ALREADY_CONFIGURED = -536866811,
        USBIO_ERR_NOT_CONFIGURED = -536866810,
        USBIO_ERR_OPEN_PIPES = -536866809,
        USBIO_ERR_ALREADY_BOUND = -536866808,
        USBIO_ERR_NOT_BOUND = -536866807,
        USBIO_ERR_DEVICE_NOT_PRESENT = -536866806,
        USBIO_ERR_CONTROL_NOT_SUPPORTED = -536866805,
        USBIO_ERR_TIMEOUT = -536866804,
        USBIO_ERR_INVALID_RECIPIENT = -536866803,
        USBIO_ERR_INVALID_TYPE = -536866802,
        USBIO_ERR_INVALID_IOCTL = -536866801,
        USBIO_ERR_INVALID_DIRECTION = -536866800,
        USBIO_ERR_TOO_MUCH_ISO_PACKETS = -536866799,
        USBIO_ERR_POOL_EMPTY = -536866798,
        USBIO_ERR_PIPE_NOT_FOUND = -536866797,
        USBIO_ERR_INVALID_ISO_PACKET = -536866796,
        USBIO_ERR_OUT_OF_ADDRESS_SPACE = -536866795,
        USBIO_ERR_INTERFACE_NOT_FOUND = -536866794,
        USBIO_ERR_INVALID_DEVICE_STATE = -536866793,
        USBIO_ERR_INVALID_PARAM = -536866792,
        USBIO_ERR_DEMO_EXPIRED = -536866791,
        USBIO_ERR_INVALID_POWER_STATE = -536866790,
        USBIO_ERR_POWER_DOWN = -536866789,
        USBIO_ERR_VERSION_MISMATCH = -536866788,
        USBIO_ERR_SET_CONFIGURATION_FAILED = -536866787,
        USBIO_ERR_ADDITIONAL_EVENT_SIGNALLED = -536866786,
        USBIO_ERR_INVALID_PROCESS = -536866785,
        USBIO_ERR_DEVICE_ACQUIRED = -536866784,
        USBIO_ERR_DEVICE_OPENED = -536866783,
        USBIO_ERR_VID_RESTRICTION = -536866688,
        USBIO_ERR_ISO_RESTRICTION = -536866687,
        USBIO_ERR_BULK_RESTRICTION = -536866686,
        USBIO_ERR_EP0_RESTRICTION = -536866685,
        USBIO_ERR_PIPE_RESTRICTION = -536866684,
        USBIO_ERR_PIPE_SIZE_RESTRICTION = -536866683,
        USBIO_ERR_CONTROL_RESTRICTION = -536866682,
        USBIO_ERR_INTERRUPT_RESTRICTION = -536866681,
        USBIO_ERR_DEVICE_NOT_FOUND = -536866560,
        USBIO_ERR_DEVICE_NOT_OPEN = -536866558,
        USBIO_ERR_NO_SUCH_DEVICE_INSTANCE = -536866556,
        USBIO_ERR_INVALID_FUNCTION_PARAM = -536866555,
        USBIO_ERR_LOAD_SETUP_API_FAILED = -536866554,
        USBIO_ERR_DEVICE_ALREADY_OPENED = -536866553,
        USBIO_ERR_NOT_ENUMERATED = -536829951,
        USBIO_ERR_TOO_MANY_INTERFACES = -536829950,
        USBIO_ERR_NO_INTERFACE = -536829949,
        USBIO_ERR_START_THREAD_FAILED = -536829948,
        USBIO_ERR_NO_DATA = -536829947,
        USBIO_ERR_BUFFER_TOO_SMALL = -536829946,
        USBIO_ERR_THREAD_IS_RUNNING = -536829945,
        USBIO_ERR_INVALID_PIPE_TYPE = -536829944,
        USBIO_ERR_NO_BUFFER = -536829943,
        USBIO_ERR_BUFFER_TOO_LARGE = -536829942,
        USBIO_ERR_WRITE_NOT_STARTED = -536829941,
        USBIO_ERR_READ_NOT_STARTED = -536829940,
        USBIO_ERR_INVALID_ISO_BUFFER = -536829939,
        USBIO_ERR_STATUS_ARRAY_TOO_SMALL = -536829938,
        USBIO_ERR_INVALID_ARRAY = -536829937,
        USBIO_ERR_DEVICE_ALREADY_OPEN = -536829936,
        USBIO_ERR_ALREADY_CALLED = -536829935,
    }
    /// <summary>
    /// These are single-bit masks, 0x010, 0x020 and 0x100. Test an int such as GetDriverInfo's
    /// Flags with (flags &amp; (int)member) != 0. For flags 0x120 that test finds DEMO_VERSION and
    /// LIGHT_VERSION set and CHECKED_BUILD clear.
    /// </summary>
    public enum USBIOCOM_INFO_FLAGS : int {
        USBIOCOM_INFOFLAG_CHECKED_BUILD = 0x010,

        USBIOCOM_INFOFLAG_DEMO_VERSION = 0x020,
        USBIOCOM_INFOFLAG_LIGHT_VERSION = 0x100,
    }
    /// <summary>
    /// The one member is the single bit 0x010000 (65536), which combines with other bits by |. No
    /// member is 0, so default(USBIOCOM_PIPE_OPTION_FLAGS) has no name.
    /// </summary>
    public enum USBIOCOM_PIPE_OPTION_FLAGS : int {
        USBIOCOM_SHORT_TRANSFER_OK = 0x010000,
    }
    /// <summary>
    /// Values run 0 through 3 with no gaps. default(USBIOCOM_PIPE_TYPE) is
    /// USBIOCOM_PipeTypeControl, so an unset field reads as control rather than as an unknown type.
    /// </summary>
    public enum USBIOCOM_PIPE_TYPE : int {
        USBIOCOM_PipeTypeControl = 0,
        USBIOCOM_PipeTypeIsochronous = 1,
        USBIOCOM_PipeTypeBulk = 2,
        USBIOCOM_PipeTypeInterrupt = 3,
    }
    /// <summary>
    /// Three single bits that combine with |; for example (int)(RESET_BYTES_TRANSFERRED |
    /// RESET_REQUESTS_FAILED) is 5, which fits the plain int Flags of QueryPipeStatistics.
    /// </summary>
    public enum USBIOCOM_QUERY_PIPE_STATISTICS_FLAGS : int {
        USBIOCOM_QPS_FLAG_RESET_BYTES_TRANSFERRED = 0x01,
        USBIOCOM_QPS_FLAG_RESET_REQUESTS_SUCCEEDED = 0x02,
        USBIOCOM_QPS_FLAG_RESET_REQUESTS_FAILED = 0x04,
        /// <summary>
        /// Built as the OR of the three bits above, 1 | 2 | 4 = 7, so it follows them if one is
        /// renumbered. (flags &amp; 7) == 7 checks that all three are set, while (flags &amp; 7) !=
        /// 0 checks for any of them.
        /// </summary>
        USBIOCOM_QPS_FLAG_RESET_ALL_COUNTERS = (USBIOCOM_QPS_FLAG_RESET_BYTES_TRANSFERRED | USBIOCOM_QPS_FLAG_RESET_REQUESTS_SUCCEEDED | USBIOCOM_QPS_FLAG_RESET_REQUESTS_FAILED),
    }
    /// <summary>
    /// Values run 0 through 3. The Recipient parameters of GetDescriptor, SetDescriptor, both class
    /// or vendor requests, SetFeature, ClearFeature and GetStatus are plain ints, so cast a member
    /// to int before passing it.
    /// </summary>
    public enum USBIOCOM_REQUEST_RECIPIENT : int {
        USBIOCOM_RecipientDevice = 0,
        USBIOCOM_RecipientInterface = 1,
        USBIOCOM_RecipientEndpoint = 2,
        USBIOCOM_RecipientOther = 3,
    }

    /// <summary>
    /// Only 1 and 2 are named. default(USBIOCOM_REQUEST_TYPE) is 0 and matches no member, so an
    /// uninitialized field of this type becomes an unnamed value when it is cast to int for a Type
    /// argument.
    /// </summary>
    public enum USBIOCOM_REQUEST_TYPE : int {
        USBIOCOM_RequestTypeClass = 1,
        USBIOCOM_RequestTypeVendor = 2,
    }
    /// <summary>
    /// InterfaceType 2 is ComInterfaceType.InterfaceIsIDispatch and TypeLibType 4096 is
    /// TypeLibTypeFlags.FDispatchable, so the COM object calls a sink of this interface through
    /// IDispatch. The DispId on each method, not its name or declaration order, selects the call,
    /// and renumbering one breaks delivery of that event.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.InterfaceType(((short) (2)))]
    [System.Runtime.InteropServices.TypeLibType(((short) (4096)))]
    [System.Runtime.InteropServices.Guid("0043A43F-CFD4-4781-8949-04EDDBD3E191")]
    public interface _IUSBIOInterfaceEvents {

        /// <summary>
        /// Because of the IDispatch marshaling, the argument arrives as a late-bound COM object
        /// typed as object. A handler that needs its members must cast it or use dynamic.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ReadComplete([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj) ;

        /// <summary>
        /// DispId 2 has the same single-object shape as ReadComplete, so handlers for both can
        /// share one method signature.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void WriteComplete([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj) ;

        /// <summary>
        /// DispId 3. Each number here is explicit, so inserting a new method above this one does
        /// not shift it.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void WriteStatusAvailable([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj) ;

        /// <summary>
        /// DispId 4. Beyond the one IDispatch object, it carries no typed payload.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void PnPAddNotification([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj) ;

        /// <summary>
        /// DispId 5 is the highest number in this interface; any added event needs a distinct
        /// DispId of its own.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void PnPRemoveNotification([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj) ;
    }

    /// <summary>
    /// These delegates let managed code subscribe to the events, and ComVisible(false) keeps them
    /// out of anything exported to COM. Each one repeats, IDispatch marshaling included, the
    /// parameter of the event method whose name follows its prefix, so a matching handler takes
    /// exactly one object.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IUSBIOInterfaceEvents_ReadCompleteEventHandler([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj);

    /// <summary>
    /// This has the same shape as the read-complete delegate but is a distinct type. A method group
    /// converts to either, but an instance of one cannot be assigned to a variable of the other.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IUSBIOInterfaceEvents_WriteCompleteEventHandler([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj);

    /// <summary>
    /// Like its neighbours, this delegate's parameter is marshaled as IDispatch. A handler declared
    /// with a different parameter type will not bind to it.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IUSBIOInterfaceEvents_PnPAddNotificationEventHandler([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj);

    /// <summary>
    /// This mirrors PnPRemoveNotification on the event interface, whose DispId is 5; renaming the
    /// delegate alone does not change which event it pairs with.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _IUSBIOInterfaceEvents_PnPRemoveNotificationEventHandler([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object Obj);
    /// <summary>
    /// TypeLibType 2 is TypeLibTypeFlags.FCanCreate, so new USBIOInterfaceClass() asks the runtime
    /// to create the COM object registered under this Guid. ClassInterface 0 is
    /// ClassInterfaceType.None, so no class interface is generated. The ComSourceInterfaces string
    /// lists source interfaces separated by NUL characters and ends with two NULs; here it names
    /// only _IUSBIOInterfaceEvents.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibType(((short) (2)))]
    [System.Runtime.InteropServices.Guid("0049A098-6A08-4EEE-B32D-CA0D19BBF24E")]
    [System.Runtime.InteropServices.ClassInterface(((short) (0)))]
    [System.Runtime.InteropServices.ComSourceInterfaces("USBIOCOMLib._IUSBIOInterfaceEvents\0\0")]
    public class USBIOInterfaceClass : IUSBIOInterface, USBIOInterface, _IUSBIOInterfaceEvents_Event {

        /// <summary>
        /// Every member below is extern with InternalCall and has no body, so the runtime forwards
        /// each call to the COM object by its DispId. A failing HRESULT from the call itself
        /// surfaces as an exception. This method returns no Status, so its result is read from
        /// NumberOfDevices, and the string crosses as a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void EnumerateDevices(
                        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] [System.Runtime.InteropServices.In()] string GUIDDriverInterface, 
                        out int NumberOfDevices) ;

        /// <summary>
        /// Status is written on return even when the open fails, so read it before touching any
        /// later device call; DeviceNumber is a plain int with no range check in managed code.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void OpenDevice(
                        [System.Runtime.InteropServices.In()] int DeviceNumber, 
                        out int Status) ;

        /// <summary>
        /// This takes no arguments and reports no Status, so from managed code a close can be seen
        /// to fail only through an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void CloseDevice() ;

        /// <summary>
        /// All five values are out parameters, assigned on return. Flags can be masked with
        /// USBIOCOM_INFO_FLAGS members cast to int, as shown on that enum.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetDriverInfo(
                        out int APIVersion, 
                        out int DriverVersion, 
                        out int DriverBuildNumber, 
                        out int Flags, 
                        out int Status) ;

        /// <summary>
        /// Descriptor and DescSize are both in and out, so the call may replace the array reference
        /// and the size. Read both after the call instead of reusing the values passed in.
        /// Recipient takes a cast USBIOCOM_REQUEST_RECIPIENT.
        /// </summary>
        [System.Runtime.InteropServices.DispId(12)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetDescriptor(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Descriptor, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref int DescSize, 
                        [System.Runtime.InteropServices.In()] int Recipient, 
                        [System.Runtime.InteropServices.In()] int DescriptorType, 
                        [System.Runtime.InteropServices.In()] int DescriptorIndex, 
                        [System.Runtime.InteropServices.In()] int LanguageId, 
                        out int Status) ;

        /// <summary>
        /// This follows the same in/out pattern for the array and size as GetDescriptor, with no
        /// recipient, type or index arguments.
        /// </summary>
        [System.Runtime.InteropServices.DispId(13)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetDeviceDescriptor(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array DeviceDescriptor, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref int DescSize, 
                        out int Status) ;

        /// <summary>
        /// Index is a byte, so a configuration index above 255 needs an explicit cast that silently
        /// truncates, for example (byte)256 is 0.
        /// </summary>
        [System.Runtime.InteropServices.DispId(14)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetConfigurationDescriptor(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array ConfigDescriptor, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref int DescSize, 
                        [System.Runtime.InteropServices.In()] byte Index, 
                        out int Status) ;

        /// <summary>
        /// Index is a byte here too, while LanguageId is a full int. The two are not
        /// interchangeable despite both being numeric.
        /// </summary>
        [System.Runtime.InteropServices.DispId(15)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetStringDescriptor(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array StringDescriptor, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref int DescSize, 
                        [System.Runtime.InteropServices.In()] byte Index, 
                        [System.Runtime.InteropServices.In()] int LanguageId, 
                        out int Status) ;

        /// <summary>
        /// Descriptor is passed by reference although it is the data being sent, so the variable
        /// may hold a different array after the call. There is no size argument, so the array's own
        /// length is all that crosses.
        /// </summary>
        [System.Runtime.InteropServices.DispId(16)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void SetDescriptor(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Descriptor, 
                        [System.Runtime.InteropServices.In()] int Recipient, 
                        [System.Runtime.InteropServices.In()] int DescriptorType, 
                        [System.Runtime.InteropServices.In()] int DescriptorIndex, 
                        [System.Runtime.InteropServices.In()] int LanguageId, 
                        out int Status) ;

        /// <summary>
        /// All three int inputs share one type, so swapping InterfaceIndex and
        /// AlternateSettingIndex compiles without complaint. Named arguments guard against that.
        /// </summary>
        [System.Runtime.InteropServices.DispId(17)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void AddInterface(
                        [System.Runtime.InteropServices.In()] int InterfaceIndex, 
                        [System.Runtime.InteropServices.In()] int AlternateSettingIndex, 
                        [System.Runtime.InteropServices.In()] int MaximumTransferSize, 
                        out int Status) ;

        /// <summary>
        /// This reports no Status and takes no arguments, like CloseDevice.
        /// </summary>
        [System.Runtime.InteropServices.DispId(18)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void DeleteInterfaces() ;

        /// <summary>
        /// ConfigurationIndex is an int here, while GetConfiguration hands back a byte, so compare
        /// the two only after widening the byte.
        /// </summary>
        [System.Runtime.InteropServices.DispId(19)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void SetConfiguration(
                        [System.Runtime.InteropServices.In()] int ConfigurationIndex, 
                        out int Status) ;

        /// <summary>
        /// The byte out value is set on return. Check Status before using it, because the marshaler
        /// assigns it whether or not the request succeeded.
        /// </summary>
        [System.Runtime.InteropServices.DispId(20)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetConfiguration(
                        out byte ConfigurationValue, 
                        out int Status) ;

        /// <summary>
        /// Status is the only out value; cast it to USBIOCOM_ERR_CODES to read the outcome.
        /// </summary>
        [System.Runtime.InteropServices.DispId(21)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void UnconfigureDevice(
                        out int Status) ;

        /// <summary>
        /// This has the same three int inputs in the same order as AddInterface, with the same risk
        /// of silent argument swaps.
        /// </summary>
        [System.Runtime.InteropServices.DispId(22)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void SetInterface(
                        [System.Runtime.InteropServices.In()] int InterfaceIndex, 
                        [System.Runtime.InteropServices.In()] int AlternateSettingIndex, 
                        [System.Runtime.InteropServices.In()] int MaximumTransferSize, 
                        out int Status) ;

        /// <summary>
        /// The out value AlternateSetting comes before the in value InterfaceIndex, unlike most
        /// members, so positional calls must follow this order.
        /// </summary>
        [System.Runtime.InteropServices.DispId(23)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetInterface(
                        out byte AlternateSetting, 
                        [System.Runtime.InteropServices.In()] int InterfaceIndex, 
                        out int Status) ;

        /// <summary>
        /// This takes ten parameters, seven of them plain ints in a row, so named arguments are the
        /// safe way to call it. Type takes a cast USBIOCOM_REQUEST_TYPE and Recipient a cast
        /// USBIOCOM_REQUEST_RECIPIENT. Buffer and ByteCount both come back, so read ByteCount after
        /// the call.
        /// </summary>
        [System.Runtime.InteropServices.DispId(24)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ClassOrVendorInRequest(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Buffer, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref int ByteCount, 
                        [System.Runtime.InteropServices.In()] int Flags, 
                        [System.Runtime.InteropServices.In()] int Type, 
                        [System.Runtime.InteropServices.In()] int Recipient, 
                        [System.Runtime.InteropServices.In()] int RequestTypeReservedBits, 
                        [System.Runtime.InteropServices.In()] int Request, 
                        [System.Runtime.InteropServices.In()] int Value, 
                        [System.Runtime.InteropServices.In()] int Index, 
                        out int Status) ;

        /// <summary>
        /// Unlike the in request there is no ByteCount, so only the array's own length describes
        /// the data. Buffer is still passed by reference and may be replaced.
        /// </summary>
        [System.Runtime.InteropServices.DispId(25)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ClassOrVendorOutRequest(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Buffer, 
                        [System.Runtime.InteropServices.In()] int Flags, 
                        [System.Runtime.InteropServices.In()] int Type, 
                        [System.Runtime.InteropServices.In()] int Recipient, 
                        [System.Runtime.InteropServices.In()] int RequestTypeReservedBits, 
                        [System.Runtime.InteropServices.In()] int Request, 
                        [System.Runtime.InteropServices.In()] int Value, 
                        [System.Runtime.InteropServices.In()] int Index, 
                        out int Status) ;

        /// <summary>
        /// This has a signature identical to ClearFeature, so calling the wrong one compiles; only
        /// the DispId, 26 here, separates them at run time.
        /// </summary>
        [System.Runtime.InteropServices.DispId(26)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void SetFeature(
                        [System.Runtime.InteropServices.In()] int Recipient, 
                        [System.Runtime.InteropServices.In()] int FeatureSelector, 
                        [System.Runtime.InteropServices.In()] int Index, 
                        out int Status) ;

        /// <summary>
        /// DispId 27 has the same parameter list as SetFeature.
        /// </summary>
        [System.Runtime.InteropServices.DispId(27)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ClearFeature(
                        [System.Runtime.InteropServices.In()] int Recipient, 
                        [System.Runtime.InteropServices.In()] int FeatureSelector, 
                        [System.Runtime.InteropServices.In()] int Index, 
                        out int Status) ;

        /// <summary>
        /// DevicePowerState comes back as a raw int. Cast it to USBIOCOM_DEVICE_POWER_STATE and
        /// check that it is defined, since only 0 through 3 have names.
        /// </summary>
        [System.Runtime.InteropServices.DispId(28)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetDevicePowerState(
                        out int DevicePowerState, 
                        out int Status) ;

        /// <summary>
        /// This takes a plain int, for example
        /// (int)USBIOCOM_DEVICE_POWER_STATE.USBIOCOM_DevicePowerStateD3, which is 3.
        /// </summary>
        [System.Runtime.InteropServices.DispId(29)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void SetDevicePowerState(
                        [System.Runtime.InteropServices.In()] int DevicePowerState, 
                        out int Status) ;

        /// <summary>
        /// The outcome comes back only through Status; cast it to USBIOCOM_ERR_CODES.
        /// </summary>
        [System.Runtime.InteropServices.DispId(30)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ResetDevice(
                        out int Status) ;

        /// <summary>
        /// This has the same shape as ResetDevice. Only DispId 31 distinguishes it on the wire.
        /// </summary>
        [System.Runtime.InteropServices.DispId(31)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void CyclePort(
                        out int Status) ;

        /// <summary>
        /// StatusValue and the trailing Status are two separate outputs. StatusValue is the value
        /// being queried, while Status follows the same call-result pattern as every other member.
        /// </summary>
        [System.Runtime.InteropServices.DispId(32)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetStatus(
                        out int StatusValue, 
                        [System.Runtime.InteropServices.In()] int Recipient, 
                        [System.Runtime.InteropServices.In()] int Index, 
                        out int Status) ;

        /// <summary>
        /// FrameNumber is a signed int. A value that reaches int.MaxValue would read back as
        /// negative.
        /// </summary>
        [System.Runtime.InteropServices.DispId(33)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetCurrentFrameNumber(
                        out int FrameNumber, 
                        out int Status) ;

        /// <summary>
        /// This is the only member that returns a value instead of void. The BSTR result becomes a
        /// managed string, and it takes a Status code such as those returned by the other members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(34)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern  string ErrorText(
                        [System.Runtime.InteropServices.In()] int Status) ;

        /// <summary>
        /// EndpointAddress is a byte, so values are limited to 0 through 255. Passing an int needs
        /// an explicit cast, which truncates larger values.
        /// </summary>
        [System.Runtime.InteropServices.DispId(35)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void Bind(
                        [System.Runtime.InteropServices.In()] byte EndpointAddress, 
                        out int Status) ;

        /// <summary>
        /// Status is the only output; cast it to USBIOCOM_ERR_CODES.
        /// </summary>
        [System.Runtime.InteropServices.DispId(36)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void Unbind(
                        out int Status) ;

        /// <summary>
        /// The first parameter's name is used as it stands. All three inputs are ints of one type,
        /// so named arguments prevent swaps.
        /// </summary>
        [System.Runtime.InteropServices.DispId(37)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void StartReading(
                        [System.Runtime.InteropServices.In()] int SizeOfBuffer_IsoFramesInBuffer, 
                        [System.Runtime.InteropServices.In()] int NumberOfBuffers, 
                        [System.Runtime.InteropServices.In()] int MaxErrorCount, 
                        out int Status) ;

        /// <summary>
        /// Buffer goes in and may come back replaced. ByteCount is out only, so it reports the
        /// amount returned rather than echoing an input.
        /// </summary>
        [System.Runtime.InteropServices.DispId(38)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ReadData(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Buffer, 
                        out int ByteCount, 
                        out int Status) ;

        /// <summary>
        /// Two arrays are passed by reference here, and either may be replaced on return. ByteCount
        /// is out only, as in ReadData.
        /// </summary>
        [System.Runtime.InteropServices.DispId(39)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ReadIsoData(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Buffer, 
                        out int ByteCount, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array SubBufferLength_ErrorCode, 
                        out int Status) ;

        /// <summary>
        /// No Status is returned, so from managed code a failure shows only as an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispId(40)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void StopReading() ;

        /// <summary>
        /// This takes one more int input than StartReading, WriteStatus, placed before the out
        /// Status. A call written by copying StartReading's arguments will not compile until that
        /// argument is supplied.
        /// </summary>
        [System.Runtime.InteropServices.DispId(41)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void StartWriting(
                        [System.Runtime.InteropServices.In()] int SizeOfBuffer_IsoFramesInBuffer, 
                        [System.Runtime.InteropServices.In()] int NumberOfBuffers, 
                        [System.Runtime.InteropServices.In()] int MaxErrorCount, 
                        [System.Runtime.InteropServices.In()] int WriteStatus, 
                        out int Status) ;

        /// <summary>
        /// UserId is an int input. GetWriteStatus and GetIsoWriteStatus each hand back an int out
        /// value of the same name.
        /// </summary>
        [System.Runtime.InteropServices.DispId(42)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void WriteData(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Buffer, 
                        [System.Runtime.InteropServices.In()] int UserId, 
                        out int Status) ;

        /// <summary>
        /// Both values are out only and are assigned on return.
        /// </summary>
        [System.Runtime.InteropServices.DispId(43)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetWriteStatus(
                        out int UserId, 
                        out int Status) ;

        /// <summary>
        /// Both arrays travel by reference and may be replaced. UserId is an int input here as in
        /// WriteData.
        /// </summary>
        [System.Runtime.InteropServices.DispId(44)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void WriteIsoData(
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array Buffer, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array SubBufferLength, 
                        [System.Runtime.InteropServices.In()] int UserId, 
                        out int Status) ;

        /// <summary>
        /// StatusArray is in/out while FrameCount is out only, so size the array before the call
        /// and read FrameCount afterwards.
        /// </summary>
        [System.Runtime.InteropServices.DispId(45)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetIsoWriteStatus(
                        out int UserId, 
                        [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out()] ref System.Array StatusArray, 
                        out int FrameCount, 
                        out int Status) ;

        /// <summary>
        /// This has no Status and no arguments, like StopReading.
        /// </summary>
        [System.Runtime.InteropServices.DispId(46)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void StopWriting() ;

        /// <summary>
        /// The outcome comes back only through Status.
        /// </summary>
        [System.Runtime.InteropServices.DispId(47)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ResetPipe(
                        out int Status) ;

        /// <summary>
        /// This has the same shape as ResetPipe; DispId 48 is what tells them apart.
        /// </summary>
        [System.Runtime.InteropServices.DispId(48)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void AbortPipe(
                        out int Status) ;

        /// <summary>
        /// The parameter named Guid is a string sent as a BSTR, not a System.Guid, so the caller
        /// supplies the text form.
        /// </summary>
        [System.Runtime.InteropServices.DispId(52)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void EnablePnPNotification(
                        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] [System.Runtime.InteropServices.In()] string Guid, 
                        out int Status) ;

        /// <summary>
        /// This takes the same string-plus-Status form as EnablePnPNotification.
        /// </summary>
        [System.Runtime.InteropServices.DispId(53)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void DisablePnPNotification(
                        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] [System.Runtime.InteropServices.In()] string Guid, 
                        out int Status) ;

        /// <summary>
        /// Both bandwidth values are signed ints assigned on return; check Status before using
        /// them.
        /// </summary>
        [System.Runtime.InteropServices.DispId(54)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void GetBandwidthInfo(
                        out int TotalBandwidth, 
                        out int ConsumedBandwidth, 
                        out int Status) ;

        /// <summary>
        /// AveragingInterval is a plain int input. QueryPipeStatistics reports its own
        /// ActualAveragingInterval, which may be compared with it.
        /// </summary>
        [System.Runtime.InteropServices.DispId(56)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void SetupPipeStatistics(
                        [System.Runtime.InteropServices.In()] int AveragingInterval, 
                        out int Status) ;

        /// <summary>
        /// Flags takes USBIOCOM_QUERY_PIPE_STATISTICS_FLAGS cast to int, for example 7 for all
        /// three bits. BytesTransferred arrives split across two ints. Read as low and high halves,
        /// they join as ((long)H &lt;&lt; 32) | (uint)L, because an L above int.MaxValue comes back
        /// negative.
        /// </summary>
        [System.Runtime.InteropServices.DispId(57)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void QueryPipeStatistics(
                        out int ActualAveragingInterval, 
                        out int AverageRate, 
                        out int BytesTransferred_L, 
                        out int BytesTransferred_H, 
                        out int RequestsSucceeded, 
                        out int RequestsFailed, 
                        [System.Runtime.InteropServices.In()] int Flags, 
                        out int Status) ;

        /// <summary>
        /// The outcome comes back only through Status.
        /// </summary>
        [System.Runtime.InteropServices.DispId(58)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void AcquireDevice(
                        out int Status) ;

        /// <summary>
        /// This has the same shape as AcquireDevice; DispId 59 distinguishes it.
        /// </summary>
        [System.Runtime.InteropServices.DispId(59)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern  void ReleaseDevice(
                        out int Status) ;
    }
}
