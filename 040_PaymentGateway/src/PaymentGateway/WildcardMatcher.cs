/*
 * Matches text against a wildmat pattern: '*' matches any run of characters, '?' matches one
 * character, '[...]' matches a set or range, and '\' makes the next character literal. IsMatch
 * turns both strings into arrays, and MatchChars walks them with indexes t and p, recursing at
 * each '*'.
 */
using System;

namespace PaymentGateway {
	
	
	/// <summary>
	/// Wildmat class.
	/// </summary>
	internal sealed class WildcardMatcher {
		public static bool IsMatch(String Text, String Pattern, bool CaseInsensitive) {
			return MatchChars(Text.ToCharArray(), 0, Pattern.ToCharArray(), 0, CaseInsensitive);
		}
		
		public static bool MatchChars(char[] text, int t, char[] pattern, int p, bool CaseInsensitive) {
			//valid pattern processing
			while (true) {
				if (pattern.Length == p) {
					return text.Length == t;
				}
				
				//mismatched length
				if (text.Length == t && pattern[p] != '*') {
						return false;
				}
				
				if (pattern[p] == '*') {
					p++;
					if (pattern.Length == p)
						return true;
					// Tries the rest of the pattern at each later text position. For 'a*c' on
					// 'abbc', the attempts at 'b' and 'b' fail and the attempt at 'c' succeeds.
					for (;true;) {
						if (MatchChars(text, t, pattern, p, CaseInsensitive))
							return true;
						if (text.Length == t)
							return false;
						t++;
					}
				}

				if (pattern[p] == '?') {
					p++;
					t++;
					continue;
				}
				
				if (pattern[p] == '[') {
					p++;
					while (true) {
						if (pattern.Length == p || pattern[p] == ']')
							return false;
						if (pattern[p] == text[t])
							break;
						// A range accepts either order, so [a-c] and [c-a] both match 'b'.
						if (pattern.Length > p+1 && pattern[p+1] == '-') {
							if (pattern.Length <= p+2)
								return false;
							char c = pattern[p+2];
							if (pattern[p] <= text[t] &&
							    c >= text[t])
								break;
							if (pattern[p] >= text[t] &&
							    c <= text[t])
								break;
							p += 2;
						}
						p++;
					}
					// After a hit, skips to the closing ']'. If there is none, p steps back so the
					// following p++ lands on the pattern end.
					while (pattern.Length == p || pattern[p] != ']') {
						if (pattern.Length == p) {
							p--;
							break;
						}
						p++;
					}
					p++;
					t++;
					continue;
				}

				if (pattern[p] == '\\') {
						p++;
						if (pattern.Length == p)
							return false;
				}

				char p1 = pattern[p];
				char p2 = text[t];
				
				if (CaseInsensitive) {
					p1 = Char.ToUpper(p1);
					p2 = Char.ToUpper(p2);
				}
				
				if (p1 != p2) {
						return false;
				}

				p++;
				t++;
			}
		}
	}
}
