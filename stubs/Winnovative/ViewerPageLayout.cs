// Stands in for Winnovative's ViewerPageLayout: how a PDF viewer lays out the pages.
namespace Winnovative
{
    public enum ViewerPageLayout
    {
        SinglePage,
        OneColumn,
        TwoColumnLeft,
        TwoColumnRight,
    }
}
