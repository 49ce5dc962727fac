/*
 * Declares a managed view of a native COM object. IScriptWindow extends IWindow with several
 * groups of members: window state and geometry, fonts, access to the embedded browser, and calls
 * into the hosted page's script. Each DispId is the number used when the member is invoked through
 * IDispatch. MarshalAs attributes fix how values cross the boundary, such as strings as BSTR and
 * objects as IDispatch pointers.
 */
namespace Viewpoint {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Because of ComImport with this Guid, a cast to IScriptWindow issues a QueryInterface for
    /// that identifier, so the Guid must match the native interface exactly.
    /// </summary>
    [TypeLibType(((short)(4160)))]
    [Guid("649B030E-E4A7-42CE-A55C-B7C426CE4942")]
    [ComConversionLoss()]
    [ComImport()]
    public interface IScriptWindow : IWindow {

        [DispId(1)]
        void Destroy();
        
        [DispId(2)]
        object displayMode { [return: MarshalAs(UnmanagedType.IDispatch)] get; [param: In()] [param: MarshalAs(UnmanagedType.IDispatch)] set; }

        [DispId(3)]
        bool hiddenState { get; [param: In()] set; }

        [DispId(4)]
        bool iconicState { get; [param: In()] set; }

        [DispId(5)]
        object colors { [return: MarshalAs(UnmanagedType.IDispatch)] get; [param: In()] [param: MarshalAs(UnmanagedType.IDispatch)] set; }

        [DispId(6)]
        object location { [return: MarshalAs(UnmanagedType.IDispatch)] get; [param: In()] [param: MarshalAs(UnmanagedType.IDispatch)] set; }

        [DispId(7)]
        object rect { [return: MarshalAs(UnmanagedType.IDispatch)] get; [param: In()] [param: MarshalAs(UnmanagedType.IDispatch)] set; }

        [DispId(8)]
        object size { [return: MarshalAs(UnmanagedType.IDispatch)] get; [param: In()] [param: MarshalAs(UnmanagedType.IDispatch)] set; }

        [DispId(9)]
        string title { [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: In()] [param: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] set; }

        [DispId(10)]
        bool zoomedState { get; [param: In()] set; }

        [DispId(11)]
        string coordinateMode { [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: In()] [param: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] set; }

        [IndexerName("font")]
        [DispId(12)]
        int this[[In()] [MarshalAs(UnmanagedType.BStr)] string fontName] { [param: In()] set; }

        [DispId(13)]
        void ActivateWindow();

        [DispId(14)]
        IWebBrowser2 WebBrowser { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(15)]
        object Script { [return: MarshalAs(UnmanagedType.IDispatch)] get; }
        
        [DispId(1610809346)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object CallScriptFunction([In()] ref ushort name, [In()] [MarshalAs(UnmanagedType.Struct)] ref object @params, [In()] int paramCount);

        [DispId(1610809347)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetScriptProperty([In()] ref ushort name);
        
        [DispId(1610809348)]
        void SetScriptProperty([In()] ref ushort name, [In()] [MarshalAs(UnmanagedType.Struct)] object Value);
        
        [DispId(1610809349)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object QueryHost([In()] System.Guid iid);
        
        [DispId(1610809350)]
        void SetExternalDispatch([In()] [MarshalAs(UnmanagedType.IDispatch)] object pDisp);
        
        [DispId(1610809351)]
        void SetExternalUIHandler([MarshalAs(UnmanagedType.Interface)] IDocHostUIHandlerDispatch pUIHandler);
        
        [DispId(1610809352)]
        [return: ComAliasName("Viewpoint.wireHWND")]
        System.IntPtr GetFrameWindow();
        
        [DispId(1610809353)]
        [return: ComAliasName("Viewpoint.wireHWND")]
        System.IntPtr GetControlWindow();
        
        [DispId(1610809354)]
        void SetBrowserEventSink([In()] [MarshalAs(UnmanagedType.Interface)] IWebBrowserEvents2 pEvents);
    }
}
