/*
 * Reads compressed input least significant bit first. SetInput attaches a byte array and keeps any
 * unread bytes from the previous one. PeekBits refills a bit buffer from the array and returns -1
 * when too few bits remain, and DropBits consumes bits. The array portion is kept at an even byte
 * count so refills can take two bytes at a time. AlignToByte and CopyBytes serve byte-aligned
 * reads such as OutputWindow.FillFrom.
 */
using System;

namespace PaymentGateway {
    internal sealed class InputBuffer
    {
        private int position = 0;
        private int end = 0;
        private int bitBuffer = 0;
        private int bitCount = 0;
        private byte[] buffer;
        public InputBuffer() {}
        /// <summary>
        /// Unread bytes from the previous array are copied ahead of the new data. An odd count
        /// moves one byte into bitBuffer. Example: offset 0 and count 5 leave byte 0 in the bit
        /// buffer, with position 1 and end 5.
        /// </summary>
        public void SetInput(byte[] data, int offset, int count)
        {
            if (position < end)
            {
                byte[] buf = new byte[count + end - position];
                TimeHelper.SafeCopy(this.buffer, position, buf, 0, (end - position));
                TimeHelper.SafeCopy(data, offset, buf, (end - position), count);
                offset = 0;
                count = buf.Length;
                data = buf;
            }
            int limit = offset + count;
            if ((offset < 0) || (limit > data.Length) || (offset > limit))
            {
                throw new CodedException(199, "Argument out of range");
            }
            if ((count & 1) > 0)
            {
                bitBuffer |= (data[offset++] & 255) << bitCount;
                bitCount += 8;
            }
            this.buffer = data;
            position = offset;
            end = limit;
        }
        /// <summary>
        /// Refills at most once per call, adding one byte only at the array's last byte and two
        /// bytes otherwise. It returns -1 without consuming anything, so the caller can retry after
        /// more input.
        /// </summary>
        public int PeekBits(int count)
        {
            if (bitCount < count)
            {
                if (position == end)
                {
                    return -1;
                }
                else if (position == (end - 1))
                {
                    if ((bitCount + 8) < count)
                    {
                        return -1;
                    }
                    bitBuffer |= (this.buffer[position++] & 255) << bitCount;
                    bitCount += 8;
                }
                else
                {
                    bitBuffer |= ((this.buffer[position++] & 255) | ((this.buffer[position++] & 255) << 8)) << bitCount;
                    bitCount += 16;
                }
            }
            return bitBuffer & ((1 << count) - 1);
        }
        /// <summary>
        /// Assumes count is no more than AvailableBits, as after a successful PeekBits.
        /// </summary>
        public void DropBits(int count)
        {
            bitBuffer >>= count;
            bitCount -= count;
        }
        /// <summary>
        /// Returns -1 and consumes nothing when the bits are not yet available.
        /// </summary>
        public int ReadBits(int count)
        {
            int value = PeekBits(count);
            if (value != -1)
            {
                DropBits(count);
            }
            return value;
        }
        public int TakeBits(int count)
        {
            int value = PeekBits(count);
            if (value != -1)
            {
                DropBits(count);
            }
            return value;
        }
        public int AvailableBits()
        {
            return bitCount;
        }
        public int AvailableBytes()
        {
            // Whole bytes still in the bit buffer count alongside the unread array bytes.
            return (end - position) + (bitCount >> 3);
        }
        /// <summary>
        /// Discards the 0-7 bits up to the next byte boundary.
        /// </summary>
        public void AlignToByte()
        {
            bitBuffer >>= (bitCount & 7);
            bitCount &= ~7;
        }
        public bool IsAtEnd()
        {
            return position == end;
        }
        /// <summary>
        /// Expects byte alignment. It first drains whole bytes from bitBuffer, then copies up to
        /// the number of array bytes left, so it may return less than length.
        /// </summary>
        public int CopyBytes(byte[] output, int offset, int length)
        {
            int copied = 0;
            while(bitCount > 0 && length > 0)
            {
                output[offset++] = ((System.Byte)(bitBuffer));
                bitBuffer >>= 8;
                bitCount -= 8;
                length--;
                copied++;
            }
            if (length == 0)
            {
                return copied;
            }
            int available = (end - position);
            if (length > available)
                length = available;
            TimeHelper.SafeCopy(this.buffer, position, output, offset, length);
            position += length;
            // If the unread remainder is odd, one byte moves into bitBuffer to restore the even
            // count PeekBits relies on.
            if (((position - end) & 1) != 0)
            {
                bitBuffer = this.buffer[position++] & 255;
                bitCount = 8;
            }
            return copied + length;
        }
    }
}
