/*
 * Converts text into a boxed date or number, returning DBNull.Value instead whenever the text is
 * empty or does not parse as that type.
 */
using System;
using System.Web;
using MELVOTRO;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using System.Dynamic;
namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        /// <summary>
        /// The string must not be null, because s.Length is read before parsing, and dates are
        /// parsed by the current culture's formats.
        /// </summary>
        internal static object ToDateOrNull(string s)
        {
            DateTime d;
            return s.Length > 0 && DateTime.TryParse(s, out d) ? (object)d : DBNull.Value;
        }
        internal static object ToIntOrNull(string s)
        {
            int i;
            return s.Length > 0 && int.TryParse(s, out i) ? (object)i : DBNull.Value;
        }
        /// <summary>
        /// Out-of-range text also gives DBNull, so "40000" yields DBNull rather than a short.
        /// </summary>
        internal static object ToShortOrNull(string s)
        {
            short i;
            return s.Length > 0 && short.TryParse(s, out i) ? (object)i : DBNull.Value;
        }
        /// <summary>
        /// Only 0 to 255 parse, so "-1" or "256" give DBNull.
        /// </summary>
        internal static object ToByteOrNull(string s)
        {
            byte i;
            return s.Length > 0 && byte.TryParse(s, out i) ? (object)i : DBNull.Value;
        }
        internal static object ToDecimalOrNull(string s)
        {
            decimal i;
            return s.Length > 0 && decimal.TryParse(s, out i) ? (object)i : DBNull.Value;
        }
    }
}
