namespace PaymentGateway {
  /// <summary>
  /// Matches a host name against a certificate name that may hold wildcards: each '*' stands
  /// for any run of characters within one label (it never matches a '.').
  /// </summary>
  internal static class PatternMatcher {
    public static bool IsMatch(string host, string pattern, bool ignoreCase) {
      if (host == null || pattern == null) return false;
      string regex = "^" + System.Text.RegularExpressions.Regex.Escape(pattern).Replace("\\*", "[^.]*") + "$";
      System.Text.RegularExpressions.RegexOptions options = ignoreCase ? System.Text.RegularExpressions.RegexOptions.IgnoreCase : System.Text.RegularExpressions.RegexOptions.None;
      return System.Text.RegularExpressions.Regex.IsMatch(host, regex, options | System.Text.RegularExpressions.RegexOptions.CultureInvariant);
    }
  }
}
