/*
 * Declares managed views of COM interfaces so .NET code can call native objects through runtime
 * callable wrappers, and native code can call managed implementations. ICommandMap converts
 * between key input and command strings in both directions. IControlWindow exposes a window's
 * properties, its inner control and its window handles. It also has hooks that take an external
 * dispatch object and an IDocHostUIHandlerDispatch implementation. IDispPartitionManagerEvents is
 * a dispatch-only interface with one delegate type per method, and IFPComponent receives IFPEvent
 * objects. No member has a body, so each member's order, DispId and marshaling attributes must
 * match the native type library exactly.
 */
namespace Viewpoint;

/// <summary>
/// Dual interface: early-bound calls use vtable slots in declaration order, so inserting, removing
/// or reordering members shifts every later slot and sends calls to the wrong native method. No
/// member uses PreserveSig, so a failing native HRESULT is thrown as an exception, and the declared
/// return value is the native [out, retval] parameter.
/// </summary>
[global::System.Runtime.InteropServices.ComImport]
[global::System.Runtime.InteropServices.Guid("F3D07506-F055-4960-887B-5B611ACF0137")]
[global::System.Runtime.InteropServices.InterfaceType(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
[global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FOleAutomation)]
public interface ICommandMap {
    /// <summary>
    /// The path crosses as a BSTR that the marshaler allocates and frees around the call; a null
    /// string arrives as a null BSTR.
    /// </summary>
    void LoadFile(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string fileName);

    /// <summary>
    /// Hands the name back through an out BSTR instead of a return value; the marshaler converts it
    /// to a managed string and frees the native BSTR.
    /// </summary>
    void GetFile(
        [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        out string fileName);

    /// <summary>
    /// The character is a ushort rather than a char, so it crosses as the plain 16-bit number the
    /// native side declares; the mapped command comes back as the return string.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    string MapTranslatedChar(
        [global::System.Runtime.InteropServices.In] 
        ushort c);

    /// <summary>
    /// The modifiers are four separate int flags in the fixed order ctrl, alt, shift, extended
    /// rather than one bitmask; swapping two arguments at a call site still compiles but changes
    /// which modifier the native side sees.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    string MapVKeyCode(
        [global::System.Runtime.InteropServices.In] 
        uint vkey, 
        [global::System.Runtime.InteropServices.In] 
        int ctrl, 
        [global::System.Runtime.InteropServices.In] 
        int alt, 
        [global::System.Runtime.InteropServices.In] 
        int shift, 
        [global::System.Runtime.InteropServices.In] 
        int extended);

    /// <summary>
    /// Reverse of MapTranslatedChar. Because c is ref with In and Out, the caller's current value
    /// is sent in and the native side's value is copied back into the same variable, so initialize
    /// it before the call.
    /// </summary>
    void UnmapTranslatedChar(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string command, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] 
        ref ushort c);

    /// <summary>
    /// Reverse of MapVKeyCode, but here vkey comes last, after ctrl, alt, shift and extended, while
    /// MapVKeyCode takes vkey first; keep the orders apart when round-tripping a binding. These are
    /// pure out parameters and carry nothing into the call.
    /// </summary>
    void UnmapVKeyCode(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string command, 
        out int ctrl, 
        out int alt, 
        out int shift, 
        out int extended, 
        out uint vkey);

    /// <summary>
    /// Same ushort-in, BSTR-out shape as MapTranslatedChar, but a separate native method in its own
    /// slot, so the two are not interchangeable.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    string MapCharCommand(
        [global::System.Runtime.InteropServices.In] 
        ushort c);

    /// <summary>
    /// Reverse of MapCharCommand, using the same in/out ref character convention as
    /// UnmapTranslatedChar.
    /// </summary>
    void UnmapCharCommand(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string command, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] 
        ref ushort c);
}

