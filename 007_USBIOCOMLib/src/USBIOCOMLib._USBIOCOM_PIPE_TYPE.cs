/*
 * Pipe types 0 to 3, matching the USB endpoint transfer type codes.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_PIPE_TYPE
  {
    USBIOCOM_PipeTypeControl = 0,
    
    USBIOCOM_PipeTypeIsochronous = 1,
    
    USBIOCOM_PipeTypeBulk = 2,
    
    USBIOCOM_PipeTypeInterrupt = 3,
  }
}
