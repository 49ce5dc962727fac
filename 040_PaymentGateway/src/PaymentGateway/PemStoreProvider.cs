using System;
using System.IO;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// The user (type 0) and machine (type 1) certificate stores where there are no Windows stores:
  /// a store is the folder nsoftware/CertStores/&lt;store name&gt; under the user's (or the
  /// machine's) application data, and its certificates and keys are the PEM files in it.
  /// </summary>
  internal sealed class PemStoreProvider : SshCertificateStore {
    public override void Write(int storeType, byte[] data, string password) {
      Environment.SpecialFolder root = storeType == 1 ? Environment.SpecialFolder.CommonApplicationData : Environment.SpecialFolder.ApplicationData;
      string folder = Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(root), "nsoftware"), "CertStores"), BufferUtil.GetString(data));
      StringBuilder text = new StringBuilder();
      if (Directory.Exists(folder)) {
        string[] files = Directory.GetFiles(folder, "*.pem");
        Array.Sort(files, StringComparer.Ordinal);
        foreach (string file in files) text.Append(File.ReadAllText(file)).Append("\r\n");
      }
      base.Write(7, BufferUtil.ToBytes(text.ToString()), password);
    }
  }
}
