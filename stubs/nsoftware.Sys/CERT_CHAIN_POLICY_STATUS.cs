// Stands in for nsoftware.Sys.Internal.Public.CERT_CHAIN_POLICY_STATUS: the result of a chain policy check.
namespace nsoftware.Sys.Internal.Public {
  public struct CERT_CHAIN_POLICY_STATUS {
    public uint dwError;
    public int lChainIndex;
    public int lElementIndex;
  }
}
