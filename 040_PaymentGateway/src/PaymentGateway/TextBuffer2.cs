/*
 * Wraps a StringBuilder with chainable append, insert, remove and replace operations that mostly
 * return the same buffer, plus byte conversion through BufferUtil. Range methods mix conventions:
 * RemoveRange and ReplaceRange take start and end positions, while Substring takes a start and a
 * length.
 */
using System;
using System.Text;

namespace PaymentGateway{
    internal sealed class TextBuffer2 {
        internal TextBuffer2(String text)
            : this() {
            AppendString(text);
        }

        internal TextBuffer2() {
            builder = new StringBuilder();
        }

        internal TextBuffer2(int capacity) {
            builder = new StringBuilder(capacity);
        }

        internal void Truncate(int length) {
            this.SetLength(length);
        }

        /// <summary>
        /// StringBuilder.Append(byte) writes the number's decimal text, so a byte of 65 appends the
        /// two characters "65" rather than one character.
        /// </summary>
        public TextBuffer2 AppendByte(byte value) {
            builder.Append(value);
            return this;
        }

        public TextBuffer2 AppendObject(Object value) {
            return AppendString(value.ToString());
        }

        public TextBuffer2 AppendBuilder(TextBuffer2 other) {
            return AppendString(other.ToText());
        }

        public TextBuffer2 AppendBytes(byte[] bytes) {
            return AppendBytesRange(bytes, 0, bytes.Length);
        }

        public TextBuffer2 AppendBytesRange(byte[] bytes, int offset, int count) {
            // The bytes are decoded with the encoding from BufferUtil.GetDefaultEncoding.
            builder.Append(BufferUtil.GetDefaultEncoding().GetChars(bytes, offset, count));
            return this;
        }

        public TextBuffer2 AppendString(String text) {
            builder.Append(text);
            return this;
        }

        public TextBuffer2 AppendChar(char value) {
            builder.Append(value);
            return this;
        }

        public TextBuffer2 AppendCharsRange(char[] chars, int offset, int count) {
            builder.Append(chars, offset, count);
            return this;
        }

        /// <summary>
        /// The end is exclusive and is turned into a count: on "abcdef", RemoveRange(1, 4) removes
        /// "bcd" and leaves "aef".
        /// </summary>
        public TextBuffer2 RemoveRange(int start, int end) {
            builder.Remove(start, end - start);
            return this;
        }

        public int GetLength() {
            return builder.Length;
        }

        /// <summary>
        /// A smaller length truncates the text, and a larger one pads it with '\0' characters.
        /// </summary>
        public void SetLength(int length) {
            builder.Length = length;
        }

        public char GetChar(int index) {
            return builder[index];
        }

        public char CharAt(int index) {
            return builder[index];
        }

        public void SetChar(int index, char value) {
            builder[index] = value;
        }

        public byte[] ToBytes() {
            return BufferUtil.ToBytes(ToText());
        }

        public String ToText() {
            return builder.ToString();
        }

        public String Substring(int start, int length) {
            return builder.ToString(start, length);
        }

        /// <summary>
        /// Both searches first build the whole string, so each call costs time proportional to the
        /// buffer length.
        /// </summary>
        public int IndexOf2(String value) {
            return builder.ToString().IndexOf(value);
        }

        public int IndexOfFrom(String value, int startIndex) {
            return builder.ToString().IndexOf(value, startIndex);
        }

        /// <summary>
        /// Acts only when 0 &lt;= start &lt; end &lt;= length; otherwise, including start equal to
        /// end, the buffer is left unchanged without error. On "abcdef", ReplaceRange(1, 3, "Z")
        /// gives "aZdef".
        /// </summary>
        public TextBuffer2 ReplaceRange(int start, int end, String text) {
            if(start >= 0 && start < end && end <= builder.Length) {
                builder.Remove(start, end - start);
                builder.Insert(start, text);
            }
            return this;
        }

        /// <summary>
        /// A null text is inserted as the four characters null rather than being skipped.
        /// </summary>
        public TextBuffer2 InsertText(int index, String text) {
            if (text == null){
                builder.Insert(index, "null");
                return this;
            }
            else{
                builder.Insert(index, text);
                return this;
            }
        }

        public TextBuffer2 InsertChars(int index, params char[] chars) {
            builder.Insert(index, chars);
            return this;
        }

        private System.Text.StringBuilder builder;

    }
}
