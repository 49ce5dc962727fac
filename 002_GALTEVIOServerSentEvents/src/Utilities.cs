/*
 * Reads app settings and writes debug log lines. Logging depends on the DebugSSE setting, read on
 * every call, and each line is appended to a file named by log name, process id and thread id in a
 * log folder under the application base. OverrideBlank turns setting text into a bool, using a
 * default for blank values. GetAppString and writeToLog call each other; the error paths in
 * GetAppString pass skipGetAppString as true, so a failing settings read does not loop back into
 * GetAppString.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace GALTEVIO.ServerSentEvents
{
    class Utilities
    {
        public string GetConnectionString()
        {
            return this.GetAppString("ConnectionString");
        }

        /// <summary>
        /// A key absent from AppSettings falls back to AppSettingsReader, which throws for a
        /// missing key; that error is logged and the result is an empty string, as it is for any
        /// other exception.
        /// </summary>
        public string GetAppString(string sKey)
        {
            try
            {
                string retVal = "";
                if (ConfigurationManager.AppSettings[sKey] == null)
                {
                    AppSettingsReader oAppSettings = new AppSettingsReader();
                    try
                    {
                        retVal = (String)(oAppSettings.GetValue(sKey, typeof(System.String)));
                    }
                    catch (Exception e)
                    {
                        writeToLog(DateTime.Now.ToString() + " EXCEPTION: " + e.Message, "SSE", true);
                        writeToLog(DateTime.Now.ToString() + " EXCEPTION: " + e.StackTrace, "SSE", true);
                        return "";
                    }
                    return retVal;
                }
                else
                {
                    return ConfigurationManager.AppSettings[sKey];
                }
            }
            catch(Exception e)
            {
                writeToLog(DateTime.Now.ToString() + " EXCEPTION: " + e.Message, "SSE", true);
                writeToLog(DateTime.Now.ToString() + " EXCEPTION: " + e.StackTrace, "SSE", true);
                return "";
            }
        } //end of GetAppString

        /// <summary>
        /// Each line is prefixed with the company key; for example "x" logged for company 7 becomes
        /// "companyKey=7 x". A missing or blank DebugSSE means nothing is written.
        /// </summary>
        public void writeToLog(string ms, string fileName = "SSE", bool skipGetAppString = false, string companyKey = "none")
        {
            bool myDebugSSE = false;
            string managedThreadId = Thread.CurrentThread.ManagedThreadId.ToString();

            // Write debug notes if DebugSSE is true in the app settings
            if (skipGetAppString)
            {
                // Reads the setting directly, so logging an error from GetAppString cannot call
                // GetAppString again.
                myDebugSSE = this.OverrideBlank(ConfigurationManager.AppSettings["DebugSSE"], false);
            }
            else
            {
                myDebugSSE = this.OverrideBlank(GetAppString("DebugSSE"),false);
            }
            ms = "companyKey=" + companyKey + " " + ms;
            if (myDebugSSE)
            {
                // For log name SSE, process 1234 and thread 5, the file is SSE_1234_5.wjlog. Code
                // resumed after ConfigureAwait(false) can land on different threads, so lines from
                // one loop can spread over several files.
                string logFileName = 
                    Process.GetCurrentProcess().Id
                    + "_" + managedThreadId;

                // Inside the log folder, write a log file named with PID/ThreadId/Object file name.  
                StreamWriter log;
                // Opens in append mode and does not create the log folder, so a missing folder
                // makes this throw to the caller.
                log = new StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\\log\\" + fileName + "_" + logFileName + ".wjlog", true);
                log.WriteLine(ms);
                log.Close();
                log = null;
            }
        }//end of writeToLog

        /// <summary>
        /// Receives the sErrMsg text each time OverrideBlank meets a value it cannot read.
        /// </summary>
        private ArrayList arrErrors = new ArrayList();

        /// <summary>
        /// Null or empty returns sOverride; "true" or "false" in any case and "1" or "0" give their
        /// bool. Anything else, such as "yes" or " true" with a space, returns false rather than
        /// sOverride and records sErrMsg when one is given.
        /// </summary>
        public bool OverrideBlank(object sValue, bool sOverride, String sErrMsg = "")
        {
            // This method is intended to be used with empty objects or objects containing strings.
            if (sValue == null)
            {
                return sOverride;
            }
            else
            {
                if (sValue.ToString().Length == 0)
                {
                    return sOverride;
                }
                else
                {
                    if (
                        (sValue.ToString().ToUpper() == "TRUE" 
                        || sValue.ToString().ToUpper() == "FALSE" 
                        || sValue.ToString() == "1") 
                        || sValue.ToString() == "0")
                    {
                        if (sValue.ToString() == "1")
                        {
                            return true;
                        }
                        if (sValue.ToString() == "0")
                        {
                            return false;
                        }
                        // Only "true" or "false" reach this point, and Convert.ToBoolean parses
                        // them ignoring case.
                        return System.Convert.ToBoolean(sValue);
                    }
                    else
                    {
                        if (sErrMsg.Length > 0)
                        {
                            this.ErrorAdd(sErrMsg);
                        }
                        return false;
                    }
                }
            }
        }//end of OverrideBlank

        public void ErrorAdd(String sError)
        {
            this.arrErrors.Add(sError);
        }//end of ErrorAdd

    }
}
