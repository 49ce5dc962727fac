using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Viewpoint
{
    /// <summary>
    /// Binds to a COM interface through the GUID below. Neither FDual nor FDispatchable sets the
    /// interop interface type, so the type defaults to dual and calls made through this type use
    /// vtable slots in declaration order. Moving, inserting or removing a member shifts every later
    /// slot. Late-bound callers use the DispId numbers instead.
    /// </summary>
    [ComImport()]
    [Guid("0591C6B6-39C9-45D0-AD7E-9487BC8F0DF8")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IPartition : IWindow
    {
        /// <summary>
        /// No member has a managed body. Without PreserveSig, each call checks the HRESULT that
        /// comes back and raises a failing one as an exception. A value that a member returns comes
        /// from the COM method's retval out parameter.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Destroy();

        /// <summary>
        /// The getter and setter share DispId 2 as the COM property get/put pair, and the getter's
        /// slot comes before the setter's. The value crosses as an IDispatch pointer, so callers
        /// get an untyped object and must use late binding or cast it to a known interface to reach
        /// its members.
        /// </summary>
        [DispId(2)]
        object displayMode
        {
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }

        /// <summary>
        /// A bool in a COM interface marshals as VARIANT_BOOL by default, so true crosses as -1 and
        /// false as 0.
        /// </summary>
        [DispId(3)]
        bool hiddenState
        {
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        [DispId(4)]
        bool iconicState
        {
            [DispId(4)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(4)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        /// <summary>
        /// Like displayMode, colors, location, rect and size each get and set an IDispatch object
        /// rather than a managed struct. Assigning null passes a null interface pointer to the COM
        /// side.
        /// </summary>
        [DispId(5)]
        object colors
        {
            [DispId(5)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(5)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }

        [DispId(6)]
        object location
        {
            [DispId(6)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(6)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }

        [DispId(7)]
        object rect
        {
            [DispId(7)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(7)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }

        [DispId(8)]
        object size
        {
            [DispId(8)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(8)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }

        /// <summary>
        /// A string crosses as a BSTR. For the call, the marshaler allocates a BSTR from the
        /// managed string and frees it afterward. A returned BSTR is copied into a new managed
        /// string and then freed.
        /// </summary>
        [DispId(9)]
        string title
        {
            [DispId(9)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(9)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(10)]
        bool zoomedState
        {
            [DispId(10)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(10)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        /// <summary>
        /// Nothing here restricts the text. Any string, including an empty one, is handed unchanged
        /// to the COM setter.
        /// </summary>
        [DispId(11)]
        string coordinateMode
        {
            [DispId(11)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(11)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// A set-only indexed property. IndexerName makes its member name "font" rather than Item,
        /// with fontName as the index. C# callers write partition["name"] = value, and reading it
        /// does not compile because there is no getter.
        /// </summary>
        [DispId(12)]
        [IndexerName("font")]
        int this[[In][MarshalAs(UnmanagedType.BStr)] string fontName]
        {
            [DispId(12)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ActivateWindow();
        /// <summary>
        /// Destination is marshaled as a VARIANT, so a boxed number, a string or a COM object can
        /// be passed. The result comes back as a typed IPartition pointer that the runtime wraps
        /// for managed use.
        /// </summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IPartition Copy([In][MarshalAs(UnmanagedType.Struct)] object Destination);
        /// <summary>
        /// The whole buffer is passed as one BSTR. Its contents are neither split nor checked on
        /// the managed side.
        /// </summary>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DataPaste([In][MarshalAs(UnmanagedType.BStr)] string buffer);

        /// <summary>
        /// Unlike the IDispatch properties above, this property is typed. The getter returns a
        /// wrapper that is used as IScreenBuffer, and the setter passes that interface's pointer.
        /// </summary>
        [DispId(16)]
        IScreenBuffer screenBuffer
        {
            [DispId(16)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [DispId(16)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }

        /// <summary>
        /// A read-only property with only a get accessor, so it fills one slot and assigning to it
        /// does not compile.
        /// </summary>
        [DispId(17)]
        int windowId
        {
            [DispId(17)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// The final member, so it holds the last slot of this interface's vtable.
        /// </summary>
        [DispId(18)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Reset();
    }

    /// <summary>
    /// Uses the same dual binding as IPartition. This interface derives from no other declared
    /// interface, so its own members follow directly after the IDispatch methods in slot order.
    /// </summary>
    [ComImport()]
    [Guid("83ECE580-917A-4476-B1A4-9591BC6C1DA8")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IPartitionManager
    {
        /// <summary>
        /// The params argument crosses as a VARIANT. This method returns the base IWindow, while
        /// CreatePartition returns the richer IPartition.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IWindow CreateManagedWindow([In][MarshalAs(UnmanagedType.Struct)] object @params);
        /// <summary>
        /// The DispIds skip numbers, as in 1, 4, 5, 11 and 20. Late-bound calls must use these
        /// exact numbers, while early-bound calls ignore them and go by position.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IPartition CreatePartition([In][MarshalAs(UnmanagedType.Struct)] object @params);
        /// <summary>
        /// The key number is passed as given, and each of the three modifier flags crosses as a
        /// VARIANT_BOOL.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void FunctionKey([In] int key_number, [In] bool shift_state, [In] bool control_state, [In] bool alt_state);
        /// <summary>
        /// A property accessor written as a plain method. With no [In], a by-value argument is
        /// still in-only by default, and the identifier crosses as a VARIANT.
        /// </summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IPartition get_partitions([MarshalAs(UnmanagedType.Struct)] object partition);
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PrintPartitions([In] bool bPrintOnlyActive);
        /// <summary>
        /// Takes the configuration document as IDispatch and the second object as a raw IUnknown.
        /// No order of calls relative to the other members is enforced in this declaration.
        /// </summary>
        [DispId(21)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Initialize([In][MarshalAs(UnmanagedType.IDispatch)] object configDoc, [MarshalAs(UnmanagedType.IUnknown)] object pTransmit);
        /// <summary>
        /// The @ prefix is needed because event is a C# keyword. The sender crosses as IUnknown and
        /// the event as a typed IFPEvent pointer.
        /// </summary>
        [DispId(22)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void BroadcastEvent([In][MarshalAs(UnmanagedType.IUnknown)] object sender, [In][MarshalAs(UnmanagedType.Interface)] IFPEvent @event);
        [DispId(25)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IFPComponent GetComponent([In][MarshalAs(UnmanagedType.Struct)] object identifier);
        /// <summary>
        /// The options and menuId numbers pass unchanged, as an unsigned and a signed 32-bit value.
        /// </summary>
        [DispId(27)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddComponent([In][MarshalAs(UnmanagedType.Interface)] IFPComponent component, [In][MarshalAs(UnmanagedType.BStr)] string progId, [In] uint options, [In] int menuId, [In][MarshalAs(UnmanagedType.BStr)] string menuText);
        [DispId(28)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveComponent([In][MarshalAs(UnmanagedType.Interface)] IFPComponent component);
        [DispId(29)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ActivateComponent([In][MarshalAs(UnmanagedType.Struct)] object identifier, [In] uint activationState);
        [DispId(30)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Shutdown();
        [DispId(31)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RetreiveUSM();
        /// <summary>
        /// get_USMStatus and set_USMStatus share DispId 32, so together they form an indexed
        /// property keyed by connection name, written as two methods. The getter must stay before
        /// the setter to match their slots.
        /// </summary>
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int get_USMStatus([In][MarshalAs(UnmanagedType.BStr)] string connectionName);
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_USMStatus([In][MarshalAs(UnmanagedType.BStr)] string connectionName, [In] int status);
        /// <summary>
        /// Because count is ref, the int is passed by pointer and the COM side writes into it. C#
        /// requires the caller to assign it before the call, and that value is visible to the
        /// callee.
        /// </summary>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void partitionCount(ref int count);
        [DispId(34)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Save([In][MarshalAs(UnmanagedType.IDispatch)] object configDoc);
        [DispId(35)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetHighlightStream([In] bool b);
        [DispId(36)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ClearAllWindows();
        /// <summary>
        /// The result is a VARIANT_BOOL retval that the marshaler converts to a managed bool.
        /// </summary>
        [DispId(38)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool is_windowActive();
        [DispId(39)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void resetWindowPositions([In][MarshalAs(UnmanagedType.IDispatch)] object configDoc);
        [DispId(42)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Playback();
        [DispId(44)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetResourceString([In][MarshalAs(UnmanagedType.BStr)] string bstrResID);
        [DispId(45)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void BringToFront();
        /// <summary>
        /// Both the key and the returned value are VARIANTs. The result arrives as a boxed managed
        /// object, or as a wrapper when it holds a COM object, and needs a cast.
        /// </summary>
        [DispId(46)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetValue([In][MarshalAs(UnmanagedType.Struct)] object key);
        /// <summary>
        /// Both the key and the value cross as VARIANTs, so any boxable type can be passed. Nothing
        /// on the managed side checks that it matches what GetValue returns.
        /// </summary>
        [DispId(47)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetValue([In][MarshalAs(UnmanagedType.Struct)] object key, [In][MarshalAs(UnmanagedType.Struct)] object Value);
        [DispId(48)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ExecCommand([In][MarshalAs(UnmanagedType.BStr)] string command);
        [DispId(50)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool ShowHelp();
        [DispId(51)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void LoadConfigFile([In][MarshalAs(UnmanagedType.IDispatch)] object pDisp);
        [DispId(52)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void CloseAllFPWindows();
        [DispId(53)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DisplayAboutBox();
        /// <summary>
        /// Both strings are sent as BSTRs, and the answer comes back as one BSTR copied into a
        /// managed string.
        /// </summary>
        [DispId(54)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ExecuteXMLQuery([In][MarshalAs(UnmanagedType.BStr)] string query, [In][MarshalAs(UnmanagedType.BStr)] string sourceId, [In] bool supressSignOn);
        /// <summary>
        /// The name crosses as a BSTR and params as an IDispatch object. The result is typed as
        /// IControlWindow.
        /// </summary>
        [DispId(55)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IControlWindow CreateControl([In][MarshalAs(UnmanagedType.BStr)] string name, [In][MarshalAs(UnmanagedType.IDispatch)] object @params);
        [DispId(56)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Action([In][MarshalAs(UnmanagedType.BStr)] string request);
        /// <summary>
        /// Like get_partitions, this lacks [In], which makes no difference for a by-value string.
        /// </summary>
        [DispId(58)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OpenLogFile([MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(59)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void CloseLogFile();
        /// <summary>
        /// The level is forwarded as a raw int, and no range is checked here.
        /// </summary>
        [DispId(60)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Log([In] int level, [In][MarshalAs(UnmanagedType.BStr)] string source, [In][MarshalAs(UnmanagedType.BStr)] string message);
        [DispId(61)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DoDefaultsDialog();
        [DispId(62)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DoEvents();
        [DispId(63)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void WaitForReady();
        [DispId(66)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetMainWindowHandle();
        [DispId(67)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool CompanionExists([In][MarshalAs(UnmanagedType.BStr)] string sExe);
        [DispId(68)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddCompanion([In][MarshalAs(UnmanagedType.BStr)] string sExe, [In][MarshalAs(UnmanagedType.BStr)] string sMenuText);
        [DispId(69)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void EnsurePartitions();
        /// <summary>
        /// An enum argument marshals as its underlying integer value. The commandShow value passes
        /// unchanged.
        /// </summary>
        [DispId(70)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShowWindows([In] FPWindowTypes windowTypes, [In] int commandShow);
        /// <summary>
        /// Mirrors CreateControl: it takes a BSTR URL and an IDispatch params object and returns a
        /// typed IScriptWindow.
        /// </summary>
        [DispId(71)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IScriptWindow CreateScriptWindow([In][MarshalAs(UnmanagedType.BStr)] string URL, [In][MarshalAs(UnmanagedType.IDispatch)] object @params);
        [DispId(72)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ActivateMode([In][MarshalAs(UnmanagedType.BStr)] string Type);
        [DispId(74)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RunStartupScript();
        /// <summary>
        /// Both arguments are strings despite the b prefix. The old value is passed first and the
        /// new value second.
        /// </summary>
        [DispId(75)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UpdateCompanionToolTip([In][MarshalAs(UnmanagedType.BStr)] string bOldToolTip, [In][MarshalAs(UnmanagedType.BStr)] string bNewToolTip);
        /// <summary>
        /// Uses the same order as UpdateCompanionToolTip, with the old exe first and the new exe
        /// second.
        /// </summary>
        [DispId(76)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UpdateCompanionExe([In][MarshalAs(UnmanagedType.BStr)] string bOldExe, [In][MarshalAs(UnmanagedType.BStr)] string bNewExe);
    }
}
