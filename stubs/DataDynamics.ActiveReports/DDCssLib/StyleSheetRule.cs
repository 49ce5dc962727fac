// Stands in for DataDynamics DDCssLib's StyleSheetRule (report style sheet): a named CSS style, optionally based on another.
namespace DDCssLib
{
    public class StyleSheetRule
    {
        public StyleSheetRule(string style, string name) : this(style, name, null) { }

        public StyleSheetRule(string style, string name, string baseName)
        {
            Style = style;
            Name = name;
            BaseName = baseName;
        }

        public string Style { get; set; }
        public string Name { get; set; }
        public string BaseName { get; set; }
    }
}
