// Stands in for ITHit's FileLogger (WebDAV server logger): appends messages at or above Level to LogFile (its folder made when missing), keeping up to MaxBackups rolled files.
using System;
using System.IO;

namespace ITHit.WebDAV.Logger
{
    public static class FileLogger
    {
        private const long MaxBytes = 10L * 1024 * 1024;
        private static readonly object Sync = new object();

        public static string LogFile { get; set; } = "";
        public static LogLevel Level { get; set; } = LogLevel.Error;
        public static int MaxBackups { get; set; } = 1;

        public static void WriteMessage(string message, LogLevel level)
        {
            if (string.IsNullOrEmpty(LogFile) || Level == LogLevel.Off || level < Level) return;
            try
            {
                lock (Sync)
                {
                    var file = new FileInfo(LogFile);
                    if (file.Directory != null) file.Directory.Create();
                    if (file.Exists && file.Length > MaxBytes) Roll();
                    File.AppendAllText(LogFile, message + Environment.NewLine);
                }
            }
            catch (IOException) { }
            catch (UnauthorizedAccessException) { }
        }

        // LogFile.1 is the newest backup; the oldest past MaxBackups is dropped.
        private static void Roll()
        {
            for (int i = MaxBackups; i >= 1; i--)
            {
                string older = LogFile + "." + i;
                if (!File.Exists(older)) continue;
                if (i == MaxBackups) File.Delete(older); else File.Move(older, LogFile + "." + (i + 1));
            }
            if (MaxBackups > 0) File.Move(LogFile, LogFile + ".1"); else File.Delete(LogFile);
        }
    }
}
