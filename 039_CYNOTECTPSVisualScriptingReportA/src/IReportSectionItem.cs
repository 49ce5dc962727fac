namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// An item of a report section: a paragraph, image, property list, table or embedded PDF.
    /// </summary>
    public interface IReportSectionItem
    {
    }
}
