namespace PaymentGateway {
  /// <summary>
  /// Reads element text out of a parsed document (a MarkupParser built with a tree) by XPath.
  /// </summary>
  internal class XPathValueReader {
    /// <summary>The text of the element at path, or "" when the document has no such element.</summary>
    public string ReadText(MarkupParser parser, string path) {
      try {
        parser.ValidatePath(path);
        return parser.GetCurrentValue();
      } catch (CodedException) {
        return "";
      }
    }

    /// <summary>Sets target to the text of the element at path ("" when there is none).</summary>
    public void ReadTextInto(MarkupParser parser, string path, TextBuffer target) {
      target.Set(ReadText(parser, path));
    }
  }
}
