/*
 * Declares COM interfaces that let managed code call into unmanaged components: two Viewpoint
 * service interfaces covering avail and fare requests, MCO handling, validation events and
 * messages, plus the browser control's IWebBrowser interface. No member has a body, because
 * ComImport and InternalCall make the runtime forward each call to the COM object the interface is
 * cast from. Early-bound calls go through vtable slots in declaration order, and late-bound
 * callers use the DispId values, so both the member order and the ids must match the unmanaged
 * definitions.
 */
namespace Viewpoint
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// TypeLibType 0x10c0 combines the dual, nonextensible and dispatchable flags. With no
    /// InterfaceType attribute the interface is treated as dual, so its methods take vtable slots
    /// after the IDispatch ones, in the order written here.
    /// </summary>
    [ComImport, TypeLibType((short)0x10c0), Guid("751BBC1E-8548-4456-AFCF-8A5451A503F2")]
    public interface IViewpointSrv2
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void AddVendorLocator();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void AirUpdateScheduleChanges();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        int FireValidateEvent([In, MarshalAs(UnmanagedType.BStr)] string sXml);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void DoViewpointMessage([In, MarshalAs(UnmanagedType.BStr)] string sMessage);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void EditCorporateID();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        bool FireValidateScriptEvent([In, MarshalAs(UnmanagedType.BStr)] string sXml);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void DoVPCustomToolbarEvent([In, MarshalAs(UnmanagedType.BStr)] string sEventData);
    }

    [ComImport, TypeLibType((short)0x10c0), Guid("41D74008-1969-4488-B267-35BE63D7047E")]
    public interface IViewpointSrv3
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void AirSearchAvail([In, MarshalAs(UnmanagedType.BStr)] string sXMLData, [In] int bFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void CarAvail([In, MarshalAs(UnmanagedType.BStr)] string sXMLData, [In] int bFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void HotelAvail([In, MarshalAs(UnmanagedType.BStr)] string sXMLData, [In] int bFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void LowFareShop([In, MarshalAs(UnmanagedType.BStr)] string sXMLData, [In] int bFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void FareQuote([In, MarshalAs(UnmanagedType.BStr)] string sXMLData, [In] int bFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void BuildMCO();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void BuildIssueMCO();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void ModifyMCO();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void DisplayMCO();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void IssueMCO();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void CopyMCO();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        void AddMCOToSelection([In] uint iMCONum);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        void ClearMCOSelection();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        void RemoveMCOFromSelection([In] uint MCONum);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        int MCOIssued();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        int SFPresent();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        int EnableMCOContextMenu([In] int bBldIssue);
        /// <summary>
        /// The returned BSTR is converted to a managed string, and the marshaler frees the
        /// unmanaged copy.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetGDInfo([In, MarshalAs(UnmanagedType.BStr)] string bstrNeedInfo);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        void SendUnsolicitedMessage([In, MarshalAs(UnmanagedType.BStr)] string bstrMessage);
    }

    /// <summary>
    /// 0x1050 adds the hidden flag to the dual and dispatchable flags. The GUID identifies the
    /// browser control's published IWebBrowser, so member order and signatures here must keep that
    /// interface's layout.
    /// </summary>
    [ComImport, Guid("EAB22AC1-30C1-11CF-A7EB-0000C05BAE0B"), TypeLibType((short)0x1050)]
    public interface IWebBrowser
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(100)]
        void GoBack();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x65)]
        void GoForward();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x66)]
        void GoHome();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x67)]
        void GoSearch();
        /// <summary>
        /// Each optional argument crosses by reference as a VARIANT. A caller with nothing to pass
        /// for one can supply a variable holding Type.Missing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68)]
        void Navigate([In, MarshalAs(UnmanagedType.BStr)] string URL, [In, Optional, MarshalAs(UnmanagedType.Struct)] ref object Flags, [In, Optional, MarshalAs(UnmanagedType.Struct)] ref object TargetFrameName, [In, Optional, MarshalAs(UnmanagedType.Struct)] ref object PostData, [In, Optional, MarshalAs(UnmanagedType.Struct)] ref object Headers);
        /// <summary>
        /// -550 is the standard dispatch id for Refresh, which is why it breaks the 100-based
        /// numbering of its neighbours.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-550)]
        void Refresh();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x69)]
        void Refresh2([In, Optional, MarshalAs(UnmanagedType.Struct)] ref object level);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6a)]
        void Stop();
        /// <summary>
        /// These getters return IDispatch pointers wrapped as plain objects. Their members can only
        /// be reached through late binding or a cast to another interop interface.
        /// </summary>
        [DispId(200)]
        object Application { [MethodImpl(MethodImplOptions.InternalCall), DispId(200)][return: MarshalAs(UnmanagedType.IDispatch)] get; }
        [DispId(0xc9)]
        object Parent { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xc9)][return: MarshalAs(UnmanagedType.IDispatch)] get; }
        [DispId(0xca)]
        object Container { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xca)][return: MarshalAs(UnmanagedType.IDispatch)] get; }
        [DispId(0xcb)]
        object Document { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcb)][return: MarshalAs(UnmanagedType.IDispatch)] get; }
        [DispId(0xcc)]
        bool TopLevelContainer { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcc)] get; }
        [DispId(0xcd)]
        string Type { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcd)][return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// The getter and setter share one DispId, and IDispatch tells them apart by invoke kind,
        /// property get or property put. In the vtable, each accessor still has its own slot.
        /// </summary>
        [DispId(0xce)]
        int left { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xce)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xce)][param: In] set; }
        [DispId(0xcf)]
        int top { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcf)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xcf)][param: In] set; }
        [DispId(0xd0)]
        int Width { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd0)][param: In] set; }
        [DispId(0xd1)]
        int Height { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd1)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd1)][param: In] set; }
        [DispId(210)]
        string LocationName { [MethodImpl(MethodImplOptions.InternalCall), DispId(210)][return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0xd3)]
        string LocationURL { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd3)][return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Busy is read from the control at the moment of the call. Nothing in this declaration
        /// caches the value or waits for it to change.
        /// </summary>
        [DispId(0xd4)]
        bool Busy { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd4)] get; }
    }
}
