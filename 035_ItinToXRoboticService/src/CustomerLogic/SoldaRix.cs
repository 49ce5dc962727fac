/*
 * Adjusts an itinerary model for the SoldaRix customer from booking data: it sets sender, agent
 * name, email texts and PDF plus email output, then picks a template by booking state. A booking
 * with ticket numbers gets the E-Ticket Receipt template, the PNR's email addresses as recipients
 * and an ICS output; one without ticket numbers whose first ticket arrangement has type XL gets
 * the Reminder template; any other returns false. Recipients and CC addresses then come from
 * remarks qualified with I, and errors are logged and rethrown.
 */
using ItinToXAPI.Models;
using Navitas.ApplicationFramework.GDS;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.ContactData;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Tickets;
using Navitas.ApplicationFramework.Models.GDS.Responses.GeneralInfo;
using Serilog;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ItinToXRoboticService.CustomerLogic
{
    internal class SoldaRix
    {
        #region Custom Logic for SoldaRix

        private static readonly ILogger _log = Helpers.LogHelper.ItineraryLogger.ForContext(typeof(SoldaRix));

        public static bool ConfigureModelCustomerSpecific(PNRItinDetailsModel PNRItinInfo, IGDS myGDS, List<GeneralRmk> rmRmks)
        {
            try
            {
                Helpers.LogHelper.AddToLog(_log, "Applying custom logic for SoldaRix", false, null);
                //Always send documents via email
                PNRItinInfo.SendViaOutlook = false;

                //PDF Output to be done
                PNRItinInfo.OutputTypes.Add(OutputType.PDF);
                PNRItinInfo.OutputTypes.Add(OutputType.Email);

                PNRItinInfo.FromEmail = "travelplan@telvonex.example";

                PNRItinInfo.AgentName = "Itinerary";

                PNRItinInfo.EmailHeader = "Dear Customer," + Environment.NewLine + Environment.NewLine + "Please find attached your E-Ticket Confirmation";
                PNRItinInfo.EmailFooter = "Many thanks," + Environment.NewLine + "SoldaRix";

                //Offers to always be displayed below flights
                PNRItinInfo.OffersPlacedAbovePNRSegments = false;

                //Fetch all emails from PNR and add it to the List if not already existing
                var mtEmails = myGDS.EmailTransactions.GetEmails()?.FindAll(em => em.EmailAddress.Contains("@"));


                List<GeneralRmk> batchRemarks = rmRmks.Where(rm => rm.QualifierFirst == "I").ToList();

                bool PNRHasTicketNumbers = myGDS.GeneralInfoTransactions.GetGeneralInfo().TicketNumbersExist;

                // FirstOrDefault yields null when there are no ticket arrangements, and the ?.
                // below then makes the XL check fail.
                TicketArrangement firstTick = myGDS.TicketTransactions.GetTicketArrangements().FirstOrDefault();

                if (PNRHasTicketNumbers)
                {

                    PNRItinInfo.TemplateName = "E-Ticket Receipt";

                    // Only addresses containing @ were kept, each is lowercased, and none are
                    // added when GetEmails returned null.
                    mtEmails?.ForEach(em =>
                    {
                        PNRItinInfo.EmailAddresses.Add(em.EmailAddress.ToLower());
                    });

                    // Replaces the header set earlier with the same text ending in a full stop.
                    PNRItinInfo.EmailHeader = "Dear Customer," + Environment.NewLine + Environment.NewLine + "Please find attached your E-Ticket Confirmation.";


                    PNRItinInfo.OutputTypes.Add(OutputType.ICS);
                }
                else if (firstTick?.Type == "XL")
                {
                    PNRItinInfo.TemplateName = "Reminder";

                    PNRItinInfo.EmailHeader = "Dear Customer," + Environment.NewLine + Environment.NewLine + "Please find attached your booking reminder.";
                }
                else
                {
                    // Returning false leaves the settings already made above on the model.
                    return false;
                }

                if (!PNRHasTicketNumbers || batchRemarks.Any(rmi => rmi.OrigData.Contains("RECEIPT TO/BK/CC")))
                {
                    foreach (var rm in batchRemarks.Where(rmi => rmi.OrigData.StartsWith("BK-")))
                    {
                        PNRItinInfo.EmailAddresses.Add(rm.OrigData.Substring(3).ToLower());
                    }
                }

                // CC addresses apply to ticketed bookings always, and to reminders unless a remark
                // contains REMINDER-BK.
                if (PNRHasTicketNumbers || !batchRemarks.Any(rmi => rmi.OrigData.Contains("REMINDER-BK")))
                {
                    string[] ccEmails = batchRemarks.Where(rmi => rmi.OrigData.StartsWith("CC-")).Select(rmi => rmi.OrigData.Substring(3).ToLower()).ToArray();
                    if (null != ccEmails)
                    {
                        PNRItinInfo.CCEmailAddress = string.Join(";", ccEmails);
                    }
                }
            }
            catch (Exception e)
            {
                Helpers.LogHelper.AddToLog(_log, "Error Applying custom logic for SoldaRix", false, e);
                throw e;
            }

            return true;
        }
    }
    #endregion  Custom Logic for SoldaRix
}
