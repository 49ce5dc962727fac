/*
 * Checks that DocumentProperties reads bLandscape from Resources/Temp/DocumentDetails.txt in the
 * test assembly's folder. The file is absent at first, then written twice with different layout
 * lines, and a new instance is built each time.
 */
using System.IO;
using EndFlowDocumentAP;
using Xunit;

namespace EndFlowDocumentAP.Tests
{
    public class DocumentDetailsTests
    {
        [Fact]
        public void LandscapeComesFromTheDocumentDetailsFileBesideThePack()
        {
            var folder = Path.Combine(Path.GetDirectoryName(typeof(EndFlowPackElement).Assembly.Location), "Resources", "Temp");
            var file = Path.Combine(folder, "DocumentDetails.txt");
            Directory.CreateDirectory(folder);
            try
            {
                Assert.False(new EndFlowDocumentViewModel.LocalDesignTimeDetails.DocumentProperties().bLandscape);

                File.WriteAllLines(file, new[] { "FontFamily:Arial", "layout=landscape" });
                // The lowercase key with "=" is not recognised, so the value stays false.
                Assert.False(new EndFlowDocumentViewModel.LocalDesignTimeDetails.DocumentProperties().bLandscape);

                File.WriteAllLines(file, new[] { "FontFamily:Arial", "Layout: Landscape" });
                Assert.True(new EndFlowDocumentViewModel.LocalDesignTimeDetails.DocumentProperties().bLandscape);
            }
            finally
            {
                // The file is removed so that the next run starts without it.
                File.Delete(file);
            }
        }
    }
}
