// Stands in for ActiveReports' WrapMode enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Document.Section
{
    public enum WrapMode
    {
        WordWrap, NoWrap, CharWrap
    }
}
