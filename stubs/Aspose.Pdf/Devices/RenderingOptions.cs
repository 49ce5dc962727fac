// Stands in for Aspose.Pdf's RenderingOptions (PDF renderer stand-in).
namespace Aspose.Pdf.Devices
{
    public class RenderingOptions
    {
        public bool UseFontHinting { get; set; }
    }
}
