/*
 * Exposes an unmanaged COM server to managed code as a creatable class whose methods have no
 * managed bodies. Each method is an extern InternalCall on a ComImport type, so the runtime
 * forwards the call to the COM object registered under the class GUID. Strings cross the boundary
 * as BSTRs, and server events arrive through the _IViewpointSrv3Events source interface.
 */
namespace Viewpoint {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so callers reach these
    /// members through the implemented interfaces. FCanCreate allows creation with new, and
    /// activation fails if this GUID is not registered.
    /// </summary>
    [ComSourceInterfacesAttribute(typeof(_IViewpointSrv3Events))]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FCanCreate)]
    [GuidAttribute("3848D02F-4BE7-4985-A144-A99103590E79")]
    [ComImportAttribute()]
    public class ViewpointSrv3Class : IViewpointSrv3, ViewpointSrv3, _IViewpointSrv3Events_Event {
        #region ViewpointSrv3 Members
        /// <summary>
        /// DispId values fix the dispatch numbers that late-bound callers use, so renumbering them
        /// changes which server method a call reaches. The XML text is marshalled as a BSTR, and
        /// the int is passed unchanged.
        /// </summary>
        [DispId(1)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void AirSearchAvail([In()] [MarshalAs(UnmanagedType.BStr)] string sXMLData, [In()] int bFileName);
        
        [DispId(2)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void CarAvail([In()] [MarshalAs(UnmanagedType.BStr)] string sXMLData, [In()] int bFileName);
        
        [DispId(3)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void HotelAvail([In()] [MarshalAs(UnmanagedType.BStr)] string sXMLData, [In()] int bFileName);
        
        [DispId(4)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void LowFareShop([In()] [MarshalAs(UnmanagedType.BStr)] string sXMLData, [In()] int bFileName);
        
        [DispId(5)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void FareQuote([In()] [MarshalAs(UnmanagedType.BStr)] string sXMLData, [In()] int bFileName);
        
        /// <summary>
        /// These MCO methods take no arguments, so any input they use must come from state held by
        /// the COM object.
        /// </summary>
        [DispId(6)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void BuildMCO();
        
        [DispId(7)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void BuildIssueMCO();
        
        [DispId(8)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void ModifyMCO();
        
        [DispId(9)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void DisplayMCO();
        
        [DispId(10)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void IssueMCO();
        
        [DispId(11)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void CopyMCO();
        
        /// <summary>
        /// The class keeps no managed fields, so the selection that Add, Remove and Clear change
        /// lives in the server between calls.
        /// </summary>
        [DispId(12)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void AddMCOToSelection([In()] uint iMCONum);
        
        [DispId(13)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void ClearMCOSelection();
        
        [DispId(14)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void RemoveMCOFromSelection([In()] uint MCONum);
        
        /// <summary>
        /// Results come back as raw int values with no conversion to bool.
        /// </summary>
        [DispId(15)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern int MCOIssued();
        
        [DispId(16)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern int SFPresent();
        
        [DispId(17)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern int EnableMCOContextMenu([In()] int bBldIssue);
        
        /// <summary>
        /// The marshaller turns the returned BSTR into a managed string and frees the native copy.
        /// </summary>
        [DispId(18)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetGDInfo([In()] [MarshalAs(UnmanagedType.BStr)] string bstrNeedInfo);
        
        /// <summary>
        /// A failing HRESULT from this or any other method here surfaces as an exception in managed
        /// code.
        /// </summary>
        [DispId(19)]
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SendUnsolicitedMessage([In()] [MarshalAs(UnmanagedType.BStr)] string bstrMessage);
        #endregion
    }
}
