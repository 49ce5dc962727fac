// Stands in for nsoftware.Sys.Internal.Public.CERT_TRUST_STATUS: the error and info flags of a chain check.
namespace nsoftware.Sys.Internal.Public {
  public struct CERT_TRUST_STATUS {
    public int dwErrorStatus;
    public int dwInfoStatus;
  }
}
