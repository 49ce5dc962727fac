/*
 * Device power states D0 to D3, numbered 0 to 3; D0 is fully on.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_DEVICE_POWER_STATE
  {
    USBIOCOM_DevicePowerStateD0 = 0,
    
    USBIOCOM_DevicePowerStateD1 = 1,
    
    USBIOCOM_DevicePowerStateD2 = 2,
    
    USBIOCOM_DevicePowerStateD3 = 3,
  }
}
