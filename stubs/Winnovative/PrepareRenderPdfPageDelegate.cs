// Stands in for Winnovative's PrepareRenderPdfPageDelegate: called before each page is rendered.
namespace Winnovative
{
    public delegate void PrepareRenderPdfPageDelegate(PrepareRenderPdfPageParams eventParams);
}
