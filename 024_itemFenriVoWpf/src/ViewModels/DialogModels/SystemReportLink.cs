namespace item.FenriVo.Wpf.ViewModels.DialogModels
{
    /// <summary>
    /// Eine Zeile mit Hyperlink im Systembericht.
    /// </summary>
    public class SystemReportLink
    {
        /// <summary>
        /// Der Text des Links.
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// Die URI für den Link.
        /// </summary>
        public string Uri { get; set; }
    }
}
