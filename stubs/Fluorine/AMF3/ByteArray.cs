// Stands in for com.TheSilentGroup.Fluorine.AMF3.ByteArray (Fluorine AMF remoting): the AS3 ByteArray read as a stream.
using System.IO;

namespace com.TheSilentGroup.Fluorine.AMF3
{
    public class ByteArray
    {
        private readonly MemoryStream _stream;

        public ByteArray() { _stream = new MemoryStream(); }

        public ByteArray(byte[] bytes) { _stream = new MemoryStream(bytes ?? new byte[0]); }

        public long Length { get { return _stream.Length; } }

        public long Position { get { return _stream.Position; } set { _stream.Position = value; } }

        /// <summary>Reads the next byte and moves on; throws at the end as the AS3 class does.</summary>
        public byte ReadByte()
        {
            int b = _stream.ReadByte();
            if (b < 0) throw new EndOfStreamException();
            return (byte)b;
        }

        public byte[] ToArray() { return _stream.ToArray(); }
    }
}
