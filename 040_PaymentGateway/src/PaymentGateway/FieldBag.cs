using System;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// A growable byte buffer with a text view (UTF-8): request bodies, response lines, and the
  /// pending/output blocks of the cipher processor.
  /// </summary>
  internal class FieldBag {
    private byte[] data = new byte[0];
    private int length;

    private void Put(byte[] bytes, int offset, int count) {
      if (bytes == null || count <= 0) return;
      if (length + count > data.Length) Array.Resize(ref data, Math.Max(data.Length * 2, length + count));
      Buffer.BlockCopy(bytes, offset, data, length, count);
      length += count;
    }

    private static byte[] Bytes(string text) {
      return Encoding.UTF8.GetBytes(text ?? "");
    }

    /// <summary>The contents as bytes.</summary>
    public byte[] p() {
      byte[] copy = new byte[length];
      Buffer.BlockCopy(data, 0, copy, 0, length);
      return copy;
    }

    public byte[] GetBytes() {
      return p();
    }

    /// <summary>The contents as text.</summary>
    public string V() {
      return Encoding.UTF8.GetString(data, 0, length);
    }

    /// <summary>The bytes from index to the end.</summary>
    public byte[] V(int index) {
      byte[] tail = new byte[Math.Max(0, length - index)];
      Buffer.BlockCopy(data, index, tail, 0, tail.Length);
      return tail;
    }

    public override string ToString() {
      return V();
    }

    /// <summary>The byte count.</summary>
    public int b() {
      return length;
    }

    public void y() {
      length = 0;
    }

    /// <summary>Replaces the contents with the text.</summary>
    public void r(string text) {
      y();
      N(text);
    }

    /// <summary>Replaces the contents with the first count bytes.</summary>
    public void T(byte[] bytes, int count) {
      y();
      d(bytes, count);
    }

    public void T(string text, int count) {
      T(Bytes(text), Math.Min(count, Bytes(text).Length));
    }

    public void N(string text) {
      byte[] bytes = Bytes(text);
      Put(bytes, 0, bytes.Length);
    }

    public void Append(string text) {
      N(text);
    }

    public void d(byte[] bytes, int count) {
      Put(bytes, 0, count);
    }

    public void x(byte[] bytes) {
      if (bytes != null) Put(bytes, 0, bytes.Length);
    }

    /// <summary>Whether the text ends with the value.</summary>
    public bool A(string value) {
      return V().EndsWith(value ?? "", StringComparison.Ordinal);
    }

    /// <summary>The index of the value in the text, or -1.</summary>
    public int E(string value) {
      return V().IndexOf(value ?? "", StringComparison.Ordinal);
    }

    /// <summary>Keeps only the text from start to end.</summary>
    public void F(int start, int end) {
      string text = V();
      r(text.Substring(start, Math.Min(end, text.Length) - start));
    }

    /// <summary>Drops the first count characters of the text.</summary>
    public void b(int count) {
      string text = V();
      r(count >= text.Length ? "" : text.Substring(count));
    }

    /// <summary>Drops the first count bytes.</summary>
    public void M(int count) {
      count = Math.Min(count, length);
      Buffer.BlockCopy(data, count, data, 0, length - count);
      length -= count;
    }
  }
}
