// Stands in for the WebsitesScreenshot component (web page renderer): a plain stand-in with no browser, so every capture reports Failed and no image is saved.
using System;

namespace WebsitesScreenshot
{
    public class WebsitesScreenshot : IDisposable
    {
        public WebsitesScreenshot(string licenseKey) { LicenseKey = licenseKey; }

        public string LicenseKey { get; }

        public Result CaptureWebpage(string url) { return Result.Failed; }

        public void SaveImage(string fileName)
        {
            throw new InvalidOperationException("No web page has been captured.");
        }

        public void Dispose() { }

        /// <summary>The outcome of a capture.</summary>
        public enum Result
        {
            Captured, Failed, Timeout
        }
    }
}
