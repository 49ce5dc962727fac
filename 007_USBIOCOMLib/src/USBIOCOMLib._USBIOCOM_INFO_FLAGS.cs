/*
 * Info flag bits 16, 32 and 256; each is one bit, so they combine.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_INFO_FLAGS
  {
    USBIOCOM_INFOFLAG_CHECKED_BUILD = 16,
    
    USBIOCOM_INFOFLAG_DEMO_VERSION = 32,
    
    USBIOCOM_INFOFLAG_LIGHT_VERSION = 256,
  }
}
