using Navitas.ApplicationFramework.Shared.Helpers;
using Serilog;
using Serilog.Core;
using Serilog.Formatting.Json;
using System;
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
                    // Rolled files older than 21 days are deleted; with no count limit, age alone
                    // decides what is kept.
                    var retentionPeriod = new TimeSpan(21, 0, 0, 0);
                    SerilogHelper.InitLogger("ItinToXRobotLog", @"C:\Navitas\ItinToXRobotic\Logs");
                    string loggerFile = Path.Combine(@"C:\Navitas\ItinToXRobotic\Logs", "ItinToXRobotLog-.json");

                    // The lazy check is not locked, so two threads arriving together could each
                    // build a logger; the last assignment wins.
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
                    // Creating an event source needs administrative rights, so the first call
                    // under a restricted account may throw here.
                    if (!System.Diagnostics.EventLog.SourceExists("NavitasI2XRobot"))
                    {
                        System.Diagnostics.EventLog.CreateEventSource(
                            "NavitasI2XRobot", "Navitas Itinerary Log");
                    }
                    _windowsEventLog.Source = "NavitasI2XRobot";
                    _windowsEventLog.Log = "Navitas Itinerary Log";
                    // Entries older than 28 days are overwritten once the log is full.
                    _windowsEventLog.ModifyOverflowPolicy(OverflowAction.OverwriteAsNeeded, 28);
                    _windowsEventLog.MaximumKilobytes = 1048576;
                }
                return _windowsEventLog;
            }
        }

        internal static void AddToLog(ILogger logger, string message, bool ErrorMsg, Exception ex = null)
        {
            // Longer messages are skipped for the event log, which limits entry size, but they
            // still reach the Serilog file below.
            if (message.Length < 30000)
            {
                // The bitwise OR binds tighter than the conditional, so any call with ErrorMsg
                // true, or without an exception, is written as Information.
                WindowsEventLog.WriteEntry(message, ex == null | ErrorMsg ? EventLogEntryType.Information : EventLogEntryType.Error);
            }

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
