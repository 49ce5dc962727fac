/*
 * A single pipe option flag, bit 16 (65536), usable alone or OR-combined.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_PIPE_OPTION_FLAGS
  {
    USBIOCOM_SHORT_TRANSFER_OK = 65536,
  }
}
