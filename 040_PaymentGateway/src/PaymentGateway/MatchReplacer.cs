/*
 * Walks a precomputed MatchCollection over an input string, tracking where the current match
 * starts and ends and where the previous one ended, and builds replacement output into a
 * TextBuffer2. Reset rewinds to the first match and records in hasMatch whether any match exists;
 * MoveNext advances, and ReplaceAll and Replace drive both.
 */
using System.Text.RegularExpressions;
using System;

namespace PaymentGateway{
    internal sealed class MatchReplacer{
        private Match currentMatch;
        private MatchCollection matches;
        private int matchIndex, matchStart, matchEnd, previousEnd;
        private bool hasMatch;
        private string input;

        public MatchReplacer(string text, MatchCollection matchCollection){
            input = text;
            matches = matchCollection;
            Reset();
        }

        public bool HasMatch(){
            return hasMatch;
        }

        /// <summary>
        /// Before advancing, matchEnd is saved into previousEnd, so for the matches "1" and "22" in
        /// "a1b22c" the second step leaves previousEnd 2, matchStart 3 and matchEnd 5.
        /// </summary>
        public bool MoveNext(){
            var found = false;
            if(matches != null){
                found = matchIndex < matches.Count;
                if(found){
                    currentMatch = matches[matchIndex++];
                    previousEnd = matchEnd;
                    matchStart = currentMatch.Index;
                    matchEnd = matchStart + currentMatch.Length;
                } else {
                    currentMatch = null;
                }
            }
            return found;
        }

        public string GetGroup(int group){
            return currentMatch.Groups[group].Value;
        }

        public void Reset(){
            matchIndex = 0;
            currentMatch = null;
            matchStart = matchEnd = previousEnd = 0;
            hasMatch = MoveNext();
        }
        public String GetTextBeforeMatch(){
            return BufferUtil.Substring(input, previousEnd, matchStart);
        }

        /// <summary>
        /// Match.Result expands substitution tokens such as $1 against the current match's groups.
        /// </summary>
        public void AppendReplacement(TextBuffer2 buffer, string replacement){
            buffer.AppendString(currentMatch.Result(replacement));
        }

        public String GetTail(){
            return BufferUtil.SubstringFrom(input, matchEnd);
        }

        /// <summary>
        /// Appends the text before the first match, then one expanded replacement per match, then
        /// the text after the last match, and finally calls Reset so the replacer can be reused.
        /// </summary>
        public void ReplaceAll(TextBuffer2 buffer, String replacement){
            Reset();
            buffer.AppendString(GetTextBeforeMatch());
            do{
                AppendReplacement(buffer, replacement);
            }
            while(MoveNext());
            buffer.AppendString(GetTail());
            Reset();
        }

        public String Replace(String replacement){
            var buffer = new TextBuffer2();
            ReplaceAll(buffer, replacement);
            return buffer.ToText();
        }
    }
}
