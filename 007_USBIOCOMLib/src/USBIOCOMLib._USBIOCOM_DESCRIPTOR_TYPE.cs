/*
 * Names the numeric USB descriptor type codes, device (1) through endpoint (5), plus HID.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_DESCRIPTOR_TYPE
  {
    USB_DeviceDescriptorType = 1,
    
    USB_ConfigurationDescriptorType = 2,
    
    USB_StringDescriptorType = 3,
    
    USB_InterfaceDescriptorType = 4,
    
    USB_EndpointDescriptorType = 5,
    
    /// <summary>
    /// 33 is hexadecimal 0x21, the HID class descriptor code.
    /// </summary>
    USB_HID_DescriptorType = 33,
  }
}
