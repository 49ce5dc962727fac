/*
 * Keeps a growable byte buffer whose content is its first length bytes, with the rest of the array
 * as spare room. Assign and the SetOr methods replace the content, Append methods add to the end
 * through EnsureCapacity, and RemoveRange shifts later bytes down; all of them return the builder
 * for chaining. Text goes in and out through BufferUtil using encodingName, which SetEncoding
 * changes for later calls. Static helpers search and compare plain arrays, and the instance
 * wrappers run the same searches over the filled part only.
 */
using System;
using PaymentGateway;

namespace PaymentGateway {
    internal sealed partial class ByteArrayBuilder {
        /// <summary>
        /// Backing array; only indexes below length hold content, and growth or Assign may replace
        /// it with a new array.
        /// </summary>
        private byte[] buffer;
        private int length;
        /// <summary>
        /// Size Reset reallocates to; -1, which every constructor sets, makes Reset keep the
        /// current array.
        /// </summary>
        private int resetCapacity;

        private string encodingName = BufferUtil.GetDefaultEncoding().WebName;
        private bool collectOnGrow = false;

        internal ByteArrayBuilder() {
            buffer = new byte[256];
            resetCapacity = -1;
        }

        internal ByteArrayBuilder(byte[] data) : this(data, 0, data.Length) {
        }

        /// <summary>
        /// Starts with a 256-byte array, which Assign replaces when count is 256 or more.
        /// </summary>
        internal ByteArrayBuilder(byte[] data, int offset, int count) {
            buffer = new byte[256];
            resetCapacity = -1;
            Assign(data, offset, count);
        }

        internal ByteArrayBuilder SetEncoding(string name) {
            encodingName = name;
            return this;
        }

        /// <summary>
        /// Empties the content by zeroing length; old bytes stay in the array until later writes
        /// overwrite them.
        /// </summary>
        internal void Reset() {
            length = 0;
            if (resetCapacity != -1 && buffer.Length != resetCapacity) buffer = new byte[resetCapacity];
        }

        internal ByteArrayBuilder Assign(byte[] data, int offset, int count) {
            // The current array is reused only when it is strictly larger than count, so a count
            // equal to its size still takes the CopyRange array.
            if (buffer.Length > count) {
                TimeHelper.SafeCopy(data, offset, buffer, 0, count);
            } else {
                buffer = BufferUtil.CopyRange(data, offset, count);
            }
            length = count;
            return this;
        }

        internal ByteArrayBuilder AssignPrefix(byte[] data, int count) {
            return Assign(data, 0, count);
        }

        internal ByteArrayBuilder AssignAll(byte[] data) {
            return AssignPrefix(data, data.Length);
        }

        internal ByteArrayBuilder AssignText(string text) {
            return AssignAll(BufferUtil.GetEncodedBytes(text, encodingName));
        }

        internal ByteArrayBuilder SetOrAppend(byte[] data) {
            return length == 0 ? AssignAll(data) : Append(data);
        }

        internal ByteArrayBuilder SetOrAppendRange(byte[] data, int start, int end) {
            // end is exclusive, as in AppendRange, so the count is end - start.
            return length == 0 ? Assign(data, start, end - start) : AppendRange(data, start, end);
        }

        internal ByteArrayBuilder AppendText(string text) {
            return Append(BufferUtil.GetEncodedBytes(text, encodingName));
        }

        internal ByteArrayBuilder Append(byte[] data) {
            return AppendRange(data, 0, data.Length);
        }

        internal ByteArrayBuilder AppendRange(byte[] data, int start, int end) {
            // A null array adds nothing and still returns the builder.
            if (data != null) {
                int count = end - start;
                EnsureCapacity(count);
                TimeHelper.SafeCopy(data, start, buffer, length, count);
                length += count;
            }
            return this;
        }

        internal ByteArrayBuilder AppendInt32(int value) {
            return Append(BufferUtil.IntToBytes(value));
        }

        internal ByteArrayBuilder AppendByte(byte value) {
            EnsureCapacity(1);
            buffer[length++] = value;
            return this;
        }

        /// <summary>
        /// Moves the bytes from end up to length down to start, dropping start to end; e.g. length
        /// 10, start 2, end 5 moves bytes 5..9 to 2..6 and leaves length 7. Empty, negative or
        /// out-of-range spans are ignored.
        /// </summary>
        internal ByteArrayBuilder RemoveRange(int start, int end) {
            if (0 <= start && start < end && length >= end) {
                TimeHelper.SafeCopy(buffer, end, buffer, start, length - end);
                length -= end - start;
            }
            return this;
        }

        internal ByteArrayBuilder RemoveFrom(int start) {
            return RemoveRange(start, length);
        }

        /// <summary>
        /// Grows to a quarter above what is needed so repeated appends reallocate less often; e.g.
        /// length 250 plus 10 needs 260, more than 256, so the new array holds 325 and the 250
        /// filled bytes are copied.
        /// </summary>
        private void EnsureCapacity(int extra) {
            int required = length + extra;
            if (buffer.Length < required) {
                byte[] grown = new byte[required + required / 4];
                TimeHelper.SafeCopy(buffer, 0, grown, 0, length);
                buffer = grown;
                if (collectOnGrow) GC.Collect();
            }
        }

