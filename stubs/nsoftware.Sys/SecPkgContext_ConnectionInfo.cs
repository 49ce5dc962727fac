// Stands in for nsoftware.Sys.Internal.Public.SecPkgContext_ConnectionInfo: the negotiated protocol and algorithms of
// an SChannel context.
namespace nsoftware.Sys.Internal.Public {
  public struct SecPkgContext_ConnectionInfo {
    public int dwProtocol;
    public int aiCipher;
    public int dwCipherStrength;
    public int aiHash;
    public int dwHashStrength;
    public int aiExch;
    public int dwExchStrength;
  }
}
