// Stands in for Navitas.ApplicationFramework's SerilogHelper: prepares the log folder.
using System.IO;

namespace Navitas.ApplicationFramework.Shared.Helpers
{
    public static class SerilogHelper
    {
        public static void InitLogger(string logName, string logFolder)
        {
            Directory.CreateDirectory(logFolder);
        }
    }
}
