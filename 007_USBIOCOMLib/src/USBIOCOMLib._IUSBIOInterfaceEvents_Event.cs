namespace USBIOCOMLib
{

  using System.Runtime.InteropServices;

  /// <summary>
  /// Event interface of _IUSBIOInterfaceEvents; _IUSBIOInterfaceEvents_EventProvider holds the
  /// add_/remove_ pairs that advise the connection point.
  /// </summary>
  [ComVisible(false)]
  [ComEventInterface(typeof(_IUSBIOInterfaceEvents), typeof(_IUSBIOInterfaceEvents_EventProvider))]
  [TypeLibType((short)16)]
  public interface _IUSBIOInterfaceEvents_Event
  {
  }
}