        internal static bool StartsWith(byte[] data, byte[] prefix) {
            if (data.Length < prefix.Length) return false;
            for (int i = 0; i < prefix.Length; i++) {
                if (data[i] != prefix[i]) return false;
            }
            return true;
        }

        internal static bool EndsWith(byte[] data, byte[] suffix) {
            if (data.Length < suffix.Length) return false;
            for (int i = 1; i <= suffix.Length; i++) {
                if (data[data.Length - i] != suffix[suffix.Length - i]) {
                    return false;
                }
            }
            return true;
        }

        internal static int FindFirst(byte[] data, byte[] pattern, int start, int end) {
            // limit is one past the last start where the pattern still fits before end; e.g. end
            // 10 with a 3-byte pattern gives limit 8, so pos 7 checks bytes 7..9. An empty pattern
            // returns -1.
            int limit = end - pattern.Length + 1;
            if (pattern.Length == 0 || limit < 0) return -1;
            var first = pattern[0];
            for (int pos = start; pos < limit; pos++) {
                if (data[pos] == first) {
                    int k;
                    for (k = 1; k < pattern.Length; k++) {
                        if (data[pos + k] != pattern[k]) break;
                    }
                    if (k == pattern.Length) return pos;
                }
            }
            return -1;
        }

        internal static int FindFirstBytes(byte[] data, byte[] pattern) {
            return FindFirst(data, pattern, 0, data.Length);
        }

        internal int IndexOfFrom(byte[] pattern, int start) {
            return FindFirst(buffer, pattern, start, length);
        }

        internal int IndexOfInBuffer(byte[] pattern) {
            return FindFirst(buffer, pattern, 0, length);
        }

        /// <summary>
        /// start is the last index the search may cover and stop its exclusive lower bound; start
        /// moves back so the whole pattern fits, e.g. 10 bytes and a 3-byte pattern try positions 7
        /// down to 0 with stop -1.
        /// </summary>
        internal static int FindLast(byte[] data, byte[] pattern, int start, int stop) {
            start -= pattern.Length - 1;
            if (start < 0) {
                return -1;
            }
            var first = pattern[0];
            for (int pos = start; pos > stop; pos--) {
                if (data[pos] == first) {
                    int k;
                    for (k = 1; k < pattern.Length; k++) {
                        if (data[pos + k] != pattern[k]) break;
                    }
                    if (k == pattern.Length) return pos;
                }
            }
            return -1;
        }

        internal static int FindLastBytes(byte[] data, byte[] pattern) {
            return FindLast(data, pattern, data.Length - 1, -1);
        }

        internal int FindLastInBuffer(byte[] pattern) {
            // Passing length - 1 keeps the search inside the filled part.
            return FindLast(buffer, pattern, length - 1, -1);
        }

        internal byte GetByte(int index) {
            return buffer[index];
        }

        internal byte[] ToArray() {
            byte[] result = new byte[length];
            TimeHelper.SafeCopy(buffer, 0, result, 0, length);
            return result;
        }

        internal byte[] Slice(int start, int end) {
            byte[] result = new byte[end - start];
            TimeHelper.SafeCopy(buffer, start, result, 0, end - start);
            return result;
        }

        internal byte[] SliceFrom(int start) {
            return Slice(start, length);
        }

        internal int GetLength() {
            return length;
        }

        /// <summary>
        /// Returns the live array, not a copy; it can be longer than GetLength, and later growth or
        /// Assign can swap it out.
        /// </summary>
        internal byte[] GetBuffer() {
            return buffer;
        }

        internal static bool ContentEquals(byte[] first, byte[] second) {
            // Two null arrays also count as unequal.
            if (first == null || second == null || first.Length != second.Length) return false;
            for (int i = 0; i < first.Length; i++) {
                if (first[i] != second[i]) return false;
            }
            return true;
        }

        internal static bool RangeEquals(byte[] first, int firstOffset, byte[] second, int secondOffset, int count) {
            if (first == null || second == null) {
                return false;
            }
            // Negative offsets are clamped to 0 instead of failing.
            if (firstOffset < 0) {
                firstOffset = 0;
            }
            if (secondOffset < 0) {
                secondOffset = 0;
            }
            // A range shorter than count on either side gives false.
            if (first.Length - firstOffset < count || second.Length - secondOffset < count) {
                return false;
            }
            for (int i = 0; i < count; i++) {
                if (first[firstOffset + i] != second[secondOffset + i]) {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Unlike ToEncodedText, this does not pass encodingName to BufferUtil.
        /// </summary>
        public string ToText() {
            return BufferUtil.GetStringRange(buffer, 0, length);
        }

        public string ToEncodedText() {
            return BufferUtil.DecodeRange(buffer, 0, length, encodingName);
        }
    }
}
