/*
 * Builds a sample ConfigModel filled with example and placeholder values and serializes it with
 * DataContractSerializer into an indented XML string, which shows the layout the configuration
 * file takes. The credential fields hold placeholders to be replaced, and the element names in the
 * returned text follow the data contract declared on ConfigModel.
 */
using Navitas.ApplicationFramework.Models.General;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Xml;


namespace ItinToXRoboticService.ConfigFiles
{
    internal class ConfigXMLGeneratorHelper
    {
        public string GenerateExampleXMLFromConfigClass()
        {
            var configModel = new ConfigModel
            {
                GDSToUse = "Amadeus",
                TimerInterval = "5",
                NeedToEmulate = false,
                LogFileBucketName = "TELVONEXRoboticLogs"

            };
            // Adds one office entry to the list the constructor already created; more PCCSettings
            // can be added the same way.
            configModel.PCCorOfficeIDs.Add(new PCCSettings { ProcessQ = "70C1", RejectQ = "4C16", PCCorOfficeID = "CPHFB3401" });

            // Replaces the empty CustomisationDetails created by the constructor.
            configModel.CustomisationInfo = new CustomisationDetails { CustomisationName = "TELVONEX", CustomisationRequired = true };

            // The password, username and WSAP values are placeholders, and the same WSAP
            // placeholder is repeated at the end of the override URL.
            var Creds = new APICredentials()
            {
                APIMainID = "CPHFB3401",
                Password = "YOUR_PASSWORD",
                Username = "YOUR_USERNAME",

                AmadeusWSAP = "YOUR_WSAP",
                WebServicesURLOverride = "https://nodeD3.production.webservices.amadeus.com/YOUR_WSAP"

            };

            // Collection-initializer entries go through Dictionary.Add, so a repeated key would
            // throw ArgumentException while the sample is built.
            Creds.AmadeusTransVers = new Dictionary<string, string>
                {
                    { "AMA_TTR_DisplayTripRQ", "TTR_DisplayTrip_11.0" },
                    { "Air_FlightInfo", "FLIREQ_97_3_1A" },
                    { "Car_LocationList", "RCLLRQ_13_1_1A" },
                    { "Hotel_Features", "HFOREQ_99_1_1A" },
                    { "MiniRule_GetFromRec", "TMRXRQ_18_1_1A" },
                    { "PNR_AddMultiElements", "PNRADD_21_1_1A" },
                    { "PNR_Retrieve", "PNRRET_21_1_1A" },
                    { "Queue_CountTotal", "QCSDRQ_19_1_1A" },
                    { "Queue_MoveItem", "QUQMUQ_03_1_1A" },
                    { "Queue_RemoveItem", "QUQMDQ_03_1_1A" },
                    { "QueueMode_ProcessQueue", "QUEREQ_09_1_IA" },
                    { "Security_SignOut", "VLSSOQ_04_1_1A" },
                    { "Ticket_ProcessEDoc", "TATREQ_20_1_1A" },
                    { "Ticket_ProcessETicket", "TKTRES_04_1_IA" },
                    { "Ticket_DisplayTST", "TTSTRQ_15_1_1A" },
                    { "Command_Cryptic", "HSFREQ_07_3_1A" }
                };

            configModel.WebServiceAPICredentials = Creds;

            DataContractSerializer dataContractSerializer = new DataContractSerializer(typeof(ConfigModel));

            string output;
            using (StringWriter stringWriter = new StringWriter())
            {

                using (var writer = new XmlTextWriter(stringWriter))
                {
                    // Places each element on its own indented line.
                    writer.Formatting = System.Xml.Formatting.Indented;
                    dataContractSerializer.WriteObject(writer, configModel);
                    // Flushing pushes any XML still buffered in the writer into the StringWriter
                    // before its text is read; reading first could return a truncated document.
                    writer.Flush();

                    output = stringWriter.ToString();
                }
            }
            return output;
        }
    }
}
