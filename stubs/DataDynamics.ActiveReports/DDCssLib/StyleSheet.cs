// Stands in for DataDynamics DDCssLib's style sheet collection of a report.
using System.Collections.Generic;

namespace DDCssLib
{
    public class StyleSheet : List<StyleSheetRule>
    {
    }
}
