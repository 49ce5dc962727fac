/*
 * Bit flags naming pipe statistics counters to reset; the first three are single bits.
 */
namespace USBIOCOMLib
{

  public enum _USBIOCOM_QUERY_PIPE_STATISTICS_FLAGS
  {
    USBIOCOM_QPS_FLAG_RESET_BYTES_TRANSFERRED = 1,
    
    USBIOCOM_QPS_FLAG_RESET_REQUESTS_SUCCEEDED = 2,
    
    USBIOCOM_QPS_FLAG_RESET_REQUESTS_FAILED = 4,
    
    /// <summary>
    /// 7 is 1|2|4, setting all three reset bits at once.
    /// </summary>
    USBIOCOM_QPS_FLAG_RESET_ALL_COUNTERS = 7,
  }
}
