// Stands in for nsoftware.Sys.Internal.Public.SecPkgContext_StreamSizes: the record sizes of an SChannel context.
namespace nsoftware.Sys.Internal.Public {
  public struct SecPkgContext_StreamSizes {
    public int cbHeader;
    public int cbTrailer;
    public int cbMaximumMessage;
    public int cBuffers;
    public int cbBlockSize;
  }
}
