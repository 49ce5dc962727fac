/*
 * Holds a pattern and RegexOptions built from integer flags; Match runs Regex.Matches over the
 * input and hands input and matches to MatchReplacer, and the static Replace returns the input
 * unchanged when nothing matches.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using PaymentGateway;

namespace PaymentGateway {
    internal sealed class RegexUtil {
        public RegexUtil(string pattern) : this(pattern, 0) {
        }

        private RegexOptions options = RegexOptions.None;

        private string pattern = "";

        public RegexUtil(string pattern, int flags) {
            options = RegexOptions.None;
            // Bit 1 takes precedence over bit 2, so flags 3 give Singleline only and flags 5 give
            // Singleline with IgnoreCase; CultureInvariant is always added.
            if ((flags & 1) == 1) {
                options |= RegexOptions.Singleline;
            } else if ((flags & 2) == 2) {
                options |= RegexOptions.Multiline;
            }
            if ((flags & 4) == 4) {
                options |= RegexOptions.IgnoreCase;
            }
            options |= RegexOptions.CultureInvariant;
            this.pattern = pattern;
        }

        public MatchReplacer Match(string input) {
            return new MatchReplacer(input, Regex.Matches(input, pattern, options));
        }

        public static string Replace(string input, string pattern, string replacement) {
            RegexUtil regex = new RegexUtil(pattern, 0);
            MatchReplacer matcher = regex.Match(input);
            if (!matcher.HasMatch()) {
                return input;
            }
            return matcher.Replace(replacement);
        }
    }
}
