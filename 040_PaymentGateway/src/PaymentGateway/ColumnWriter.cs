using System;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// Writes request elements (&lt;name&gt;value&lt;/name&gt;, values XML-escaped) into a
  /// TextBuffer, decodes entities in replies, and sets the length-checked items of value columns.
  /// Empty values are skipped unless the element is required or empty elements are switched on.
  /// </summary>
  internal class ColumnWriter {
    private bool writeEmpty;

    /// <summary>Whether elements with empty values are written too.</summary>
    public void SetWriteEmpty(bool value) {
      writeEmpty = value;
    }

    public static string Escape(string value) {
      return System.Security.SecurityElement.Escape(value ?? "");
    }

    /// <summary>Writes the element with the attribute text in its start tag.</summary>
    public int WriteElementWithAttributes(TextBuffer output, string name, string value, bool required, string attributes) {
      if (!required && !writeEmpty && string.IsNullOrEmpty(value)) return 0;
      output.Append("<" + name + (string.IsNullOrEmpty(attributes) ? "" : " " + attributes) + ">").Append(Escape(value)).Append("</" + name + ">");
      return 0;
    }

    public int WriteIntElement(TextBuffer output, string name, int value) {
      return WriteElement(output, name, value.ToString(), true);
    }

    public int WriteElement(TextBuffer output, string name, string value) {
      return WriteElement(output, name, value, false);
    }

    /// <summary>Writes the element; required elements are written even when empty.</summary>
    public int WriteElement(TextBuffer output, string name, string value, bool required) {
      if (!required && !writeEmpty && string.IsNullOrEmpty(value)) return 0;
      output.Append("<" + name + ">").Append(Escape(value)).Append("</" + name + ">");
      return 0;
    }

    /// <summary>Sets item index of the column to value (at most maxLength characters).</summary>
    public int SetColumnItem(ValueList column, int index, string value, int maxLength) {
      if (index < 0) throw new CodedException(201, "Index out of range.");
      if (value != null && value.Length > maxLength) throw new CodedException(202, "Value too long (maximum " + maxLength + " characters).");
      while (column.GetCount() <= index) column.AddString("");
      return column.SetItem(index, value ?? "");
    }

    /// <summary>Decodes the XML/HTML entities of the text in place.</summary>
    public void DecodeEntities(TextBuffer text) {
      text.Set(System.Net.WebUtility.HtmlDecode(text.GetText()));
    }

    public bool IsNumeric(string value) {
      if (string.IsNullOrEmpty(value)) return false;
      foreach (char c in value) if (c < '0' || c > '9') return false;
      return true;
    }

    /// <summary>Sets target to value fitted to length characters (last ones kept, zero-padded on the left).</summary>
    public void SetZeroPadded(FieldBag target, string value, int length) {
      value = value ?? "";
      target.SetText(value.Length > length ? value.Substring(value.Length - length) : value.PadLeft(length, '0'));
    }

    /// <summary>The card type (CardvalidatorCardTypes numbering, 0 unknown) from the card number.</summary>
    public int DetectCardType(CardData card) {
      string n = card.GetNumber() ?? "";
      Func<string, bool> p = n.StartsWith;
      if (p("4026") || p("417500") || p("4508") || p("4844") || p("4913") || p("4917")) return 7;
      if (p("4")) return 1;
      if (p("34") || p("37")) return 3;
      if (p("6304") || p("6706") || p("6709") || p("6771")) return 10;
      if (p("5018") || p("5020") || p("5038") || p("6759") || p("6761") || p("6762") || p("6763")) return 8;
      if (n.Length >= 2 && n[0] == '5' && n[1] >= '1' && n[1] <= '5') return 2;
      if (n.Length >= 4 && string.CompareOrdinal(n.Substring(0, 4), "2221") >= 0 && string.CompareOrdinal(n.Substring(0, 4), "2720") <= 0) return 2;
      if (p("6011") || p("65") || p("644") || p("645") || p("646") || p("647") || p("648") || p("649")) return 4;
      if (p("36") || p("38") || p("300") || p("301") || p("302") || p("303") || p("304") || p("305")) return 5;
      if (p("35")) return 6;
      if (p("62")) return 9;
      return 0;
    }
  }
}
