/*
 * Wraps a DateTime and converts between it and text using the en-US culture. Parsing tries the
 * KnownFormats patterns through DateTime.ParseExact and can then shift the result by an hour when
 * its daylight saving state differs from the current time's, depending on a Windows registry
 * setting. Any parse failure becomes CodedException 202. Formatting removes the colon from numeric
 * UTC offsets. The Add methods change the stored value in place and return the same object for
 * chaining.
 */
using System;

using Microsoft.Win32;

namespace PaymentGateway {
internal sealed class DateValue {
    private DateTime value;

public
	static string FormatNow(string format) {
		return new DateValue().Format(format);
	}

    internal static DateTime ParseDate(string text) {
        // Daylight adjustment is on by default.
        return ParseDateAdjusted(text,true);
    }

    internal static DateTime ParseDateAdjusted(string text, bool adjustDaylight) {
        return ParseDateWithFormats(text, KnownFormats, adjustDaylight);
    }

    internal static DateTime ParseDateWithFormats(string text, string[] formats, bool adjustDaylight) {
        DateTime result;
        try {
            result = DateTime.ParseExact(text, formats, UsFormat,
                System.Globalization.DateTimeStyles.AllowWhiteSpaces);
            if (adjustDaylight) {
                try {
                    // The adjustment runs only when this registry key exists and
                    // DisableAutoDaylightTimeSet is not 1; any error in this block is swallowed
                    // and leaves the parsed value unadjusted.
                    RegistryKey key = Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Control\\TimeZoneInformation");
                    if (key != null) {
                        bool disabled = ((int)key.GetValue("DisableAutoDaylightTimeSet", 0) == 1);
                        if (!disabled) {
                            System.TimeZone zone = System.TimeZone.CurrentTimeZone;
                            // E.g. a summer date parsed while the clock is in standard time moves
                            // back one hour; the opposite case moves forward one hour.
                            if (zone.IsDaylightSavingTime(result) && !zone.IsDaylightSavingTime(DateTime.Now)) {
                                result = result.AddHours(-1);
                            }
                            else
                                if (!zone.IsDaylightSavingTime(result) && zone.IsDaylightSavingTime(DateTime.Now)) {
                                        result = result.AddHours(1);
                            }
                        }
                        key.Close();
                    }
                }
                catch {}
            }
        } catch (Exception) {
            // Any ParseExact failure, including text that matches no pattern, is reported as code
            // 202.
            throw new CodedException(202, "Date string is in an unknown format.");
        }
        return result;
    }

	internal static String FormatDateWithOffset(DateTime date, string format) {
		string formatted;
		string result;
		try {
			formatted = date.ToString(format, UsFormat);
			// Joins the hour and minute of numeric offsets, so +05:00 becomes +0500.
			result = RegexUtil.Replace(formatted, "([+-]\\d\\d):(\\d\\d)", "$1$2");
                }
        catch (Exception) {
            throw new CodedException(202, "Could not understand date format string.");
        }

		return result;
	}

    public static DateValue Now() {
        return new DateValue();
    }

    public DateValue() : this(DateTime.Now) {
    }

    public DateValue(DateTime date) {
        value = date;
    }

    public override string ToString() {
        return Format("MM/dd/yyyy HH:mm:ss");
    }

	public string Format(string format) {
		return FormatDateWithOffset(GetDateTime(), format);
	}

    public DateTime GetDateTime() {
        return value;
    }

	public string FormatUtc(string format) {
		return FormatDateWithOffset(value.ToUniversalTime(), format);
	}

    public int GetDay() {
        return value.Day;
    }

    public int GetHour() {
        return value.Hour;
    }

    public int GetMinute() {
        return value.Minute;
    }

    public int GetMonth() {
        return value.Month;
    }

    public int GetSecond() {
        return value.Second;
    }

    public int GetYear() {
        return value.Year;
    }

	/// <summary>
	/// Changes this instance and returns it, so calls can be chained.
	/// </summary>
	public DateValue AddMilliseconds(long milliseconds) {
		value = value.AddMilliseconds(milliseconds);
		return this;
	}

	public DateValue AddSeconds(int seconds) {
		value = value.AddSeconds(seconds);
		return this;
	}

	/// <summary>
	/// Negative, zero or positive as this date is earlier than, equal to or later than the other.
	/// </summary>
	public int CompareTo2(DateValue other) {
		return GetDateTime().CompareTo(other.GetDateTime());
	}

    /// <summary>
    /// A fixed en-US culture keeps day names, month names and AM/PM designators independent of the
    /// machine's culture.
    /// </summary>
    private static System.Globalization.DateTimeFormatInfo UsFormat = (new System.Globalization.CultureInfo("en-US")).DateTimeFormat;
    private static DateTime zeroDate = new DateTime(0);

        /// <summary>
        /// ParseExact accepts the text if any pattern matches; single letters such as R, s, u and G
        /// are standard .NET format specifiers.
        /// </summary>
        public static string[] KnownFormats = {

// rfc822 formats
"ddd, d MMM yy HH:mm:ss zzz", "ddd, d MMM yyyy HH:mm:ss zzz",
"d MMM yy HH:mm:ss zzz", "d MMM yyyy HH:mm:ss zzz", "MM/dd/yyyy HH:mm:ss",

"ddd, d MMM yy HH:mm:ss zz", "ddd, d MMM yyyy HH:mm:ss zz",
"ddd, d MMM yy HH:mm:ss zzz", "ddd, d MMM yyyy HH:mm:ss zzz",
"ddd, d MMM yy HH:mm:ss z", "ddd, d MMM yyyy HH:mm:ss z",

"ddd, dd MMM yyyy HH:mm:ss 'GMT'",

// RFC1123
"dddd, MMMM dd, yyyy h:mm:ss tt",
"dddd, MMMM dd yyyy h:mm tt", "R",

// Sortable with GMT
"s", "U", "u",

// Local computer / international
"G", "g", "F", "f",

// RFC2459
"yyMMddHHmmssZ", "yyyyMMddHHmmssZ",
"yyMMddHHmmsszzzz", "yyyyMMddHHmmsszzzz",

"yyyyMMddHHmmssffff",
"dd-MMM-yyyy HH:mm:ss"
};
} // ~class
} // ~ns
