// Stands in for nsoftware.Sys.Internal.Public.NSSystemException: a failure reported by the native Windows layer.
using System;

namespace nsoftware.Sys.Internal.Public {
  public class NSSystemException : Exception {
    public NSSystemException(string message) : base(message) {
    }
  }
}
