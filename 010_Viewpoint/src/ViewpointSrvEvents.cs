namespace Viewpoint
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Validation events, fired by IViewpointSrv2.FireValidateEvent and FireValidateScriptEvent. The
    /// id is the one _IViewpointSrv2Events_EventProvider asks the connection point for.
    /// </summary>
    [ComImport, Guid("640A29BD-C544-4D30-9A9C-ED93DF2E63D4"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IViewpointSrv2Events
    {
        [DispId(1)]
        int OnVPValidateEvent([In, MarshalAs(UnmanagedType.BStr)] string a);
        [DispId(2)]
        bool OnVPValidateScriptEvent([In, MarshalAs(UnmanagedType.BStr)] string a);
    }

    /// <summary>
    /// Unsolicited message event of ViewpointSrv3Class; the id is the one
    /// _IViewpointSrv3Events_EventProvider asks the connection point for.
    /// </summary>
    [ComImport, Guid("77B4AF40-FBA2-4510-83CB-E22DFFBDAEBA"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IViewpointSrv3Events
    {
        [DispId(1)]
        void OnSendUnsolicitedMessageEvent([In, MarshalAs(UnmanagedType.BStr)] string a);
    }

    [ComVisible(false)]
    public delegate int _IViewpointSrv2Events_OnVPValidateEventEventHandler([In, MarshalAs(UnmanagedType.BStr)] string a);

    [ComVisible(false)]
    public delegate bool _IViewpointSrv2Events_OnVPValidateScriptEventEventHandler([In, MarshalAs(UnmanagedType.BStr)] string a);

    [ComVisible(false)]
    public delegate void _IViewpointSrv3Events_OnSendUnsolicitedMessageEventEventHandler([In, MarshalAs(UnmanagedType.BStr)] string a);

    /// <summary>
    /// Event interfaces: each names its source interface and the provider whose add_/remove_ pairs
    /// advise the connection point.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(_IViewpointSrv2Events), typeof(_IViewpointSrv2Events_EventProvider)), TypeLibType((short)16)]
    public interface _IViewpointSrv2Events_Event
    {
    }

    [ComVisible(false), ComEventInterface(typeof(_IViewpointSrv3Events), typeof(_IViewpointSrv3Events_EventProvider)), TypeLibType((short)16)]
    public interface _IViewpointSrv3Events_Event
    {
    }

    [ComVisible(false), ComEventInterface(typeof(IDispPartitionManagerEvents), typeof(IDispPartitionManagerEvents_EventProvider)), TypeLibType((short)16)]
    public interface IDispPartitionManagerEvents_Event
    {
    }
}
