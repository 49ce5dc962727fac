/*
 * Device option bit flags; values 1, 2 and 4 combine by OR.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_DEVICE_OPTION_FLAGS
  {
    USBIOCOM_RESET_DEVICE_ON_CLOSE = 1,
    
    USBIOCOM_UNCONFIGURE_ON_CLOSE = 2,
    
    USBIOCOM_ENABLE_REMOTE_WAKEUP = 4,
  }
}
