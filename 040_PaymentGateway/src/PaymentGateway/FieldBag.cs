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
    public byte[] GetBytes() {
      byte[] copy = new byte[length];
      Buffer.BlockCopy(data, 0, copy, 0, length);
      return copy;
    }

    /// <summary>The contents as text.</summary>
    public string GetText() {
      return Encoding.UTF8.GetString(data, 0, length);
    }

    /// <summary>The bytes from index to the end.</summary>
    public byte[] GetBytesFrom(int index) {
      byte[] tail = new byte[Math.Max(0, length - index)];
      Buffer.BlockCopy(data, index, tail, 0, tail.Length);
      return tail;
    }

    public override string ToString() {
      return GetText();
    }

    /// <summary>The byte count.</summary>
    public int GetLength() {
      return length;
    }

    public void Clear() {
      length = 0;
    }

    /// <summary>Replaces the contents with the text.</summary>
    public void SetText(string text) {
      Clear();
      Append(text);
    }

    /// <summary>Replaces the contents with the first count bytes.</summary>
    public void SetBytes(byte[] bytes, int count) {
      Clear();
      AppendBytes(bytes, count);
    }

    public void SetBytes(string text, int count) {
      SetBytes(Bytes(text), Math.Min(count, Bytes(text).Length));
    }

    public void Append(string text) {
      byte[] bytes = Bytes(text);
      Put(bytes, 0, bytes.Length);
    }

    public void AppendBytes(byte[] bytes, int count) {
      Put(bytes, 0, count);
    }

    public void AppendBytes(byte[] bytes) {
      if (bytes != null) Put(bytes, 0, bytes.Length);
    }

    /// <summary>Whether the text ends with the value.</summary>
    public bool EndsWith(string value) {
      return GetText().EndsWith(value ?? "", StringComparison.Ordinal);
    }

    /// <summary>The index of the value in the text, or -1.</summary>
    public int IndexOf(string value) {
      return GetText().IndexOf(value ?? "", StringComparison.Ordinal);
    }

    /// <summary>Keeps only the text from start to end.</summary>
    public void KeepRange(int start, int end) {
      string text = GetText();
      SetText(text.Substring(start, Math.Min(end, text.Length) - start));
    }

    /// <summary>Drops the first count characters of the text.</summary>
    public void RemoveLeadingChars(int count) {
      string text = GetText();
      SetText(count >= text.Length ? "" : text.Substring(count));
    }

    /// <summary>Drops the first count bytes.</summary>
    public void RemoveLeadingBytes(int count) {
      count = Math.Min(count, length);
      Buffer.BlockCopy(data, count, data, 0, length - count);
      length -= count;
    }
  }
}
