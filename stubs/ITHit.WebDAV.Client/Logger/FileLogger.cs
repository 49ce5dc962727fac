// Stands in for ITHit's FileLogger (WebDAV client logger): appends messages at or above Level to LogFile when one is set.
using System;
using System.IO;

namespace ITHit.WebDAV.Client.Logger
{
    public static class FileLogger
    {
        private static readonly object Sync = new object();

        public static string LogFile { get; set; } = "";
        public static LogLevel Level { get; set; } = LogLevel.Info;

        public static void WriteMessage(string message, LogLevel level)
        {
            if (string.IsNullOrEmpty(LogFile) || level < Level || Level == LogLevel.Off) return;
            lock (Sync) File.AppendAllText(LogFile, DateTime.Now.ToString("s") + " " + level + " " + message + Environment.NewLine);
        }

        public static void WriteMessage(string message) { WriteMessage(message, LogLevel.Info); }
    }
}
