using System.IO;

namespace PaymentGateway{
    /// <summary>
    /// A StreamBuffer that reads from a byte array.
    /// </summary>
    internal sealed class ByteArrayStream : StreamBuffer{
        /// <summary>
        /// Constructs a ByteArrayStream from a byte array containing data.
        /// </summary>
        internal ByteArrayStream(byte[] data) : base(new MemoryStream(data)){
        }

        /// <summary>
        /// Constructs a ByteArrayStream wrapping the specified byte subarray.
        /// </summary>
        internal ByteArrayStream(byte[] data, int offset, int count) : base(new MemoryStream(data, offset, count)){
        }
    }
}
