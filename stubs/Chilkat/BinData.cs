// Stands in for Chilkat's BinData: a growable byte buffer filled from encoded text.
using System.Collections.Generic;

namespace Chilkat
{
    public class BinData
    {
        private readonly List<byte> _data = new List<byte>();

        public int NumBytes { get { return _data.Count; } }

        public bool AppendEncoded(string encoded, string encoding)
        {
            try { _data.AddRange(Encoder.Decode(encoded, encoding)); return true; }
            catch (System.FormatException) { return false; }
        }

        public bool AppendBinary(byte[] data) { _data.AddRange(data); return true; }

        public byte[] GetBinary() { return _data.ToArray(); }

        public string GetEncoded(string encoding) { return Encoder.Encode(_data.ToArray(), encoding); }
    }
}
