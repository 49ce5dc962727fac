namespace USBIOCOMLib
{

  using System.Runtime.InteropServices;

  /// <summary>
  /// Coclass interface of the USBIO component: it carries the dispatch interface and the events,
  /// and "new USBIOInterface()" creates USBIOInterfaceClass.
  /// </summary>
  [ComImport]
  [Guid("004938FE-790A-476E-BA6D-20BE61EFE5BC")]
  [CoClass(typeof(USBIOInterfaceClass))]
  public interface USBIOInterface : IUSBIOInterface, _IUSBIOInterfaceEvents_Event
  {
  }
}
