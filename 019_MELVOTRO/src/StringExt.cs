/// <summary>
/// Returns true when double.TryParse accepts the text, and discards the parsed value.
/// </summary>
public static class StringExt
{
    public static bool IsNumeric(this string text)
    {
        double test;
        return double.TryParse(text, out test);
    }
}
