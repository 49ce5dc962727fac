/*
 * Runs the itinerary robot end to end against an in-memory GDS host and API, checking what it
 * sends, the remarks it writes back and the queue each booking ends on. A static constructor
 * routes Serilog events into LogEvents and points Mono's event log at a temp folder before any
 * test runs. Booking builds a record with one future flight, and Host puts bookings on the process
 * queue beside an empty reject queue and makes that host current. Config fills the office, queue
 * and credential settings. Results are read back from the static API.Sent list and the current
 * host's queues, so record locators differ between tests.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using ItinToXAPI;
using ItinToXRoboticService.ConfigFiles;
using ItinToXRoboticService.Helpers;
using Navitas.ApplicationFramework.GDS;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.ContactData;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Tickets;
using Serilog;
using Serilog.Core;
using Serilog.Events;
using Xunit;

namespace ItinToXRoboticService.Tests
{
    public class RobotTests
    {
        /// <summary>
        /// Events from every test accumulate here, which is why lookups take the last event with a
        /// given message.
        /// </summary>
        static readonly List<LogEvent> LogEvents = new List<LogEvent>();

        static RobotTests()
        {
            // Serilog events are kept in memory and the event log goes to files that Mono can read back.
            LogHelper._itineraryLogger = new LoggerConfiguration().WriteTo.Sink(new ListSink()).CreateLogger();
            // Mono reads MONO_EVENTLOG_TYPE to choose its event log backend. The "local:" prefix
            // plus a folder stores entries as files there, and the logging test reads them back.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + NewFolder());
        }

        class ListSink : ILogEventSink
        {
            public void Emit(LogEvent logEvent) => LogEvents.Add(logEvent);
        }

        /// <summary>
        /// Each call creates a uniquely named temp folder, so tests never see each other's files.
        /// </summary>
        static string NewFolder() => Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "i2x-" + Guid.NewGuid().ToString("N"))).FullName;

        /// <summary>
        /// The single segment starts 30 days ahead, so the booking has an active segment. Every
        /// remark gets qualifier "N".
        /// </summary>
        static HostBooking Booking(string recordLocator, params string[] remarks) => new HostBooking
        {
            RecordLocator = recordLocator,
            Segments = { new FlightBasic { StartDate = DateTime.Today.AddDays(30) } },
            Remarks = remarks.Select(r => new GeneralRmk { QualifierFirst = "N", OrigData = r }).ToList()
        };

        /// <summary>Puts the bookings on queue 70C1 of office 7I2X, with 71C2 as reject queue.</summary>
        static GDSHost Host(params HostBooking[] bookings)
        {
            GDSHost host = new GDSHost();
            host.Bookings.AddRange(bookings);
            // Only the process queue holds the record locators. Reject queue 71 starts empty, so
            // anything found there was moved by the robot.
            host.Queues.Add(new HostQueue { OfficeID = "7I2X", QueueNumber = "70", Category = "1", RecordLocators = bookings.Select(b => b.RecordLocator).ToList() });
            host.Queues.Add(new HostQueue { OfficeID = "7I2X", QueueNumber = "71", Category = "2" });
            // Host assigns GDSHost.Current as well as returning the host, so the code under test
            // works on these bookings.
            return GDSHost.Current = host;
        }

        static ConfigModel Config(string gds, string customisation = null)
        {
            // Office 7I2X, with process queue 70C1 and reject queue 71C2, matches the queue number
            // and category pairs that Host creates.
            ConfigModel config = new ConfigModel { GDSToUse = gds, NeedToEmulate = true, TimerInterval = "5" };
            config.PCCorOfficeIDs.Add(new PCCSettings { PCCorOfficeID = "7I2X", ProcessQ = "70C1", RejectQ = "71C2" });
            config.WebServiceAPICredentials.APIMainID = "HOME";
            config.WebServiceAPICredentials.Username = "ROBOT";
            // Customisation is required only when a name is given, so null leaves the plain path.
            config.CustomisationInfo = new CustomisationDetails { CustomisationRequired = customisation != null, CustomisationName = customisation };
            return config;
        }

        /// <summary>
        /// LastOrDefault returns null when nothing was sent for the locator, which is how the tests
        /// assert that a booking was not sent.
        /// </summary>
        static SentItinerary SentFor(string recordLocator) => API.Sent.LastOrDefault(s => s.RecordLocator == recordLocator);

        static List<string> Queue(GDSHost host, string number) => host.Queues.First(q => q.QueueNumber == number).RecordLocators;

        [Fact]
        public void OnePass_ReadsTokenAndConfig_SendsOneBouncesOneAndEndsOneWithoutSegments()
        {
            HostBooking past = Booking("AAA333");
            // Moving the only segment three days into the past leaves this booking with no active
            // segment.
            past.Segments[0].StartDate = DateTime.Today.AddDays(-3);
            GDSHost host = Host(Booking("AAA111", "I2X*EMAILTO*JOE//EXAMPLE.COM"), Booking("AAA222"), past);

            ItineraryService service = new ItineraryService();
            string folder = NewFolder();
            // The token file names the config file: "TOKEN1", with a trailing newline, leads to
            // TOKEN1.xml in the same folder.
            File.WriteAllText(Path.Combine(folder, "I2XRoboticConfigToken.txt"), "TOKEN1" + Environment.NewLine);
            using (FileStream stream = File.Create(Path.Combine(folder, "TOKEN1.xml")))
            {
                new DataContractSerializer(typeof(ConfigModel)).WriteObject(stream, Config("GALILEO"));
            }
            // Both files exist only in this folder, so the service must find them through the
            // current directory.
            Directory.SetCurrentDirectory(folder);

            // The first pass runs before the loop waits for the interval.
            service.ItineraryProcess();

            // The remark's "//" becomes "@" in the address.
            Assert.Equal(new[] { "JOE@EXAMPLE.COM" }, SentFor("AAA111").Details.EmailAddresses);
            Assert.Null(SentFor("AAA222"));
            // The booking with no email remark gets an error remark and moves to reject queue 71.
            // The past booking gets its own remark, and like the sent booking it leaves queue 70
            // without reaching 71.
            Assert.Contains(host.Bookings[1].Remarks, r => r.OrigData == "ITIN2X ROBOT ERROR -  NO EMAIL ADDRESS TO SEND ITINERARY TO");
            Assert.Equal(new[] { "AAA222" }, Queue(host, "71"));
            Assert.Empty(Queue(host, "70"));
            Assert.Null(SentFor("AAA333"));
            Assert.Contains(past.Remarks, r => r.OrigData == "ITIN NOT SENT - NO ACTIVE SEGMENTS FOUND IN PNR");
        }

        [Fact]
        public void I2XRemarks_SetTheItineraryDetails()
        {
            Host(Booking("BBB111", "I2X*EMAILTO*A//X.COM", "I2X*EMAILTO*B__C//X.COM", "I2X*TEMPLATE*RECEIPT", "I2X*OUTPUT*PDF/ICS",
                "I2X*HEADER*HELLO", "I2X*HEADER*WORLD", "I2X*AGENT*ANNA", "I2X*EMAILFROM*DESK//X.COM", "I2X*CLOCK*24", "NOTE*AGENT*BOB"));

            // GenerateItineraries is called directly with an Amadeus config, skipping the token
            // and config files.
            new PNRProcessing().GenerateItineraries(Config("AMADEUS"));

            var details = SentFor("BBB111").Details;
            Assert.Equal(new[] { "A@X.COM", "B-C@X.COM" }, details.EmailAddresses);
            Assert.Equal("RECEIPT", details.TemplateName);
            Assert.Equal(new[] { "PDF", "ICS" }, details.OutputTypes.Select(o => o.Name));
            Assert.Equal("HELLO" + Environment.NewLine + "WORLD" + Environment.NewLine, details.EmailHeader);
            Assert.Equal("ANNA", details.AgentName);
            Assert.Equal("DESK@X.COM", details.FromEmail);
            Assert.True(details.TimeFormatIs24Hrs);
        }

        [Fact]
        public void TAG_SetsLocationAndTypeTEmails_AndABadLocationRemarkRejectsInSabreSizedRemarks()
        {
            HostBooking paris = Booking("TTT111", "X*LOCATION*PARIS");
            // Only the type T address is used, and it is lower-cased. The type B billing address
            // is left out.
            paris.Emails.Add(new Email { Type = "T", EmailAddress = "Joe@X.COM" });
            paris.Emails.Add(new Email { Type = "B", EmailAddress = "billing@x.com" });
            HostBooking london = Booking("TTT222");
            london.Emails.Add(new Email { Type = "T", EmailAddress = "ann@x.com" });
            // This remark lacks the "X*" prefix of the Paris one, and the test expects a general
            // error for it rather than silence.
            HostBooking bad = Booking("TTT333", "LOCATION*PARIS");
            GDSHost host = Host(paris, london, bad);

            // Sabre is not emulated: the session's own office holds the queues.
            ConfigModel config = Config("SABRE", "TAG");
            config.WebServiceAPICredentials.APIMainID = "7I2X";
            new PNRProcessing().GenerateItineraries(config);

            SentItinerary sent = SentFor("TTT111");
            Assert.Equal("TAGMode", sent.CustomisationMode);
            Assert.Equal("PARIS", sent.Details.TAGOfficeLocation);
            Assert.Equal(new[] { "joe@x.com" }, sent.Details.EmailAddresses);
            Assert.Equal("itin@harbor-events.example", sent.Details.FromEmail);
            // A booking with no location remark gets LONDON.
            Assert.Equal("LONDON", SentFor("TTT222").Details.TAGOfficeLocation);

            Assert.Null(SentFor("TTT333"));
            // Skip(1) drops the booking's own remark. The robot's error text arrives split over
            // two remarks, the first exactly 70 characters long.
            var written = bad.Remarks.Skip(1).Select(r => r.OrigData).ToList();
            Assert.Equal(2, written.Count);
            Assert.Equal(70, written[0].Length);
            Assert.StartsWith("ITIN2X ROBOT ERROR - GENERAL ERROR OCCURED - INDEX", string.Concat(written));
            Assert.Equal(new[] { "TTT333" }, Queue(host, "71"));
        }

        [Fact]
        public void SoldaRix_ReceiptForTicketed_ReminderForXL_NothingSentOtherwise()
        {
            HostBooking ticketed = Booking("SSS111");
            // A ticket number marks this booking as ticketed, which selects the receipt template.
            // The XL ticket arrangement on the next booking selects the reminder.
            ticketed.TicketNumbers.Add("1251234567890");
            ticketed.Emails.Add(new Email { Type = "T", EmailAddress = "Pax@X.COM" });
            HostBooking reminder = Booking("SSS222");
            reminder.TicketArrangements.Add(new TicketArrangement { Type = "XL" });
            // These I-qualified remarks name a booker and a CC address. "RECEIPT TO/BK/CC" sends
            // to the booker and copies the CC, while "REMINDER-BK" names only the booker, so the
            // reminder has no CC.
            foreach (string text in new[] { "BK-Booker@X.COM", "CC-Boss@X.COM", "RECEIPT TO/BK/CC" })
            {
                ticketed.Remarks.Add(new GeneralRmk { QualifierFirst = "I", OrigData = text });
            }
            foreach (string text in new[] { "BK-Booker@X.COM", "CC-Boss@X.COM", "REMINDER-BK" })
            {
                reminder.Remarks.Add(new GeneralRmk { QualifierFirst = "I", OrigData = text });
            }
            // The third booking has neither tickets nor an XL arrangement. The test expects
            // nothing sent for it, yet it leaves queue 70 without going to 71.
            GDSHost host = Host(ticketed, reminder, Booking("SSS333"));

            new PNRProcessing().GenerateItineraries(Config("GALILEO", "TELVONEX"));

            SentItinerary receipt = SentFor("SSS111");
            Assert.Equal("TELVONEXMode", receipt.CustomisationMode);
            Assert.Equal("E-Ticket Receipt", receipt.Details.TemplateName);
            // The passenger's type T address comes first, then the booker's, all lower-cased.
            Assert.Equal(new[] { "pax@x.com", "booker@x.com" }, receipt.Details.EmailAddresses);
            Assert.Equal("boss@x.com", receipt.Details.CCEmailAddress);
            Assert.Contains("ICS", receipt.Details.OutputTypes.Select(o => o.Name));

            SentItinerary sentReminder = SentFor("SSS222");
            Assert.Equal("Reminder", sentReminder.Details.TemplateName);
            Assert.Equal(new[] { "booker@x.com" }, sentReminder.Details.EmailAddresses);
            Assert.Null(sentReminder.Details.CCEmailAddress);

            Assert.Null(SentFor("SSS333"));
            Assert.Empty(Queue(host, "70"));
            Assert.Empty(Queue(host, "71"));
        }

        [Fact]
        public void AddToLog_WritesErrorsForMarkedCallsAndExceptions()
        {
            var failure = new InvalidOperationException("failure");
            // The three calls are plain, marked, and marked with an exception. The event log
            // should hold Information for the first and Error for the other two, and the Serilog
            // event should carry the exception.
            LogHelper.AddToLog(LogHelper.ItineraryLogger, "LOGTEST PLAIN");
            LogHelper.AddToLog(LogHelper.ItineraryLogger, "LOGTEST MARKED", true);
            LogHelper.AddToLog(LogHelper.ItineraryLogger, "LOGTEST FAILED", true, failure);

            LogEvent failed = LogEvents.Last(e => e.MessageTemplate.Text == "LOGTEST FAILED");
            Assert.Equal(LogEventLevel.Error, failed.Level);
            Assert.Same(failure, failed.Exception);

            // Entries are read through the file-based Mono event log set up in the static
            // constructor.
            var entries = new EventLog("Navitas Itinerary Log").Entries.Cast<EventLogEntry>().ToList();
            Assert.Equal(EventLogEntryType.Information, entries.Last(e => e.Message == "LOGTEST PLAIN").EntryType);
            Assert.Equal(EventLogEntryType.Error, entries.Last(e => e.Message == "LOGTEST MARKED").EntryType);
            Assert.Equal(EventLogEntryType.Error, entries.Last(e => e.Message == "LOGTEST FAILED").EntryType);
        }
    }
}
