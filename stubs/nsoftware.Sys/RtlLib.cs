// Stands in for nsoftware.Sys.Internal.Public.RtlLib: the Windows NT kernel version query (RtlGetVersion). There is no
// NT kernel here, so the query fails.
namespace nsoftware.Sys.Internal.Public {
  public static class RtlLib {
    public static int GetWin32NTVersion() {
      throw new NSSystemException("The Windows version query is not available on this system.");
    }
  }
}
