// Plain stand-in for Microsoft SQL Server: the TDS packet layer of one connection (8-byte headers, messages of several packets).
using System;
using System.IO;

namespace SqlServer
{
    /// <summary>Reads the client's messages, joining the packets up to the one marked end of message, and writes
    /// replies cut into packets of the size agreed at login.</summary>
    public class TdsChannel
    {
        public const byte StatusEndOfMessage = 0x01;
        public const byte StatusResetConnection = 0x08;
        public const byte StatusResetConnectionKeepTransaction = 0x10;
        private const int HeaderSize = 8;
        private readonly Stream _stream;
        private readonly ushort _spid;
        private byte _packetId;

        public TdsChannel(Stream stream, int spid)
        {
            _stream = stream;
            _spid = (ushort)spid;
            PacketSize = 4096;
        }

        /// <summary>The largest packet written, header included.</summary>
        public int PacketSize { get; set; }

        /// <summary>Reads one whole message; null when the client has closed the connection. The status is the first
        /// packet's (where the reset-connection flags are).</summary>
        public byte[] ReadMessage(out byte type, out byte status)
        {
            var message = new MemoryStream();
            var header = new byte[HeaderSize];
            type = 0;
            status = 0;
            bool first = true;
            while (true)
            {
                if (!ReadFully(header)) return null;
                int length = header[2] << 8 | header[3];
                if (length < HeaderSize) throw new InvalidDataException("TDS packet length " + length);
                var body = new byte[length - HeaderSize];
                if (!ReadFully(body)) return null;
                message.Write(body, 0, body.Length);
                if (first)
                {
                    type = header[0];
                    status = header[1];
                    first = false;
                }
                if ((header[1] & StatusEndOfMessage) != 0) return message.ToArray();
            }
        }

        /// <summary>Writes a reply of the given packet type (4: tabular result) in as many packets as it takes.</summary>
        public void WriteMessage(byte type, byte[] data)
        {
            int room = PacketSize - HeaderSize;
            int offset = 0;
            do
            {
                int count = Math.Min(room, data.Length - offset);
                bool last = offset + count == data.Length;
                int length = count + HeaderSize;
                var packet = new byte[length];
                packet[0] = type;
                packet[1] = last ? StatusEndOfMessage : (byte)0;
                packet[2] = (byte)(length >> 8);
                packet[3] = (byte)length;
                packet[4] = (byte)(_spid >> 8);
                packet[5] = (byte)_spid;
                packet[6] = ++_packetId;
                Buffer.BlockCopy(data, offset, packet, HeaderSize, count);
                _stream.Write(packet, 0, length);
                offset += count;
            } while (offset < data.Length);
            _stream.Flush();
        }

        private bool ReadFully(byte[] buffer)
        {
            int read = 0;
            while (read < buffer.Length)
            {
                int n = _stream.Read(buffer, read, buffer.Length - read);
                if (n <= 0) return false;
                read += n;
            }
            return true;
        }
    }
}
