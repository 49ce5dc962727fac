/*
 * Reads bookings waiting on a GDS queue for each configured office, builds itinerary details from
 * the booking's "I2X*" remarks, and sends them through the itinerary API. GenerateItineraries
 * opens one GDS session in web-service mode, emulates into each office where needed, counts the
 * configured queue category and hands non-empty categories to ProcessQueue. ProcessQueue walks the
 * bookings one at a time. For each booking it decides whether to ignore it back onto the queue,
 * reject it through RejectPNR, or end it through EndPNROnQueue. All of these share the myGDS
 * session, the current office settings (read by RejectionQ) and the configuration (read by
 * RemarkMaxLength), so GenerateItineraries must set them before anything else runs.
 */
using ItinToXAPI;
using ItinToXAPI.Models;
using ItinToXRoboticService.ConfigFiles;
using ItinToXRoboticService.CustomerLogic;
using ItinToXRoboticService.Helpers;
using Navitas.ApplicationFramework.Common.GDS.BookingFile.Segments;
using Navitas.ApplicationFramework.DependancyManager;
using Navitas.ApplicationFramework.GDS;
using Navitas.ApplicationFramework.Models.GDS.BookingFile.Remarks;
using Navitas.ApplicationFramework.Models.GDS.Queues;
using Navitas.ApplicationFramework.Shared;
using Serilog;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ItinToXRoboticService
{
    class PNRProcessing
    {
        private static readonly ILogger _log =
          LogHelper.ItineraryLogger.ForContext<PNRProcessing>();

        /// <summary>
        /// Set at the start of GenerateItineraries; RemarkMaxLength reads its GDS name.
        /// </summary>
        ConfigModel CModel { get; set; }
        /// <summary>
        /// The office being processed, replaced on each pass of the office loop; RejectionQ reads
        /// its office ID and reject queue.
        /// </summary>
        PCCSettings currentPCCOfficeIDData { get; set; }

        /// <summary>
        /// The single GDS session shared by every office and booking, and set to null once signed
        /// off.
        /// </summary>
        IGDS myGDS;

        /// <summary>
        /// Cache for RemarkMaxLength. It stays null for a GDS name outside the three handled cases,
        /// so that lookup is repeated on every read.
        /// </summary>
        int? _remarkMaxLength;
        /// <summary>
        /// Longest general remark text sent in one piece, chosen from the configured GDS name
        /// regardless of case. When it is null, the lifted comparison msg.Length &gt; null in
        /// RejectPNR is false, so each message goes out as one remark.
        /// </summary>
        int? RemarkMaxLength
        {
            get
            {
                if (_remarkMaxLength == null)
                {
                    switch (CModel.GDSToUse.ToUpper())
                    {
                        case "GALILEO":
                            _remarkMaxLength = 87;
                            break;
                        case "AMADEUS":
                            _remarkMaxLength = 124;
                            break;
                        case "SABRE":
                            _remarkMaxLength = 70;
                            break;
                    }
                }

                return _remarkMaxLength;
            }
        }

        public void GenerateItineraries(ConfigModel cModel)
        {
            // Stored before the try so RemarkMaxLength can use it during any later rejection.
            CModel = cModel;
            string currentGDS;
            try
            {
                currentGDS = CModel.GDSToUse.ToUpper();

                //Initialise the GDS
                 LogHelper.AddToLog(_log, "Setting up GDS - " + currentGDS);
                 // The selector is asked for "AMADEUSSPC" when Amadeus is configured; ProcessQueue
                 // later checks GDSName against "AmadeusSPC" for this same session.
                 myGDS = GDSSelector.GetGDS(currentGDS == "AMADEUS" ? "AMADEUSSPC" : currentGDS);

                LogHelper.AddToLog(_log, "Initialising GDS for Web Service Mode");
                myGDS.TurnOnWebServicesMode(CModel.WebServiceAPICredentials);

                //For each PCC/Offce ID
                CModel.PCCorOfficeIDs.ForEach(delegate (PCCSettings pccObj)
                {
                    // Set before the ID check, so RejectionQ always reflects the office whose
                    // bookings are currently being handled.
                    currentPCCOfficeIDData = pccObj;

                    // Entries with an empty office ID are skipped without logging.
                    if (!string.IsNullOrEmpty(pccObj.PCCorOfficeID))
                    {
                        // Sabre never emulates; other GDSs emulate only when the configuration
                        // asks for it.
                        if (currentGDS != "SABRE" && CModel.NeedToEmulate)
                        {
                            if (!myGDS.SessionTransactions.EmulateGDSID(null, null, pccObj.PCCorOfficeID))
                            {
                                LogHelper.AddToLog(_log, "UNABLE EMULATE INTO " + pccObj.PCCorOfficeID + " - please check settings and try again", true);
                                LogHelper.AddToLog(_log, string.Format("RESPONSE RECEIVED : {0}", myGDS.HostTransactions.LastStructuredResponse.RawResponse), true);
                                // Returns from this office's delegate only, so ForEach moves on to
                                // the next office.
                                return;
                            }
                        }

                        LogHelper.AddToLog(_log, "** PROCESSING OFFICE ID : " + pccObj.PCCorOfficeID + ", QUEUE : " + pccObj.ProcessQ);

                        //Queue Count
                        LogHelper.AddToLog(_log, "Performing Queue Count");
                        //----Find and C in the queue number and split it in two. Eg. 111C1 is QNum 111 + Cat 1
                        string qNum = pccObj.ProcessQ.Split('C')[0];
                        // Splits the queue setting on 'C'. For example, "111C1" gives queue "111"
                        // and category "1", while "111" alone gives category "0".
                        string QueueCat = pccObj.ProcessQ.Split('C').Length > 1 ? pccObj.ProcessQ.Split('C')[1]
                                                                                : "0";

                        // Only the category whose ID matches exactly is used. A missing queue or
                        // category gives null and takes the error branch below.
                        QueueCategory qCatData = myGDS.QueueTransactions.QueueCount(qNum).Categories.Where(cat => cat.CategoryId == QueueCat)
                                                                                                    .FirstOrDefault();
                        //If queue and category exists

                        if (qCatData != null)
                        {
                            if (qCatData.NumInCategory > 0)
                            {
                                LogHelper.AddToLog(_log, string.Format("{0} PNR's found to process", qCatData.NumInCategory));
                                // Any exception thrown in ProcessQueue, such as a failed queue
                                // sign-in, leaves the ForEach and reaches the outer catch, so the
                                // remaining offices are not processed.
                                ProcessQueue(qNum, qCatData);
                            }
                            else
                            {
                                LogHelper.AddToLog(_log, "No PNR's found on queue for processing");
                            }
                        }
                        else
                        {
                            LogHelper.AddToLog(_log, "*** ERROR - QUEUE OR CATEGORY " + pccObj.ProcessQ + " DOES NOT EXIST OR HAS NO BOOKINGS ***" + Environment.NewLine, true);
                        }
                    }
                });
            }
            catch (Exception ex)
            {
                LogHelper.AddToLog(_log, "Error occured Generating Itineraries", true, ex);
            }
            finally
            {
                //Sign Off
                try
                {
                    // Runs even after an error so the session leaves the queue and is cleaned up.
                    // If GetGDS failed, myGDS is null here and the resulting exception is caught
                    // below.
                    myGDS.QueueTransactions.IgnoreBookingFileAndExitQueue();
                    myGDS.CleanUpGDS();
                    myGDS = null;
                }
                catch (Exception te)
                {
                    // The null-conditional call skips cleanup when no session was ever created.
                    myGDS?.CleanUpGDS();
                    myGDS = null;
                }
            }
        }

        /// <summary>
        /// Handles each booking in one queue category: retrieves it, checks it, builds
        /// PNRItinDetailsModel from remarks and calls the API. The finally block chooses how each
        /// booking leaves the queue.
        /// </summary>
        private void ProcessQueue(string queueNum, QueueCategory qCatData)
        {
            LogHelper.AddToLog(_log, "Signing into Queue " + queueNum + " Cat " + qCatData.CategoryId);

            // Collects the rejection reasons for the current booking. It is cleared at the end of
            // every iteration so reasons never carry over to the next booking.
            List<string> RejectionMsgs = new List<string>();

            // A failed sign-in throws rather than continuing, because the loop below relies on the
            // session sitting on this queue.
            if (!myGDS.QueueTransactions.SignIntoQueue(queueNum, qCatData.CategoryId))
            {
                throw new Exception(string.Format("*** FAILED TO SIGN INTO QUEUE - ERROR RESPONSE RECIEVED : {0}", myGDS.HostTransactions.LastStructuredResponse.RawResponse));
            }

            // Record locator of the last booking accepted. A repeat of it means the GDS served the
            // same booking again.
            string prevrecordl = string.Empty; 
            // When true, the finally block puts the booking back with IgnoreOntoQueue instead of
            // ending or rejecting it.
            bool dontEnd = false;
            // For all PNR's in queue and category
            for (int q = 0; q < qCatData.NumInCategory; q++)
            {
                // The loop runs as many times as the count taken before sign-in. Each pass
                // retrieves whatever booking the queue currently presents.
                dontEnd = false;
                try
                {
                    LogHelper.AddToLog(_log, string.Format("Processing booking {0} of {1}", q + 1, qCatData.NumInCategory));

                    //Retrieve current booking
                    if (!myGDS.BookingFileTransactions.RetrieveCurrentBookingFile())
                    {
                        LogHelper.AddToLog(_log, string.Format("*** UNABLE TO RETRIEVE PNR - ERROR RESPONSE RECEIVED : {0}", myGDS.HostTransactions.LastStructuredResponse.RawResponse), true);
                        // Setting dontEnd before continue matters because continue still runs the
                        // finally block, which must ignore rather than end the booking.
                        dontEnd = true;
                        continue;
                    }
                   
                    string recordll = myGDS.GeneralInfoTransactions.GetGeneralInfo().RecordLocator;
                    // An empty locator, or one equal to the previous booking's locator, is ignored
                    // back onto the queue without being processed.
                    if (string.IsNullOrEmpty(recordll) || recordll == prevrecordl)
                    {
                        string msg = recordll == prevrecordl ? "*** CURRENT RECLOC EQUALS PREVIOUS RECLOC - PREVIOUS BOOKING STILL IN SESSION - IGNORING PNR ***"
                                                              : "*** UNABLE TO DETERMINE RECORD LOCATOR - ERROR OCCURED RETRIEVING SESSION INFO FROM GDS ***";
                        LogHelper.AddToLog(_log, msg);
                        dontEnd = true;
                        continue;
                    }
                    // Recorded only after the checks pass, so ignored bookings never become the
                    // comparison value.
                    prevrecordl = recordll;

                    LogHelper.AddToLog(_log, "Processing PNR : " + recordll);

                    //Only process if there are active air, hotel or car segments in booking
                    if (new SegmentFunctions().GetAllSegmentsInDateOrderBasic(myGDS).Where(seg => !seg.IsPast && ((seg is Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments.FlightBasic) ||
                                                                                                                   (seg is Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments.HotelBasic) ||
                                                                                                                   (seg is Navitas.ApplicationFramework.Models.GDS.BookingFile.Segments.CarBasic))).Count() > 0)
                    {
                        // Only bookings with at least one non-past flight, hotel or car segment
                        // reach this branch.
                        API itinAPI = new API(myGDS);
                        PNRItinDetailsModel PNRItinDetails = new PNRItinDetailsModel();
                        //Collect Remarks
                        List<GeneralRmk> Remarks = myGDS.RemarkTransactions.GetGeneralRemarks();

                        // Only general remarks that begin with "I2X*" drive the settings below.
                        // Each value is the third '*'-separated field; for example,
                        // "I2X*TEMPLATE*NAME" gives "NAME". A remark with fewer than three fields
                        // throws, and the outer catch then rejects the booking.
                        List<GeneralRmk> itinRemarks = Remarks.FindAll(np => np.OrigData.StartsWith("I2X*"));

                        bool continueProcessing = true;

                        //Customer Specific Logic
                        if (CModel.CustomisationInfo.CustomisationRequired)
                        {
                            // Customer logic runs before the remark parsing, so matching I2X
                            // remarks override the values it sets. Names other than "TAG" and
                            // "TELVONEX" are ignored.
                            switch (CModel.CustomisationInfo.CustomisationName)
                            {
                                case "TAG":
                                    continueProcessing = TAG.ConfigureModelCustomerSpecific(PNRItinDetails, myGDS, Remarks);
                                    itinAPI.ActivateCustomisationLogic("TAGMode");
                                    break;
                                case "TELVONEX":
                                    continueProcessing = SoldaRix.ConfigureModelCustomerSpecific(PNRItinDetails, myGDS, Remarks);
                                    itinAPI.ActivateCustomisationLogic("TELVONEXMode");
                                    break;
                            }
                        }

                        if (!continueProcessing)
                        {
                            // Skips remark parsing and the API call. The finally block still ends
                            // the booking normally, because dontEnd is false and no rejection
                            // message exists.
                            continue;
                        }

                        //EMAIL REMARKS
                        List<GeneralRmk> emailRemarks = itinRemarks.FindAll(np => np.OrigData.Contains("EMAILTO*"));
                        if (emailRemarks.ToList().Count() > 0)
                        {
                            LogHelper.AddToLog(_log, "EMAIL details found in PNR Remarks");
                            // Earlier addresses are cleared only when at least one EMAILTO remark
                            // exists; otherwise any addresses already in the model are kept.
                            PNRItinDetails.EmailAddresses.Clear();
                            // Each address is decoded from remark-safe text: "//" becomes "@" and
                            // "__" becomes "-". For example, "A__B//C" becomes "A-B@C".
                            emailRemarks.ForEach(npe => PNRItinDetails.EmailAddresses.Add(npe.OrigData.Split('*')[2].Replace("//", "@").Replace("__", "-")));
                        }

                        //TEMPLATE
                        GeneralRmk templateRemark = itinRemarks.Where(np => np.OrigData.Contains("TEMPLATE*")).FirstOrDefault();
                        if (templateRemark != null)
                        {
                            LogHelper.AddToLog(_log, "TEMPLATE details found in PNR Remarks");
                            // Only the first matching TEMPLATE remark is used; any later ones are
                            // ignored.
                            PNRItinDetails.TemplateName = templateRemark.OrigData.Split('*')[2];
                        }

                        // REMARK
                        GeneralRmk RemarkRemark = itinRemarks.Where(np => np.OrigData.Contains("REMARK*")).FirstOrDefault();
                        if (RemarkRemark != null)
                        {
                            LogHelper.AddToLog(_log, "REMARK details found in PNR Remarks");
                            PNRItinDetails.RemarkName = RemarkRemark.OrigData.Split('*')[2];
                        }

                        //OUTPUT
                        GeneralRmk outputRemark = itinRemarks.FirstOrDefault(np => np.OrigData.Contains("OUTPUT*"));
                        if (outputRemark != null)
                        {
                            LogHelper.AddToLog(_log, "OUTPUT options found in PNR Remarks");
                            // The output field is split on '/', so "A/B" adds two OutputType
                            // entries.
                            foreach (string outputType in outputRemark.OrigData.Split('*')[2].Split('/'))
                            {
                                PNRItinDetails.OutputTypes.Add(new OutputType(outputType));
                            }
                        }

                        //EMAIL HEADER
                        var emailHeaderRemarks = itinRemarks.Where(np => np.OrigData.Contains("HEADER*"));
                        if (emailHeaderRemarks.Any())
                        {
                            // The header is reset only when HEADER remarks exist, so the model's
                            // existing header is kept otherwise.
                            PNRItinDetails.EmailHeader = string.Empty;
                            LogHelper.AddToLog(_log, "HEADER details found in PNR Remarks");
                        }

                        // Every HEADER remark is appended in remark order, each followed by a
                        // newline.
                        emailHeaderRemarks.ToList().ForEach(np => PNRItinDetails.EmailHeader += np.OrigData.Split('*')[2] + Environment.NewLine);

                        //EMAIL FOOTER
                        var emailFooterRemarks = itinRemarks.Where(np => np.OrigData.Contains("FOOTER*"));
                        if (emailFooterRemarks.Any())
                        {
                            PNRItinDetails.EmailFooter = string.Empty;
                            LogHelper.AddToLog(_log, "FOOTER details found in PNR Remarks");
                        }

                        // Every FOOTER remark is appended in the same way as the header lines.
                        emailFooterRemarks.ToList().ForEach(np => PNRItinDetails.EmailFooter += np.OrigData.Split('*')[2] + Environment.NewLine);

                        // AGENT NAME
                        GeneralRmk agentRemark = itinRemarks.Where(np => np.OrigData.Contains("AGENT*")).FirstOrDefault();
                        if (agentRemark != null)
                        {
                            LogHelper.AddToLog(_log, "AGENT NAME details found in PNR Remarks");
                            PNRItinDetails.AgentName = agentRemark.OrigData.Split('*')[2];
                        }

                        // FROM EMAIL
                        GeneralRmk fromemailRemark = itinRemarks.Where(np => np.OrigData.Contains("EMAILFROM*")).FirstOrDefault();
                        if (fromemailRemark != null)
                        {
                            LogHelper.AddToLog(_log, "FROM EMAIL details found in PNR Remarks");
                            // Decoded with the same "//" to "@" and "__" to "-" rules as the
                            // EMAILTO addresses.
                            PNRItinDetails.FromEmail = fromemailRemark.OrigData.Split('*')[2].Replace("//", "@").Replace("__", "-");
                        }

                        // 12 / 24 HOUR CLOCK 
                        GeneralRmk clockFormatRemark = itinRemarks.Where(np => np.OrigData.Contains("CLOCK*")).FirstOrDefault();
                        if (clockFormatRemark != null)
                        {
                            LogHelper.AddToLog(_log, "12/24 hour details found in PNR Remarks");
                            // Any value containing "24" selects the 24-hour format; for example,
                            // "12" sets it to false.
                            PNRItinDetails.TimeFormatIs24Hrs = clockFormatRemark.OrigData.Split('*')[2].Contains("24");
                        }

                        //Call the API
                        try
                        {
                            LogHelper.AddToLog(_log, string.Format("Generating Itinerary for {0}", recordll));
                            if (itinAPI.SendItinerary(PNRItinDetails))
                            {
                                LogHelper.AddToLog(_log, "Itinerary successfully sent");
                            }
                            else
                            {
                                // A false result with no exception is recorded as a rejection,
                                // which sends the booking to the reject queue in the finally
                                // block.
                                RejectionMsgs.Add("ITIN2X ROBOT ERROR -  " + PNRItinDetails.Error);
                            }
                        }
                        catch (Exception ex)
                        {
                            LogHelper.AddToLog(_log, "Exception generating Itinerary for " + recordll, true, ex);
                            // Rethrown to the outer catch, which adds a general-error rejection
                            // message for this booking.
                            throw ex;
                        }
                    }
                    else
                    {
                        LogHelper.AddToLog(_log, "No active Air, Car, Hotel segments found in PNR");
                        // The remark is written and the booking is then ended through the finally
                        // block, which saves the remark.
                        myGDS.RemarkTransactions.SendGeneralRemark("N", "", "ITIN NOT SENT - NO ACTIVE SEGMENTS FOUND IN PNR");
                    }
                }
                catch (Exception ex)
                {
                    // Catches failures from any step of this booking, so the loop moves on to the
                    // next booking instead of stopping.
                    LogHelper.AddToLog(_log, "Error while processing PNR - moving PNR to rejection queue", true, ex);
                    RejectionMsgs.Add("ITIN2X ROBOT ERROR - GENERAL ERROR OCCURED - " + ex.Message.ToUpper());
                }
                finally
                {
                    //If ignore then ignore onto queue
                    if (dontEnd)
                    {
                        // Ignore takes priority over rejection; only one of the three outcomes
                        // runs for each booking.
                        myGDS.QueueTransactions.IgnoreOntoQueue();
                    }
                    //If there are rejection msgs then reject
                    else if (RejectionMsgs.Count > 0)
                    {
                       RejectPNR(RejectionMsgs);
                    }
                    else
                    {

                        // A successful booking is ended without being retrieved again.
                        EndPNROnQueue(false);

                        //For Amadeus, if ending returned the previous booking and the queue has been left, sign back into the queue
                        if (myGDS.GDSName == "AmadeusSPC")
                        {
                            LogHelper.AddToLog(_log, $"TESTING - Last end response {myGDS.HostTransactions.LastStructuredResponse.RawResponse}");
                            LogHelper.AddToLog(_log, "TESTING - Previous RecLoc " + prevrecordl);

                            // For Amadeus, ending can return the booking just handled instead of
                            // the next one. The response is checked for that booking's locator,
                            // held in prevrecordl.
                            if (myGDS.HostTransactions.LastStructuredResponse.RawResponse.ToString().Contains("<controlNumber>" + prevrecordl + "</controlNumber>"))
                            {
                                // Sign-back is only attempted when more bookings remain in the
                                // counted total; for example, with a count of 3 and q equal to 2,
                                // it is skipped.
                                if (q < qCatData.NumInCategory - 1)
                                {
                                    LogHelper.AddToLog(_log, "TESTING - Got last recloc back when ending PNR, checking if no longer on queue");
                                    myGDS.BookingFileTransactions.RetrieveCurrentBookingFile();
                                    // If retrieving now produces this specific fault text, the
                                    // session has left the queue and signs back into the same
                                    // queue and category.
                                    if (myGDS.HostTransactions.LastStructuredResponse.RawResponse.ToString().Contains("<faultstring>15|Application|INVALID</faultstring>"))
                                    {
                                        LogHelper.AddToLog(_log, "TESTING - No longer on queue so signing back in");
                                        myGDS.QueueTransactions.SignIntoQueue(queueNum, qCatData.CategoryId);
                                    }
                                }
                                else
                                {
                                    LogHelper.AddToLog(_log, "TESTING - Got last recloc back when ending PNR however its the last PNR so no need to sign back into queue");
                                }
                            }

                        }
                    }

                    // Cleared after every outcome so the next booking starts with no rejection
                    // reasons.
                    RejectionMsgs.Clear();
                }
            }
        }

        /// <summary>
        /// Builds the bounce target from the current office's reject queue, using the same 'C'
        /// split as the process queue. For example, "50C3" gives queue "50" and category "3", while
        /// "50" leaves the category unset.
        /// </summary>
        QueueBounceData RejectionQ
        {
            get
            {
                QueueBounceData qBounce = new QueueBounceData();
                qBounce.SpecificReceivedFrom = "ITINTOX ROBOTIC";
                qBounce.OfficeID = currentPCCOfficeIDData.PCCorOfficeID;

                //If rejection queue has a C then split it
                if (currentPCCOfficeIDData.RejectQ.Contains("C"))
                {
                    qBounce.QueueNumber = currentPCCOfficeIDData.RejectQ.Split('C')[0];
                    qBounce.Category = currentPCCOfficeIDData.RejectQ.Split('C')[1];
                }
                else
                {
                    qBounce.QueueNumber = currentPCCOfficeIDData.RejectQ;
                }

                return qBounce;
            }
        }

        /// <summary>
        /// Writes each reason as remarks and ends the booking with retrieval. It then moves the
        /// booking to the reject queue. Failures are logged, not thrown.
        /// </summary>
        private void RejectPNR(List<string> RejectionMsgs)
        {
            RejectionMsgs.ForEach(delegate (string msg)
            {
                //Add to rejection msgs
                LogHelper.AddToLog(_log, "PNR REJECTED : " + msg);
                // Long messages are split into chunks of RemarkMaxLength. For example, with
                // Galileo's 87, a 200-character message is sent as remarks of 87, 87 and 26
                // characters.
                while (msg.Length > RemarkMaxLength)
                {
                    myGDS.RemarkTransactions.SendGeneralRemark("N", "", msg.Substring(0, (int)RemarkMaxLength));
                    msg = msg.Remove(0, (int)RemarkMaxLength);
                }
                myGDS.RemarkTransactions.SendGeneralRemark("N", "", msg);
            });

            LogHelper.AddToLog(_log, "Queuing to Reject Queue - " + currentPCCOfficeIDData.RejectQ);

            //And End the PNR
            EndPNROnQueue(true);

            //Queue To Reject Queue
            if (!myGDS.QueueTransactions.BounceToQueue(new List<QueueBounceData>() { RejectionQ }))
            {
                LogHelper.AddToLog(_log, "ERROR OCCURED QUEUING PNR TO REJECT QUEUE -" + Environment.NewLine + string.Join(",", myGDS.HostTransactions.LastStructuredResponse.ErrorMessages.ToArray()), true);
            }
        }


        /// <summary>
        /// Tries to end the booking with "ITINTOX ROBOTIC" as the received-from text, then once
        /// more with an empty one. Returns true if either attempt succeeds.
        /// </summary>
        bool EndPNROnQueue(bool retrievePNR)
        {
            LogHelper.AddToLog(_log, "Ending PNR");

            //Ending the PNR
            if (!myGDS.QueueTransactions.EndBookingWhilstOnQueue(retrievePNR, "ITINTOX ROBOTIC"))
            {
                LogHelper.AddToLog(_log, string.Format("ERROR ENDING PNR - {0}", myGDS.HostTransactions.LastStructuredResponse), true);

                if (!myGDS.QueueTransactions.EndBookingWhilstOnQueue(retrievePNR, String.Empty))
                {
                    LogHelper.AddToLog(_log, string.Format("ERROR ENDING PNR on 2nd attempt - {0}", myGDS.HostTransactions.LastStructuredResponse), true);
                    // After two failures, a booking ended without retrieval is taken off the
                    // queue. RejectPNR passes true, so this removal is skipped for rejected
                    // bookings.
                    if (!retrievePNR)
                    {
                        myGDS.QueueTransactions.RemoveFromQueue();
                    }
                    return false;
                }
                else
                {
                    LogHelper.AddToLog(_log, "PNR saved successfully on 2nd attempt");
                }
            }

            return true;
        }
    }
}
