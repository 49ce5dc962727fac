/*
 * Rejects a bound string value that does not match Pattern; all other values pass.
 */
using System.Globalization;
using System.Windows.Controls;
using System.Text.RegularExpressions;

namespace item.FenriVo.Wpf.ValidationRules
{
  public class RegexValidationRule : ValidationRule
  {
    public string Pattern { get; set; }

    public override ValidationResult Validate(object value, CultureInfo cultureInfo)
    {
      // Non-string values and a null Pattern count as valid, and the failure result carries no
      // error content.
      return value is string str
                && Pattern != null
                && !Regex.IsMatch(str, Pattern)
        ? new ValidationResult(false, null) : ValidationResult.ValidResult;
    }
  }
}
