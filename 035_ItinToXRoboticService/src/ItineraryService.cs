/*
 * Runs a Windows service that loads its configuration and generates itineraries on a timer.
 * Startup hands ItineraryProcess to a background task that loops forever. Each pass reads a token
 * from a file, turns it into XML configuration through ProductCustomisation, deserializes and
 * checks it, then passes it to PNRProcessing.GenerateItineraries. A failed pass is logged, and the
 * loop still waits before the next pass, five minutes by default or as the configuration sets.
 */
using ItinToXRoboticService.ConfigFiles;
using ItinToXRoboticService.Helpers;
using Pelvirio.ApplicationFramework.Shared.WebApiServices;
using System;
using System.ComponentModel;
using System.Configuration;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Security.Cryptography;
using System.ServiceProcess;
using System.Text;
using System.Threading.Tasks;
using System.Xml;
using Serilog.Core;

namespace ItinToXRoboticService
{
    public class ItineraryService : ServiceBase
    {
        private System.ComponentModel.IContainer components;
        private static readonly Serilog.ILogger logger = LogHelper.ItineraryLogger.ForContext<ItineraryService>();
        private readonly string version = "1.1.6";

        public ItineraryService()
        {
            InitializeComponent();
            // The token file is later read by a relative path, so the working directory is set to
            // the executable's folder instead of wherever the service host started it.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
        }

        /// <summary>
        /// Lets the service run from a console: it starts the loop, blocks until a line is entered,
        /// then calls OnStop.
        /// </summary>
        internal void TestStartupAndStop(string[] args)
        {
            this.OnStart(args);
            Console.ReadLine();
            this.OnStop();
        }

        protected override void OnStart(string[] args)
        {
            LogHelper.AddToLog(logger, $"Itin To X Robot Starting - Version {version}");

            try
            {
                LogHelper.AddToLog(logger, "Itin To X Robot Started - Tasks Activated");
                // The task is not awaited, so OnStart returns at once. This catch only sees
                // scheduling failures, and errors inside the loop are handled there.
                Task.Run(() => { return this.ItineraryProcess(); });
            }
            catch (Exception e)
            {
                LogHelper.AddToLog(logger, $"Failed starting Itin To X Robot - Version {version}", true, e);
            }
        }

        protected override void OnStop()
        {
            LogHelper.AddToLog(logger, $"Itin To X Robot Stopping - Version {version}");
            LogHelper.AddToLog(logger, $"Itin To X Robot Stopped - Service Deactivated");
        }

        internal async Task ItineraryProcess()
        {
            while (true)
            {
                // This is reset on every pass, so a pass that fails before reading TimerInterval
                // waits the five-minute default.
                TimeSpan timerInterval = new TimeSpan(0, 5, 0);
                try
                {
                    try
                    {
                        LogHelper.AddToLog(logger, $"*** Itinerary Process initiated (v {version})***");

                        LogHelper.AddToLog(logger, $"Loading Configuration from Pelvirio Servers");

                        // Only the first line of the token file is used. A missing or empty file
                        // throws, and that pass is skipped.
                        string ApiConfig = ProductCustomisation.GetCustomisationSpecificType(File.ReadAllLines($"{String.Empty}I2XRoboticConfigToken.txt")[0]);
                        XmlDictionaryReader reader = XmlDictionaryReader.CreateTextReader(Encoding.ASCII.GetBytes(ApiConfig), new XmlDictionaryReaderQuotas());
                        var ser = new DataContractSerializer(typeof(ItinToXRoboticService.ConfigFiles.ConfigModel));
                        ConfigModel Config = (ConfigModel)ser.ReadObject(reader, true);
                        reader.Close();

                        if (string.IsNullOrWhiteSpace(Config?.WebServiceAPICredentials?.APIMainID) || string.IsNullOrWhiteSpace(Config?.WebServiceAPICredentials?.Username))
                        {
                            throw new Exception($"Configuration missing or incomplete");
                        }

                        LogHelper.AddToLog(logger, $"Configuration loaded successfully");

                        if (!string.IsNullOrWhiteSpace(Config.TimerInterval))
                        {
                            // The value is in minutes, so "15" gives a 15-minute wait. A
                            // non-numeric value throws before the assignment, so the default stays
                            // and no itineraries are generated on that pass.
                            timerInterval = new TimeSpan(0, int.Parse(Config.TimerInterval), 0);
                        }

                        PNRProcessing pnrProcessing = new PNRProcessing();

                        pnrProcessing.GenerateItineraries(Config);

                        LogHelper.AddToLog(logger, $"*** Itinerary Process Completed ***");
                    }
                    catch (Exception e)
                    {
                        LogHelper.AddToLog(logger, $"Exception throw in Itinerary Process - {e.Message}", true, e);
                    }

                }
                finally
                {
                    LogHelper.AddToLog(logger, $"Itinerary Interval Starting...");
                    // This runs after both success and failure, so errors never make the loop
                    // repeat without pausing.
                    await Task.Delay(timerInterval);
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ServiceName = "Service1";
        }
    }
}
