using System;
using System.IO;

namespace PaymentGateway{
    /// <summary>
    /// Wraps a stream for reading and writing.
    /// </summary>
    internal class StreamBuffer{
        /// <summary>
        /// Constructor to wrap a stream into a StreamBuffer
        /// </summary>
        internal StreamBuffer(System.IO.Stream innerStream){
            stream = innerStream;
        }

        /// <summary>
        /// Constructor to create a StreamBuffer over a new memory stream
        /// </summary>
        internal StreamBuffer() : this(new MemoryStream()){
        }


        /// <summary>
        /// Converting a null buffer gives a null stream and the reverse; each Stream conversion
        /// allocates a new wrapper around the same stream.
        /// </summary>
        public static implicit operator System.IO.Stream(StreamBuffer buffer){
            return buffer != null ? buffer.stream : null;
        }

        public static implicit operator StreamBuffer(System.IO.Stream innerStream) {
            return innerStream == null ? null : new StreamBuffer(innerStream);
        }

        /// <summary>
        /// Returns the whether or not this stream supports setting the write position.
        /// </summary>
        /// <returns>Whether seeking is supported.</returns>
        public virtual bool IsSeekable(){
            return stream.CanSeek;
        }

        /// <summary>
        /// Returns the number of bytes still available in this Stream.
        /// </summary>
        /// <returns>Bytes available.</returns>
        public virtual int RemainingLength(){
            // The mask keeps the low 31 bits so the cast to int stays non-negative; remaining data
            // above 2 GB wraps.
            return (int)(stream.Length - stream.Position & 0x7fffffffL);
        }

        /// <summary>
        /// Moves the current position in this Stream by the specified amount of bytes.
        /// </summary>
        /// <param name="count">The number of bytes to skip.</param>
        /// <returns>The new position in the Stream.</returns>
        public virtual long SeekRelative(long count){
            return stream.Seek(count, SeekOrigin.Current);
        }

        /// <summary>
        /// Reads the next byte from the stream.
        /// </summary>
        /// <returns>The next byte from the stream.</returns>
        public virtual int ReadByte(){
            return stream.ReadByte();
        }

        /// <summary>
        /// Reads bytes from the stream into the whole array.
        /// </summary>
        /// <returns>The number bytes read if Stream has content otherwise -1.</returns>
        public virtual int ReadInto(byte[] buffer){
            return Read(buffer, 0, buffer.Length);
        }

        /// <summary>
        /// Reads bytes from the stream starting at offset until counter is reached.
        /// </summary>
        /// <returns>The number of bytes read if Stream has content otherwise -1.</returns>
        public virtual int Read(byte[] buffer, int offset, int count){
            // End of stream is reported as -1 rather than 0.
            int i = stream.Read(buffer, offset, count);
            return (i == 0) ? -1 : i;
        }

        /// <summary>
        /// Writes the argument string to the stream as bytes.
        /// </summary>
        public virtual void WriteString(String text){
            WriteBytes(BufferUtil.ToBytes(text));
        }

        /// <summary>
        /// Writes a byte to Stream
        /// </summary>
        public virtual void WriteIntAsByte(int value){
            // These single-byte writers keep only the low 8 bits, e.g. 0x141 is written as 0x41.
            stream.WriteByte((byte)value);
        }

        /// <summary>
        /// Writes a byte to Stream
        /// </summary>
        public virtual void WriteLongAsByte(long value){
            stream.WriteByte((byte)value);
        }

        /// <summary>
        /// Writes a char to the Stream
        /// </summary>
        public virtual void WriteCharAsByte(char value){
            stream.WriteByte((byte)value);
        }

        /// <summary>
        /// Writes the specified subarray of bytes to the Stream.
        /// </summary>
        public virtual void WriteRange(byte[] buffer, int offset, int count){
            stream.Write(buffer, offset, count);
        }

        /// <summary>
        /// Writes the whole array to the Stream.
        /// </summary>
        public virtual void WriteBytes(byte[] buffer) { 
            WriteRange(buffer, 0, buffer.Length);
        }

        /// <summary>
        /// Returns the contents of the Stream when it is a memory stream.
        /// </summary>
        /// <returns>Byte array from the Stream, or null.</returns>
        public virtual byte[] ToArray2(){
            // Only a MemoryStream can give its contents; any other stream gives null.
            if(stream is MemoryStream)
                return ((MemoryStream)stream).ToArray();
            else
                return null;
        }

        /// <summary>
        /// Closes the Stream.
        /// </summary>
        public virtual void CloseStream(){
            if(stream != null){
                stream.Close();
            }
        }

        /// <summary>
        /// Writes buffered data without closing the stream.
        /// </summary>
        public virtual void Flush(){
            stream.Flush();
        }

        protected internal Stream stream;
    }
}
