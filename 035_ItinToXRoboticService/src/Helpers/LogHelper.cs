/*
 * Gives the service two lazily created loggers, a Serilog JSON file logger and a Windows event
 * log, each built on first access to its property and then kept in a static field. AddToLog writes
 * a message to both: the event log entry type comes from the error flag and the exception, while
 * the Serilog level comes from the exception alone.
 */
using Navitas.ApplicationFramework.Shared.Helpers;
using Serilog;
using Serilog.Core;
using Serilog.Formatting.Json;
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;

namespace ItinToXRoboticService.Helpers
{
    internal class LogHelper
    {
        //declare a global Serilog logger
        internal static Logger _itineraryLogger;
        internal static EventLog _windowsEventLog;


        internal static string AmazonBucketPath => "TAGRoboticLogs/";


        /// <summary>
        /// Initialication settings
        /// </summary>
        internal static Logger ItineraryLogger
        {
            get
            {
                if (null == _itineraryLogger)
                {
                    // Rolled files older than 21 days are removed through retainedFileTimeLimit
                    // below.
                    var retentionPeriod = new TimeSpan(21, 0, 0, 0);
                    // The LogFolder setting names the folder; a relative one is taken from the executable's folder.
                    string logFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings["LogFolder"] ?? @"C:\Navitas\ItinToXRobotic\Logs");
                    // The default folder is rooted, so Path.Combine discards BaseDirectory and
                    // uses it as written.
                    SerilogHelper.InitLogger("ItinToXRobotLog", logFolder);
                    // With daily rolling Serilog inserts the date before the extension, giving one
                    // file per day named from this pattern.
                    string loggerFile = Path.Combine(logFolder, "ItinToXRobotLog-.json");

                    // Each file is capped at 41943040 bytes (40 MiB) and a new numbered file
                    // starts when it fills; shared lets several processes write the same file, and
                    // the null count limit leaves age as the only deletion rule.
                    _itineraryLogger = new LoggerConfiguration()
                        .Enrich.WithThreadId()
                        .Enrich.WithThreadName()
                        .WriteTo.File(new JsonFormatter(), loggerFile,
                            fileSizeLimitBytes: 41943040,
                            shared: true,
                            rollingInterval: RollingInterval.Day,
                            rollOnFileSizeLimit: true,
                            retainedFileCountLimit: null,
                            retainedFileTimeLimit: retentionPeriod)
                        .CreateLogger();
                }
                return _itineraryLogger;
            }
        }

        internal static EventLog WindowsEventLog
        {
            get
            {
                if (_windowsEventLog == null)
                {
                    _windowsEventLog = new System.Diagnostics.EventLog();
                    // The source is registered on first use when it does not exist yet, under the
                    // log named below.
                    if (!System.Diagnostics.EventLog.SourceExists("NavitasI2XRobot"))
                    {
                        System.Diagnostics.EventLog.CreateEventSource(
                            "NavitasI2XRobot", "Navitas Itinerary Log");
                    }
                    _windowsEventLog.Source = "NavitasI2XRobot";
                    _windowsEventLog.Log = "Navitas Itinerary Log";
                    // Entries older than 28 days are overwritten once the log is full. Only the
                    // Windows event log has these settings; Mono's event logs refuse them.
                    if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                    {
                        _windowsEventLog.ModifyOverflowPolicy(OverflowAction.OverwriteAsNeeded, 28);
                        // 1048576 kilobytes gives a maximum log size of 1 GiB.
                        _windowsEventLog.MaximumKilobytes = 1048576;
                    }
                }
                return _windowsEventLog;
            }
        }

        internal static void AddToLog(ILogger logger, string message, bool ErrorMsg = false, Exception ex = null)
        {
            // Messages of 30000 characters or more skip the event log and go only to the Serilog
            // logger.
            if (message.Length < 30000)
            {
                // A call marked as an error, or given an exception, is written as an Error entry.
                WindowsEventLog.WriteEntry(message, ex == null && !ErrorMsg ? EventLogEntryType.Information : EventLogEntryType.Error);
            }

            // ErrorMsg has no effect here: without an exception the message is logged as
            // Information even when marked as an error.
            if (null == ex)
            { 
                logger.Information(message);

            }
            else
            {
                logger.Error(ex, message);
            }

        }
    }
}
