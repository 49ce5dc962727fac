using System;
using System.Globalization;

namespace PaymentGateway {
  /// <summary>
  /// Converts a date between the host's DateFormat and a gateway's date format (.NET custom
  /// format patterns; upper-case Y and D are read as year and day).
  /// </summary>
  internal class DateConverter {
    private DateTime date;

    private static string Pattern(string format) {
      return (format ?? "").Replace('Y', 'y').Replace('D', 'd');
    }

    /// <summary>Reads text written in format; throws when it does not match.</summary>
    public void Parse(string text, string format) {
      date = DateTime.ParseExact(text, Pattern(format), CultureInfo.InvariantCulture);
    }

    /// <summary>Writes the date in format to output.</summary>
    public void Format(TextBuffer output, string format) {
      output.Set(date.ToString(Pattern(format), CultureInfo.InvariantCulture));
    }
  }
}
