using System;

namespace PaymentGateway{
    /// <summary>
    /// A StringTokenizer splits strings into "tokens", usually words.
    /// </summary>
    internal sealed class StringTokenizer2 : ForwardEnumerator{
        /// <summary>
        /// The tokenizer keeps its own position, separate from the base enumerator's.
        /// </summary>
        private String text;	// string to tokenize
        private int position;		// current position
        private String delimiters;	// contains delimiters
        private int length;		// length of string text
        private bool returnDelimiters;		// true if delimiters are tokens
        private int nextPosition;  		// used by PrepareNext()
        private bool delimitersChanged;		// used by internal logic
        /// <summary>
        /// Any character above this cannot be a delimiter, a cheap second test alongside IndexOf.
        /// </summary>
        private char maxDelimiter;  	// highest delimiter character, or 0 if none

        /// <summary>
        /// Construct a StringTokenizer with all tokens returned as Strings.
        /// </summary>
        internal StringTokenizer2(String input, String delimiterSet, bool returnDelims) {
            position = 0;
            nextPosition = -1;
            delimitersChanged = false;
            if(input == null)
                input = "";
            text = input;
            length = input.Length;
            delimiters = delimiterSet;
            returnDelimiters = returnDelims;
            ComputeMaxDelimiter();
        }

        /// <summary>Construct a StringTokenizer with the given delimiters.
        /// Delimiters are not returned as tokens.</summary>
        internal StringTokenizer2(String input, String delimiterSet) : this(input, delimiterSet, false){
        }

        /// <summary>
        /// Construct a StringTokenizer using the delimiter set " \t\n\r\f".
        /// </summary>
        internal StringTokenizer2(String input) : this(input, " \t\n\r\f", false){
        }

        /// <summary>
        /// Skips delimiters starting at position start and returns the position of the next nondelimiter character at or
        ///  after that position.
        /// </summary>
        private int SkipDelimiters(int start) {
            if (delimiters == null)
                throw new NullReferenceException();
            int current = start;
            // When delimiters are returned as tokens nothing is skipped, so each delimiter becomes
            // its own one-character token.
            while(!returnDelimiters && current < length && delimiters.IndexOf(text[current]) >= 0 && text[current] <= maxDelimiter) {
                current++;
            }
            return current;
        }

        /// <summary>
        /// Skips ahead from position start and returns the position of the next delimiter character.
        /// </summary>
        private int ScanToken(int start) {
            int current = start;
            while(current < length && (delimiters.IndexOf(text[current]) < 0 || text[current] > maxDelimiter)) {
                current++;
            }
            // A delimiter right at the start becomes a one-character token; e.g. "a,b" with ","
            // yields "a", ",", "b".
            if(returnDelimiters && start == current && (delimiters.IndexOf(text[current]) >= 0 && text[current] <= maxDelimiter)) current++;
            return current;
        }

        /// <summary>
        /// Tests if there are more tokens available from this tokenizer's string.
        /// </summary>
        internal bool PrepareNext() {
            // The found start is cached in nextPosition so the next NextToken need not rescan.
            nextPosition = SkipDelimiters(position);
            return (nextPosition < length);
        }

        /// <summary>
        /// Returns the next token from this string tokenizer.
        /// </summary>
        internal String NextToken() {
            // The cached start from PrepareNext is used only when it is set and the delimiters
            // have not changed.
            position = (nextPosition >= 0 && !delimitersChanged) ? nextPosition : SkipDelimiters(position);
            delimitersChanged = false;
            nextPosition = -1;
            // Calling past the last token throws a bare Exception.
            if(position >= length) throw new Exception();
            int start = position;
            position = ScanToken(position);
            return text.Substring(start, position - start);
        }

        /// <summary>
        /// An empty or null delimiter set gives '\0', so no character passes the upper-bound test.
        /// </summary>
        private void ComputeMaxDelimiter() {
            if(delimiters == null) {
                maxDelimiter = '\0';
                return;
            }
            char max = '\0';
            for(int i = 0; i < delimiters.Length; i++) {
                char c = delimiters[i];
                if(max < c) {
                    max = c;
                }
            }
            maxDelimiter = max;
        }

        /// <summary>
        /// Each call rescans from the current position, so repeated calls do not advance.
        /// </summary>
        public override bool HasNext() { 
          return PrepareNext(); 
        } 

        public override Object Next() { 
          return NextToken(); 
        }
    }
}