/// <summary>
/// Declares no InterfaceType, so the runtime treats it as dual: late-bound callers bind by each
/// DispId and early-bound callers by declaration order. It derives from IWindow. Destroy and
/// ActivateWindow are redeclared with new so they take slots in this interface's own layout, and a
/// call through an IControlWindow reference binds to these declarations.
/// </summary>
[global::System.Runtime.InteropServices.ComImport]
[global::System.Runtime.InteropServices.Guid("899DFECB-592F-46BC-9E7A-972EFA5BF5B0")]
[global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | global::System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
[global::System.Runtime.InteropServices.ComConversionLoss]
public interface IControlWindow : global::Viewpoint.IWindow {
    /// <summary>
    /// The new modifier hides the same-named IWindow member for callers that hold an
    /// IControlWindow.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(1)]
    new void Destroy();

    /// <summary>
    /// The getter and setter share DispId 2 as property get and put. The value is typed object
    /// because it crosses as a bare IDispatch, so its members are reached late-bound, for example
    /// through dynamic.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(2)]
    object displayMode
    {
        [global::System.Runtime.InteropServices.DispId(2)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        get;
        [global::System.Runtime.InteropServices.DispId(2)]
        [param: global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        set;
    }

    /// <summary>
    /// On a COM interface a bool marshals as VARIANT_BOOL by default, so true crosses as -1 and
    /// false as 0; iconicState and zoomedState behave the same way.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(3)]
    bool hiddenState
    {
        [global::System.Runtime.InteropServices.DispId(3)]
        get;
        [global::System.Runtime.InteropServices.DispId(3)]
        [param: global::System.Runtime.InteropServices.In]
        set;
    }

    [global::System.Runtime.InteropServices.DispId(4)]
    bool iconicState
    {
        [global::System.Runtime.InteropServices.DispId(4)]
        get;
        [global::System.Runtime.InteropServices.DispId(4)]
        [param: global::System.Runtime.InteropServices.In]
        set;
    }

    /// <summary>
    /// Like displayMode, colors, location, rect and size each cross as an IDispatch object rather
    /// than a struct, so their fields are read late-bound.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(5)]
    object colors
    {
        [global::System.Runtime.InteropServices.DispId(5)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        get;
        [global::System.Runtime.InteropServices.DispId(5)]
        [param: global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        set;
    }

    [global::System.Runtime.InteropServices.DispId(6)]
    object location
    {
        [global::System.Runtime.InteropServices.DispId(6)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        get;
        [global::System.Runtime.InteropServices.DispId(6)]
        [param: global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        set;
    }

    [global::System.Runtime.InteropServices.DispId(7)]
    object rect
    {
        [global::System.Runtime.InteropServices.DispId(7)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        get;
        [global::System.Runtime.InteropServices.DispId(7)]
        [param: global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        set;
    }

    [global::System.Runtime.InteropServices.DispId(8)]
    object size
    {
        [global::System.Runtime.InteropServices.DispId(8)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        get;
        [global::System.Runtime.InteropServices.DispId(8)]
        [param: global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        set;
    }

    [global::System.Runtime.InteropServices.DispId(9)]
    string title
    {
        [global::System.Runtime.InteropServices.DispId(9)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        get;
        [global::System.Runtime.InteropServices.DispId(9)]
        [param: global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        set;
    }

    [global::System.Runtime.InteropServices.DispId(10)]
    bool zoomedState
    {
        [global::System.Runtime.InteropServices.DispId(10)]
        get;
        [global::System.Runtime.InteropServices.DispId(10)]
        [param: global::System.Runtime.InteropServices.In]
        set;
    }

    [global::System.Runtime.InteropServices.DispId(11)]
    string coordinateMode
    {
        [global::System.Runtime.InteropServices.DispId(11)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        get;
        [global::System.Runtime.InteropServices.DispId(11)]
        [param: global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        set;
    }

    /// <summary>
    /// IndexerName makes this indexer a COM property named font with one string argument. From C#
    /// it is written as window[fontName] = value, and it cannot be read because no getter is
    /// declared.
    /// </summary>
    [global::System.Runtime.CompilerServices.IndexerName("font")]
    [global::System.Runtime.InteropServices.DispId(12)]
    int this[
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string fontName
    ]
    {
        [global::System.Runtime.InteropServices.DispId(12)]
        [param: global::System.Runtime.InteropServices.In]
        set;
    }

    /// <summary>
    /// Redeclared with new in the same way as Destroy, so calls through this interface use DispId
    /// 13.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(13)]
    new void ActivateWindow();

    /// <summary>
    /// Read-only property that returns the contained control as a bare IDispatch.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(14)]
    object Control
    {
        [global::System.Runtime.InteropServices.DispId(14)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        get;
    }

    /// <summary>
    /// This member and the ones after it use large fixed DispIds; keep them exactly as declared,
    /// because late-bound callers look members up by them. The Guid names the interface to request
    /// from the host. The result crosses as IUnknown, so the caller casts it to the managed
    /// interface matching that Guid.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(1610809345)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)]
    object QueryHost(
        [global::System.Runtime.InteropServices.In] 
        global::System.Guid iid);

    /// <summary>
    /// Same contract as QueryHost, but the interface is requested from the contained control.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(1610809346)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)]
    object QueryControl(
        [global::System.Runtime.InteropServices.In] 
        global::System.Guid iid);

    /// <summary>
    /// A managed object passed here reaches native code as a COM-callable wrapper exposed through
    /// IDispatch.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(1610809347)]
    void SetExternalDispatch(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] 
        object pDisp);

    /// <summary>
    /// Takes a typed IDocHostUIHandlerDispatch pointer rather than IDispatch, so a managed class
    /// implementing that interface can be passed directly.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(1610809348)]
    void SetExternalUIHandler(
        [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] 
        global::Viewpoint.IDocHostUIHandlerDispatch pUIHandler);

    /// <summary>
    /// Returns the window handle as nint, which keeps the full pointer width in both 32-bit and
    /// 64-bit processes. ComAliasName only records the type library alias and does not change
    /// marshaling.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(1610809349)]
    [return: 
        global::System.Runtime.InteropServices.ComAliasName("Viewpoint.wireHWND")
    ]
    nint GetFrameWindow();

    /// <summary>
    /// Same shape as GetFrameWindow, for the control's window rather than the frame.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(1610809350)]
    [return: 
        global::System.Runtime.InteropServices.ComAliasName("Viewpoint.wireHWND")
    ]
    nint GetControlWindow();
}

/// <summary>
/// Dispatch-only: every call goes through IDispatch::Invoke by DispId, so DispIds 1 to 7 bind each
/// method, not its position. Each delegate type below copies one method's parameters and marshaling
/// exactly, so a handler with that delegate's signature fits the matching method.
/// </summary>
[global::System.Runtime.InteropServices.ComImport]
[global::System.Runtime.InteropServices.Guid("673707B3-9630-4BF1-A5E3-42BCB7C86733")]
[global::System.Runtime.InteropServices.InterfaceType(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
[global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
public interface IDispPartitionManagerEvents {
    [global::System.Runtime.InteropServices.DispId(1)]
    void connectionStatus(
        [global::System.Runtime.InteropServices.In] 
        int status);

    [global::System.Runtime.InteropServices.DispId(2)]
    void KeyboardStatus(
        [global::System.Runtime.InteropServices.In] 
        int status);

    /// <summary>
    /// Transmit and Receive each carry one BSTR buffer and return nothing, so a handler cannot pass
    /// a value back for them.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(3)]
    void Transmit(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string buffer);

    [global::System.Runtime.InteropServices.DispId(4)]
    void Receive(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string buffer);

    [global::System.Runtime.InteropServices.DispId(5)]
    void USMStatus(
        [global::System.Runtime.InteropServices.In] 
        int status);

    /// <summary>
    /// Unlike the other methods here, PreTransmit and PreResponse return a BSTR, so the handler's
    /// string goes back to the code that invoked the method.
    /// </summary>
    [global::System.Runtime.InteropServices.DispId(6)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    string PreTransmit(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string Entry);

    [global::System.Runtime.InteropServices.DispId(7)]
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
    string PreResponse(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string Entry);
}

/// <summary>
/// ComVisible(false) keeps these delegate types from being exposed to COM. Each delegate is named
/// after the interface and the one method it mirrors.
/// </summary>
[global::System.Runtime.InteropServices.ComVisible(false)]
public delegate void IDispPartitionManagerEvents_KeyboardStatusEventHandler(
    [global::System.Runtime.InteropServices.In] 
    int status);

/// <summary>
/// The return MarshalAs matches PreResponse's BStr return, so a handler's string result is
/// marshaled the same way as the interface method's.
/// </summary>
[global::System.Runtime.InteropServices.ComVisible(false)]
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
public delegate string IDispPartitionManagerEvents_PreResponseEventHandler(
    [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
    string Entry);

[global::System.Runtime.InteropServices.ComVisible(false)]
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
public delegate string IDispPartitionManagerEvents_PreTransmitEventHandler(
    [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
    string Entry);

[global::System.Runtime.InteropServices.ComVisible(false)]
public delegate void IDispPartitionManagerEvents_ReceiveEventHandler(
    [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
    string buffer);

[global::System.Runtime.InteropServices.ComVisible(false)]
public delegate void IDispPartitionManagerEvents_TransmitEventHandler(
    [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
    string buffer);

[global::System.Runtime.InteropServices.ComVisible(false)]
public delegate void IDispPartitionManagerEvents_USMStatusEventHandler(
    [global::System.Runtime.InteropServices.In] 
    int status);

[global::System.Runtime.InteropServices.ComVisible(false)]
public delegate void IDispPartitionManagerEvents_connectionStatusEventHandler(
    [global::System.Runtime.InteropServices.In] 
    int status);

/// <summary>
/// No InterfaceType and no DispIds are declared, so the interface is treated as dual. Member order
/// is the layout native callers use when they call a managed implementation.
/// </summary>
[global::System.Runtime.InteropServices.ComImport]
[global::System.Runtime.InteropServices.Guid("425B5AF0-65F1-11D1-9611-0000F81E0D0D")]
[global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
public interface IDocHostUIHandlerDispatch {
    /// <summary>
    /// UnmanagedType.Error marks the int return as an HRESULT-typed result value. PreserveSig is
    /// off, so an implementation returns that int normally and signals failure of the call itself
    /// by throwing; the runtime then turns the exception into a failing HRESULT.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Error)]
    int ShowContextMenu(
        [global::System.Runtime.InteropServices.In] 
        uint dwID, 
        [global::System.Runtime.InteropServices.In] 
        uint x, 
        [global::System.Runtime.InteropServices.In] 
        uint y, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pcmdtReserved, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] 
        object pdispReserved);

    /// <summary>
    /// Both values are ref with In and Out: an implementation receives the incoming flags and
    /// double-click value, and whatever it assigns is copied back to the native caller.
    /// </summary>
    void GetHostInfo(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] 
        ref uint pdwFlags, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] 
        ref uint pdwDoubleClick);

    /// <summary>
    /// Same HRESULT-typed return convention as ShowContextMenu. The four object arguments arrive as
    /// bare IUnknown, so casting one to a needed interface performs a QueryInterface.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Error)]
    int ShowUI(
        [global::System.Runtime.InteropServices.In] 
        uint dwID, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pActiveObject, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pCommandTarget, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pFrame, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pDoc);

    void HideUI();

    void UpdateUI();

    void EnableModeless(
        [global::System.Runtime.InteropServices.In] 
        bool fEnable);

    void OnDocWindowActivate(
        [global::System.Runtime.InteropServices.In] 
        bool fActivate);

    void OnFrameWindowActivate(
        [global::System.Runtime.InteropServices.In] 
        bool fActivate);

    void ResizeBorder(
        [global::System.Runtime.InteropServices.In] 
        int left, 
        [global::System.Runtime.InteropServices.In] 
        int top, 
        [global::System.Runtime.InteropServices.In] 
        int right, 
        [global::System.Runtime.InteropServices.In] 
        int bottom, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pUIWindow, 
        [global::System.Runtime.InteropServices.In] 
        bool fFrameWindow);

    /// <summary>
    /// The window and message values arrive as uint with ULONG_PTR aliases, and the command group
    /// GUID arrives as a BSTR string rather than a Guid. The int return follows the ShowContextMenu
    /// convention.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Error)]
    int TranslateAccelerator(
        [global::System.Runtime.InteropServices.In] 
        [global::System.Runtime.InteropServices.ComAliasName("Viewpoint.ULONG_PTR")] 
        uint hWnd, 
        [global::System.Runtime.InteropServices.In] 
        uint nMessage, 
        [global::System.Runtime.InteropServices.In] 
        [global::System.Runtime.InteropServices.ComAliasName("Viewpoint.ULONG_PTR")] 
        uint wparam, 
        [global::System.Runtime.InteropServices.In] 
        [global::System.Runtime.InteropServices.ComAliasName("Viewpoint.ULONG_PTR")] 
        uint lparam, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string bstrGuidCmdGroup, 
        [global::System.Runtime.InteropServices.In] 
        uint nCmdID);

    /// <summary>
    /// GetOptionKeyPath, GetDropTarget, GetExternal, TranslateUrl and FilterDataObject return their
    /// results through out parameters. C# requires an implementation to assign each out parameter
    /// before returning, even when it has nothing to supply.
    /// </summary>
    void GetOptionKeyPath(
        [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        out string pbstrKey, 
        [global::System.Runtime.InteropServices.In] 
        uint dw);

    void GetDropTarget(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pDropTarget, 
        [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        out object ppDropTarget);

    void GetExternal(
        [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] 
        out object ppDispatch);

    /// <summary>
    /// The URL arrives as bstrURLIn and the result leaves through pbstrURLOut; the marshaler
    /// allocates the outgoing BSTR from the managed string.
    /// </summary>
    void TranslateUrl(
        [global::System.Runtime.InteropServices.In] 
        uint dwTranslate, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        string bstrURLIn, 
        [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] 
        out string pbstrURLOut);

    void FilterDataObject(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object pDO, 
        [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        out object ppDORet);
}

/// <summary>
/// Dual interface with one member: HandleEvent receives the sender as a bare IUnknown and the event
/// as a typed IFPEvent pointer.
/// </summary>
[global::System.Runtime.InteropServices.ComImport]
[global::System.Runtime.InteropServices.Guid("9DF0ADF6-DCD8-4344-9E57-DC001B5F9ECF")]
[global::System.Runtime.InteropServices.InterfaceType(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
public interface IFPComponent {
    void HandleEvent(
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] 
        object sender, 
        [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] 
        global::Viewpoint.IFPEvent @event);
}

/// <summary>
/// Every member uses PreserveSig, so the native return value comes back as declared and no HRESULT
/// is turned into an exception.
/// </summary>
[global::System.Runtime.InteropServices.ComImport]
[global::System.Runtime.InteropServices.Guid("16AE8BC0-348D-4E9C-A734-C5D24BF6E37F")]
[global::System.Runtime.InteropServices.InterfaceType(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
[global::System.Runtime.InteropServices.ComConversionLoss]
public interface IFPEvent {
    /// <summary>
    /// Returns the native int as is, with no conversion to bool, so callers must test the value
    /// themselves.
    /// </summary>
    [global::System.Runtime.InteropServices.PreserveSig]
    int is_consumed();

    [global::System.Runtime.InteropServices.PreserveSig]
    int GetId();

    /// <summary>
    /// With PreserveSig on a void method, any native return value is discarded, so this call
    /// reports nothing back to the caller.
    /// </summary>
    [global::System.Runtime.InteropServices.PreserveSig]
    void Consume();

    /// <summary>
    /// Returns a raw native pointer as nint with no marshaling; reading through it requires Marshal
    /// methods or unsafe code, and the runtime does not manage the memory it points to.
    /// </summary>
    [global::System.Runtime.InteropServices.PreserveSig]
    nint GetData();
}
