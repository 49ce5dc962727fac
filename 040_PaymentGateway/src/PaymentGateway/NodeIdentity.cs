using System;
using System.Security.Cryptography;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// The "NodeID" the components report through Config: an identifier of this machine that a
  /// licence is requested for (hex SHA-1 of the machine name). It is no key and passes no check.
  /// Callers ask for it as D or GetNodeId.
  /// </summary>
  internal static class NodeIdentity {
    public static string D() {
      using (SHA1 sha = SHA1.Create()) {
        byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName.ToUpperInvariant()));
        return BitConverter.ToString(hash).Replace("-", "");
      }
    }

    public static string GetNodeId() {
      return D();
    }
  }
}
