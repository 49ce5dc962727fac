// Stands in for Aspose.Pdf's License (PDF renderer stand-in): SetLicense accepts the file name but no licence takes effect.
namespace Aspose.Pdf
{
    public class License
    {
        public string LicenseFile { get; private set; }

        public void SetLicense(string licenseName) { LicenseFile = licenseName; }
    }
}
