namespace USBIOCOMLib
{

  using System.Runtime.InteropServices;

  /// Event delegate for WriteStatusAvailable
  [ComVisible(false)]
  public delegate void _IUSBIOInterfaceEvents_WriteStatusAvailableEventHandler([MarshalAs(UnmanagedType.IDispatch)] object Obj);
}
