/*
 * Request types 1 (class) and 2 (vendor); no member has the value 0.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_REQUEST_TYPE
  {
    USBIOCOM_RequestTypeClass = 1,
    
    USBIOCOM_RequestTypeVendor = 2,
  }
}
