/*
 * Circular buffer for decompressed bytes. WriteByte and CopyMatch append literals and
 * back-references, FillFrom copies raw bytes from an InputBuffer, and ReadWindow hands out the
 * oldest unread bytes. used counts bytes written but not yet read, and writePosition wraps through
 * windowMask, so the size must be a power of two. Callers check FreeSpace before writing, since
 * the write methods do not.
 */
using System;

namespace PaymentGateway {
    internal sealed class OutputWindow
    {
        private int windowSize = 0;
        private int windowMask = 0;
        private byte[] window = null;
        private int used = 0;
        private int writePosition = 0;
        public OutputWindow(int size)
        {
            this.windowSize = size;
            windowMask = size - 1;
            window = new byte[size];
        }
        public void WriteByte(int value)
        {
            used++;
            window[writePosition++] = ((System.Byte)(value));
            writePosition &= windowMask;
        }
        private void SlowCopy(int source, int length, int distance)
        {
            for (int h = 0; h < length; h++)
            {
                window[writePosition++] = window[source++];
                writePosition &= windowMask;
                source &= windowMask;
            }
        }
        public void CopyMatch(int length, int distance)
        {
            used += length;
            // Source is distance bytes back, with wrap-around. Example: size 32768, writePosition
            // 10 and distance 20 give 32758.
            int source = writePosition - distance & windowMask;
            int border = this.windowSize - length;
            // The fast path requires that neither the source range nor the destination range wraps
            // past the array end.
            if (source <= border && writePosition < border)
            {
                // A block copy is used only when the ranges do not overlap. With length greater
                // than distance, the bytes are copied one at a time so freshly written bytes
                // repeat. For example, distance 1 and length 5 write one byte five times.
                if (length <= distance)
                {
                    TimeHelper.SafeCopy(window, source, window, writePosition, length);
                    writePosition += length;
                }
                else
                {
                    for (int i = 0; i < length; i++)
                    {
                        window[writePosition++] = window[source + i];
                    }
                }
            }
            else
            {
                // For the wrapping case, both indices are masked after every byte.
                SlowCopy(source, length, distance);
            }
        }
        /// <summary>
        /// The copy is limited by free space and by the available input bytes. It splits at the
        /// array end, and the second part is copied only if the first part was copied in full.
        /// </summary>
        public int FillFrom(InputBuffer input, int length)
        {
            int copied;
            if (this.windowSize - used < length)
            {
                length = this.windowSize - used;
            }
            if (input.AvailableBytes() < length)
            {
                length = input.AvailableBytes();
            }
            int tailSpace = this.windowSize - writePosition;
            if (length > tailSpace)
            {
                copied = input.CopyBytes(window, writePosition, tailSpace);
                if (copied == tailSpace)
                {
                    copied += input.CopyBytes(window, 0, length - tailSpace);
                }
            }
            else
            {
                copied = input.CopyBytes(window, writePosition, length);
            }
            writePosition = writePosition + copied & windowMask;
            used += copied;
            return copied;
        }
        public int FreeSpace()
        {
            return this.windowSize - used;
        }
        public int BytesUsed()
        {
            return used;
        }
        /// <summary>
        /// Copies the oldest length bytes, at most used. copyEnd marks the end of that range, and a
        /// wrapped range copies its part at the array end first. Example: size 16, writePosition 4,
        /// used 6 and length 6 copy window[14..15] and then window[0..3].
        /// </summary>
        public int ReadWindow(byte[] output, int offset, int length)
        {
            int copyEnd = writePosition;
            if (length > used)
            {
                length = used;
            }
            else
            {
                copyEnd = writePosition - used + length & windowMask;
            }
            int count = length;
            int tailLength = length - copyEnd;
            if (tailLength > 0)
            {
                TimeHelper.SafeCopy(window, this.windowSize - tailLength, output, offset, tailLength);
                offset += tailLength;
                length = copyEnd;
            }
            TimeHelper.SafeCopy(window, copyEnd - length, output, offset, length);
            used -= count;
            if (used < 0)
            {
                throw new CodedException(199, "window not filled");
            }
            return count;
        }
    }
}
