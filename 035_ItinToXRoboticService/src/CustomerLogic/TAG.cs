/*
 * Adjusts an itinerary model for the TAG customer: it turns off sending via Outlook, takes the
 * office location from a LOCATION* remark or defaults it to LONDON, adds the PNR's type T email
 * addresses in lower case, sets the sender address and returns true. Any exception is rethrown to
 * the caller.
 */
using ItinToXAPI.Models;
using Navitas.ApplicationFramework.GDS;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.ContactData;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks;
using Serilog;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ItinToXRoboticService.CustomerLogic
{
    internal class TAG
    {
        #region Custom Logic for TAG

        private static readonly ILogger _log = Helpers.LogHelper.ItineraryLogger.ForContext(typeof(TAG));

        public static bool ConfigureModelCustomerSpecific(PNRItinDetailsModel PNRItinInfo, IGDS myGDS, List<GeneralRmk> nPads)
        {
            try
            {
                Helpers.LogHelper.AddToLog(_log, "Applying custom logic for Harbor Events Ltd", false, null);
                //Always send documents via email
                PNRItinInfo.SendViaOutlook = false;

                // The first remark containing LOCATION* is used and any later ones are ignored.
                var location = nPads.FirstOrDefault(np => np.OrigData.Contains("LOCATION*"));

                if (null != location)
                {
                    Helpers.LogHelper.AddToLog(_log, "TAG Location details found in PNR Remarks", false, null);

                    // The location is the third '*'-separated field, so A*LOCATION*PARIS gives
                    // PARIS; text with fewer than two '*' makes the index throw, and the catch
                    // rethrows it.
                    PNRItinInfo.TAGOfficeLocation = location.OrigData.Split('*')[2];
                }
                else
                {
                    PNRItinInfo.TAGOfficeLocation = "LONDON";
                }

                //Fetch all emails from PNR and add it to the List if not already existing
                Helpers.LogHelper.AddToLog(_log, "Adding Emails from MT fields", false, null);

                // Only emails of type T are added; other types are skipped.
                myGDS.EmailTransactions.GetEmails().FindAll(em => em.Type == "T").ForEach(em =>
                {

                    PNRItinInfo.EmailAddresses.Add(em.EmailAddress.ToLower());

                });

                PNRItinInfo.FromEmail = "itin@harbor-events.example";
            

                return true;
            }
            catch (Exception e)
            {
                throw e;
            }

        }

        #endregion Custom Logic for TAG

    }
}
