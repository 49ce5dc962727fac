using System.IO;

namespace PaymentGateway {
  /// <summary>A file opened for random-access writing (mode "w" opens or creates it).</summary>
  internal sealed class FileWriter {
    private FileStream stream;

    public FileWriter(string path, string mode) {
      stream = new FileStream(path, FileMode.OpenOrCreate, mode.IndexOf('r') >= 0 ? FileAccess.ReadWrite : FileAccess.Write);
    }

    /// <summary>Sets the file length.</summary>
    public void SetLength(long length) {
      stream.SetLength(length);
    }

    /// <summary>Moves the write position.</summary>
    public void Seek(long position) {
      stream.Seek(position, SeekOrigin.Begin);
    }

    public void Write(byte[] data, int offset, int count) {
      stream.Write(data, offset, count);
    }

    public void WriteAll(byte[] data) {
      stream.Write(data, 0, data.Length);
    }

    /// <summary>Closes the file.</summary>
    public void Close() {
      stream.Close();
    }
  }
}
