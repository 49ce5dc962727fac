/*
 * Request recipients 0 to 3, as in the low bits of a USB setup packet's request type.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_REQUEST_RECIPIENT
  {
    USBIOCOM_RecipientDevice = 0,
    
    USBIOCOM_RecipientInterface = 1,
    
    USBIOCOM_RecipientEndpoint = 2,
    
    USBIOCOM_RecipientOther = 3,
  }
}
