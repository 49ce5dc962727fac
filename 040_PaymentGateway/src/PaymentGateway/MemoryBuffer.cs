/*
 * Uses the default StreamBuffer memory stream, and Reset empties it and rewinds to zero so later
 * writes start fresh.
 */
namespace PaymentGateway{
    internal sealed class MemoryBuffer : StreamBuffer{
        public long GetLength(){
            return stream.Length;
        }

        public byte[] GetBytes(){
            return ToArray2();
        }

        public void Reset() {
          stream.Position = 0;
          stream.SetLength(0);
        }
    }
}
