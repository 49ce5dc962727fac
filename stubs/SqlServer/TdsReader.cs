// Plain stand-in for Microsoft SQL Server: reads the fields of a client message (little-endian numbers, UCS-2 text, ALL_HEADERS).
using System;
using System.IO;
using System.Text;

namespace SqlServer
{
    public class TdsReader
    {
        private const ushort TransactionDescriptorHeader = 2;
        private readonly byte[] _data;

        public TdsReader(byte[] data)
        {
            _data = data;
        }

        public int Position { get; set; }

        public int Remaining
        {
            get { return _data.Length - Position; }
        }

        public byte ReadByte()
        {
            Need(1);
            return _data[Position++];
        }

        public ushort ReadUInt16()
        {
            Need(2);
            ushort value = BitConverter.ToUInt16(_data, Position);
            Position += 2;
            return value;
        }

        public uint ReadUInt32()
        {
            Need(4);
            uint value = BitConverter.ToUInt32(_data, Position);
            Position += 4;
            return value;
        }

        public ulong ReadUInt64()
        {
            Need(8);
            ulong value = BitConverter.ToUInt64(_data, Position);
            Position += 8;
            return value;
        }

        /// <summary>Reads chars UCS-2 characters.</summary>
        public string ReadUnicode(int chars)
        {
            Need(chars * 2);
            string value = Encoding.Unicode.GetString(_data, Position, chars * 2);
            Position += chars * 2;
            return value;
        }

        /// <summary>A B_VARCHAR: a byte of length in characters, then the characters.</summary>
        public string ReadBVarChar()
        {
            return ReadUnicode(ReadByte());
        }

        /// <summary>UCS-2 text at a LOGIN7 offset and length (in characters), read without moving.</summary>
        public string UnicodeAt(int offset, int chars)
        {
            if (offset + chars * 2 > _data.Length) return "";
            return Encoding.Unicode.GetString(_data, offset, chars * 2);
        }

        /// <summary>Reads the ALL_HEADERS block that begins a batch, RPC or transaction request (TDS 7.2 and later) and
        /// returns its transaction descriptor (0: none, the request runs outside a transaction).</summary>
        public ulong ReadAllHeaders()
        {
            int start = Position;
            uint total = ReadUInt32();
            ulong descriptor = 0;
            while (Position < start + total)
            {
                int headerStart = Position;
                uint length = ReadUInt32();
                ushort type = ReadUInt16();
                if (type == TransactionDescriptorHeader) descriptor = ReadUInt64();
                if (length < 6) throw new InvalidDataException("ALL_HEADERS header length " + length);
                Position = headerStart + (int)length;
            }
            Position = start + (int)total;
            return descriptor;
        }

        public void Skip(int count)
        {
            Need(count);
            Position += count;
        }

        private void Need(int count)
        {
            if (count < 0 || Position + count > _data.Length) throw new InvalidDataException("message ends early");
        }
    }
}
