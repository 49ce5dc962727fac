/*
 * Manages currency exchange rates for a company: it loads the setup and currency lists, returns
 * rates for a currency and date range, fetches one rate from a remote feed and stores it, saves
 * and deletes grid rows, switches a company preference, and checks import rows. Each request
 * handler starts with initRequest and then checkAccess on "gl_currencyrates" before it runs any
 * query. Every query goes through the shared data object d, and its parameters are cleared with
 * RemoveParameters before each command because the same instance carries them all. Effective dates
 * are stored after getCommonEffectiveDate pins them to a fixed hour in the user's time zone and
 * converts them to UTC. getRates converts them back to local time on the way out. Results reach
 * the client through addTable or data entries and setResponse, and problems are reported with
 * appendError and appendWarning.
 */
using System;
using System.Data;
using System.Net;
using System.IO;
using System.Text;
using System.Security.Cryptography.X509Certificates;
using System.Net.Security;
using GALTEVIO.Framework;
using Newtonsoft.Json.Linq;

namespace MELVOTRO.Modules.Admin.GL
{
	/// <summary>
	/// Implements IValidation through prepImport and validateData, so imported rate rows are
	/// checked before they are saved.
	/// </summary>
	public class CurrencyRate : RemoteObjectHandler,IValidation
	{
		/// <summary>
		/// Holds the certificate callback: CheckValidationResult accepts a server certificate only
		/// when the SSL policy reports no errors at all.
		/// </summary>
		public class CertAllPolicy
		{
			public bool CheckValidationResult(
			   object sender,
				X509Certificate certificate,
			    X509Chain chain,
				SslPolicyErrors sslPolicyErrors)
			{
				return sslPolicyErrors == SslPolicyErrors.None;
			}
		}
		/// <summary>
		/// httpPostXML installs this instance's method as the process-wide ServicePointManager
		/// callback before each feed request, so it also governs other HTTPS calls made afterwards
		/// in the same process.
		/// </summary>
		CertAllPolicy certPolicy = new CertAllPolicy();

		/// <summary>
		/// Builds the first screen load: the setup package when the client still needs it, the
		/// currency lists, default options (all GL companies, month to date, first currency), the
		/// rates for those options and the multi-currency flag.
		/// </summary>
		public com.TheSilentGroup.Fluorine.ASObject loadCurrencyRates(com.TheSilentGroup.Fluorine.ASObject request)
		{			
			if (initRequest(request, true, false) == false) return response;									
			if (!checkAccess("", 0, "gl_currencyrates", true, false, false, "")) return setResponseAccessDenied();
			// The setup lists and preferences are packaged only when loaded("loaded") is false, so
			// repeat calls from a client skip that payload.
			if (!loaded("loaded"))
			{
				string inList = "gl_currencyrates";
				string setupList = "MultiCurrency,UseGLCompany,BlockCurrencyDailyRates,CurrencyID";
				packageSetup(data, "", inList, setupList, "", "");				
			}

			com.TheSilentGroup.Fluorine.ASObject opts = new com.TheSilentGroup.Fluorine.ASObject();
			// The default range runs from the first day of the current month to today, so on 17
			// March it covers 1 to 17 March.
			DateTime startDate = new DateTime(Today.Year, Today.Month, 1); 
			DateTime endDate = Today;
			string defValue = "";


			d.RemoveParameters(false);
			d.AddParameter("@companyKey", companyKey, 0, 0);
			// Returns the currencies linked to the company through tCurrencyCompany, plus the
			// company's own preferred currency from tPreference even when it has no link row.
			dt = d.ExecuteDataTable(CommandType.Text, "select curr.CurrencyID, curr.Description" +
				" from tCurrency curr (nolock)" +
				" where curr.CurrencyID in (select cc.CurrencyID" +
				" from tCurrencyCompany cc (nolock)" +
				" where cc.CompanyKey = @companyKey )" +
				" or curr.CurrencyID = (select pref.CurrencyID from tPreference pref (nolock)" +
				"where pref.CompanyKey = @companyKey )");
			// The same table is sent under two names so the client can fill both the from and the
			// to currency pickers.
			addTable(dt, "currency", "");
            addTable(dt, "tocurrency", "");
			// The default currency is the first row returned; with no rows defValue stays "", the
			// options carry no CurrencyID, and rates are requested for "".
			if (dt.Rows.Count > 0)
			{
				defValue = dt.Rows[0]["CurrencyID"].ToString();
				opts.Add("CurrencyID", defValue);
			}
			// -1 stands for "All" GL companies, the same value getRateFromFeed branches on and
			// prepImport sets for the text "all".
			opts.Add("GLCompanyKey", -1);
			opts.Add("GLCompanyName", "All");
			opts.Add("StartDate", startDate);
			opts.Add("EndDate", endDate);
			data.Add("options", opts);
						
			addTable(getRates(defValue, startDate, endDate, -1), "rates", "");
			
			data.Add("multiCurrencyEnabled", f.multiCurrencyEnabled(companyKey));
			return setResponse();
		}

		/// <summary>
		/// Reloads the rates grid for the currency, date range and GL company the client sends,
		/// through the private overload below.
		/// </summary>
		public com.TheSilentGroup.Fluorine.ASObject getRates(com.TheSilentGroup.Fluorine.ASObject request)
		{
			if (initRequest(request, true, false) == false) return response;
			if (!checkAccess("", 0, "gl_currencyrates", true, false, false, "")) return setResponseAccessDenied();
			
			addTable(getRates(u.OverrideBlank(parms["CurrencyID"]), Convert.ToDateTime(u.OverrideBlank(parms["StartDate"])), Convert.ToDateTime(u.OverrideBlank(parms["EndDate"])), u.OverrideBlank(parms["GLCompanyKey"], 0, "")), "rates", "");
			return setResponse();
		}
		
		/// <summary>
		/// Reads the user's time zone from a DBSession, runs sptCurrencyGetRates for the company,
		/// user, GL company, currency and range, and returns the rows with EffectiveDate shown in
		/// local time.
		/// </summary>
		private DataTable getRates(string currencyID, DateTime startDate, DateTime endDate, long glCompanyKey)
		{
            DataView dv;
			DBSession dbSess = new DBSession();
            dbSess.Load("user", userKey, false);

            long timeZoneIndex = dbSess.TimeZoneIndex;
            
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@UserKey", userKey, 0, 0);
            d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0);
            d.AddParameter("@CurrencyID", currencyID, 0, 0);
            d.AddParameter("@StartDate", startDate, 0, 0);
            d.AddParameter("@EndDate", endDate, 0, 0);
            dv = d.ExecuteDataView("sptCurrencyGetRates");
			// EffectiveDate is stored in UTC by getCommonEffectiveDate, so each row is converted
			// back here; writing through the DataRowView changes the underlying row before ToTable
			// copies the view into a new DataTable.
			if (dv != null)
				foreach (DataRowView dr in dv)
					dr["EffectiveDate"] = f.ToLocalTime(Convert.ToDateTime(dr["EffectiveDate"]),(int)timeZoneIndex);

			return dv.ToTable();
		}

		/// <summary>
		/// Asks the remote feed for one rate and stores it. With a specific GL company it writes
		/// that company's row unless one exists. With -1 it writes the blank GL company row and
		/// then a row for each GL company, skipping any that already have a rate and adding a
		/// warning for each of them.
		/// </summary>
		public com.TheSilentGroup.Fluorine.ASObject getRateFromFeed(com.TheSilentGroup.Fluorine.ASObject request)
		{
			if (initRequest(request, true, false) == false) return response;
			if (!checkAccess("", 0, "gl_currencyrates", true, false, false, "")) return setResponseAccessDenied();

			string fromCurr = u.OverrideBlank(parms["CurrencyID"], "");
            string toCurr = u.OverrideBlank(parms["ToCurrencyID"], "");
			long glCompanyKey = u.OverrideBlank(parms["GLCompanyKey"], 0, "");
			// RateDate falls back to the current date and time when the client sends none.
			DateTime effDate = u.OverrideBlank(parms["RateDate"], DateTime.Now, "");
			string msg = "";
            string msg1 = "";



			//get the time zone
			DBSession dbSess = new DBSession();
            dbSess.Load("user", userKey, false);
            long timeZoneIndex = dbSess.TimeZoneIndex;
			
			// The normalized date is the one stored and used in the blank GL company check; the
			// per-company existence checks pass effDate as both the start and the end of the
			// range.
			DateTime commonEffDate = getCommonEffectiveDate(effDate);

            string rdfcur = f.GetPreference(companyKey, "CurrencyID");
			string from = "";
			// Without a target currency, the company's preferred currency from preferences is
			// requested, so CurrencyID "EUR" with no ToCurrencyID asks the feed for EUR to the
			// home currency.
			if (toCurr.Length > 0)	//if we have toCurr
			{
                from = "FromCurrency=" + fromCurr + "&ToCurrency=" + toCurr + "&EffectiveDate=" + effDate.ToShortDateString();
			}
			else
			{
				from = "FromCurrency=" + fromCurr + "&ToCurrency=" + rdfcur + "&EffectiveDate=" + effDate.ToShortDateString();
			}
            string endPoint = "https://admin.exchange-rates.example/services/ExchangeRates.aspx";
            // The whole query string is passed through u.EncryptQS and appended after "?", so the
            // feed receives a single encoded value.
            from = u.EncryptQS(from);
			endPoint += "?" + from;


			string strResults = "";
				strResults = httpPostXML(endPoint);


			// httpPostXML reports its own failures with appendError and returns "", so errorsExist
			// ends the request here, before anything is stored.
			if (errorsExist) return setResponse();

			if (strResults.Length == 0)
			{
				return setResponse();      
			}

			// A reply containing "**" is treated as a message from the feed and passed to the
			// client as a row error.
			if (strResults.Contains("**"))
			{
				appendError(strResults, "row", "", "");
				return setResponse();
			}


			string[] pipe = strResults.Split('|');
			if (pipe.Length == 0)
			{
				return setResponse();
			}

			// The rate is the second '*'-separated piece of the first '|'-separated segment, so a
			// reply "A*0.9123|..." yields 0.9123; with fewer than two pieces nothing is stored.
			string[] star = pipe[0].ToString().Split('*');
			if (star.Length < 2)
			{
				return setResponse();
			}
			double dRate = Convert.ToDouble(star[1]);
			
			decimal rate = 0;
            string filter;
			DataView dvRates;
            
            
            //GL Company is not blank so just update for that GL Company
            if (glCompanyKey != -1)
            {
                // Single GL company branch: this looks for existing rates for the currency on
                // effDate, with user key 0.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", 0L, 0, 0);
                d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0);
                d.AddParameter("@CurrencyID", fromCurr, 0, 0);
                d.AddParameter("@StartDate", effDate, 0, 0);
                d.AddParameter("@EndDate", effDate, 0, 0);
                dvRates = d.ExecuteDataView("sptCurrencyGetRates");
                if (d.Populated)
                {
                    // For a positive key the view is narrowed to this target currency and GL
                    // company. With key 0 no filter is applied, so any rate for the currency on
                    // that day blocks the insert.
                    if (glCompanyKey > 0)
                    {
                        filter = "ToCurrencyID = '" + toCurr.Replace("'", "''") + "' AND GLCompanyKey = " + glCompanyKey;
                        dvRates.RowFilter = filter;
                    }
                    // An existing rate leaves the stored value unchanged and only adds a warning
                    // to the response.
                    if (dvRates.Count > 0)
                    {
                        msg = "An exchange rate already exists for this GL Company and Currency";
                        appendWarning(msg);
                        return setResponse();
                    }
                }


                // Key 0 is passed to the same procedure updateRate calls with a row's own key;
                // @ToCurrencyID is added only when a target currency was given.
                d.RemoveParameters(false);
                d.AddParameter("@CurrencyRateKey", 0L, 0, 0);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0);
                d.AddParameter("@EffectiveDate", commonEffDate, 0, 0);
                d.AddParameter("@ExchangeRate", dRate, 0, 0);
                d.AddParameter("@CurrencyID", fromCurr, 0, 0);
                if (toCurr.Length > 0) 
                {
                    d.AddParameter("@ToCurrencyID", toCurr, 0, 0);
                }

                d.ExecNonQuery("sptCurrencyRateUpdate");

                // A failure while writing the event log is ignored, so a stored rate is never
                // reported as failed because of logging.
                try
                {
                    f.LogEvent(userKey, "Currency", 0, "Update Currency Rate", 0, "Exchange Rate from " + fromCurr + " to " + toCurr + " updated from " + rate + " to " + dRate + " for GL Company " + u.OverrideBlank(glCompanyKey, 0, "") + " on " + commonEffDate.ToShortDateString(), "", "", 0);
                }
                catch (Exception)
                {
                }
            }
            else
            {
                //Insert optional for GL Company is Empty or Null (same record in tCurrency as blank GL Company)
                d.RemoveParameters(false);
                // All GL companies branch: first the blank GL company row (GLCompanyKey is null)
                // for this currency and date is looked up.
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@RateDate", commonEffDate, 0, 0);
                d.AddParameter("@CurrencyID", fromCurr, 0, 0);
                string sql = "Select ExchangeRate";
                sql += " from tCurrencyRate (nolock)";
                sql += " where CompanyKey =  @CompanyKey";
                // The CONVERT to varchar style 101 and back drops the time of day from the stored
                // EffectiveDate before it is compared with @RateDate.
                sql += " and CONVERT(smalldatetime, CONVERT(varchar(10), EffectiveDate, 101), 101) = @RateDate";
                sql += " and GLCompanyKey is null";
                sql += " and CurrencyID = @CurrencyID";
                rate = Convert.ToDecimal(d.ExecScalar(CommandType.Text, sql));
                // A positive rate for the blank GL company only adds a warning; otherwise the
                // blank row is written below with GL company key 0.
                if (u.OverrideBlank(rate, 0, "") > 0)
                {
                    msg1 = "An exchange rate already exists for GL Company Is Blank and Currency " + toCurr;
                    appendWarning(msg1);
                }
                else
                {
                    d.RemoveParameters(false);
                    d.AddParameter("@CurrencyRateKey", 0L, 0, 0);
                    d.AddParameter("@CompanyKey", companyKey, 0, 0);
                    d.AddParameter("@GLCompanyKey", 0L, 0, 0);
                    d.AddParameter("@EffectiveDate", commonEffDate, 0, 0);
                    d.AddParameter("@ExchangeRate", dRate, 0, 0);
                    d.AddParameter("@CurrencyID", fromCurr, 0, 0);
                    if (toCurr.Length > 0)
                    {
                        d.AddParameter("@ToCurrencyID", toCurr, 0, 0);
                    }
                    
                    d.ExecNonQuery("sptCurrencyRateUpdate");

                    try
                    {
                        f.LogEvent(userKey, "Currency", 0, "Update Currency Rate", 0, "Exchange Rate from " + fromCurr + " to " + toCurr + " updated from " + rate + " to " + dRate + " for GL Company " + u.OverrideBlank(glCompanyKey, 0, "") + " on " + commonEffDate.ToShortDateString(), "", "", 0);
                    }
                    catch (Exception)
                    {
                    }
                }

                //after insert to the blank GL Company record update each GL Company for this Curreny and GL Company
                d.RemoveParameters(false);
                // Whatever happened to the blank row, every GL company from sptGLCompanyGetList
                // (key -1, current user) is then checked and written on its own.
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                d.AddParameter("@GLCompanyKey", -1, 0, 0);
                DataTable dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLCompanyGetList");
                for (int x = 0; x <= dt.Rows.Count - 1; x++)
                {
                    // msg is reset for each company, so a warning for one company does not stop
                    // the insert for the next.
                    msg = "";
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", companyKey, 0, 0);
                    d.AddParameter("@UserKey", 0L, 0, 0);
                    d.AddParameter("@GLCompanyKey", u.DBValue(dt.Rows[x]["GLCompanyKey"], 0), 0, 0);
                    d.AddParameter("@CurrencyID", fromCurr, 0, 0);
                    d.AddParameter("@StartDate", effDate, 0, 0);
                    d.AddParameter("@EndDate", effDate, 0, 0);
                    dvRates = d.ExecuteDataView("sptCurrencyGetRates");
                    if (d.Populated)
                    {
                        // The view is narrowed to the target currency and this GL company only
                        // when a target currency was given; otherwise any returned rate counts as
                        // existing.
                        if (toCurr.Length > 0)
                        {
                            dvRates.RowFilter = "ToCurrencyID = '" + toCurr.Replace("'", "''") + "' AND GLCompanyKey = " + u.DBValue(dt.Rows[x]["GLCompanyKey"], 0);
                        }
                        if (dvRates.Count > 0)
                        {
                            msg = "An exchange rate already exists for GL Company " + u.DBValue(dt.Rows[x]["GLCompanyName"]) + " and Currency " + toCurr;
                            // The existing rate is kept in rate, which later log lines print as
                            // the "updated from" value.
                            rate = Convert.ToDecimal(u.DBValue(dvRates[0]["ExchangeRate"]));
                            appendWarning(msg);
                        }
                    }
                    // An empty msg means no existing rate was found for this company, so the feed
                    // rate is stored for it.
                    if (string.IsNullOrEmpty(msg))
                    {
                        d.RemoveParameters(false);
                        d.AddParameter("@CurrencyRateKey", 0L, 0, 0);
                        d.AddParameter("@CompanyKey", companyKey, 0, 0);
                        d.AddParameter("@GLCompanyKey", u.DBValue(dt.Rows[x]["GLCompanyKey"], 0), 0, 0);
                        d.AddParameter("@EffectiveDate", commonEffDate, 0, 0);
                        d.AddParameter("@ExchangeRate", dRate, 0, 0);
                        d.AddParameter("@CurrencyID", fromCurr, 0, 0);
                        if (toCurr.Length > 0)
                        {
                            d.AddParameter("@ToCurrencyID", toCurr, 0, 0);
                        }

                        d.ExecNonQuery("sptCurrencyRateUpdate");

                        try
                        {
                            f.LogEvent(userKey, "Currency", 0, "Update Currency Rate", 0, "Exchange Rate from " + fromCurr + " to " + toCurr + " updated from " + rate + " to " + dRate + " for GL Company " + u.DBValue(dt.Rows[x]["GLCompanyName"]) + " on " + commonEffDate.ToShortDateString(), "", "", 0);
                        }
                        catch (Exception)
                        {
                        }
                    }

                }
            
            }

			return setResponse();
		}		
		
		/// <summary>
		/// Saves grid edits: the DataManager wraps the client's "rates" payload, and base.updateDM
		/// sends changed rows to updateRate and deleted rows to deleteRate, keyed by
		/// CurrencyRateKey, with the result returned as keyMap.
		/// </summary>
		public com.TheSilentGroup.Fluorine.ASObject updateRates(com.TheSilentGroup.Fluorine.ASObject request)
		{
			if (initRequest(request, true, false) == false) return response;
			// Passes true as the fifth argument to checkAccess, unlike the read handlers, which
			// pass false.
			if (!checkAccess("", 0, "gl_currencyrates", true, true, false, "")) return setResponseAccessDenied();

			DataManager dm = new DataManager((com.TheSilentGroup.Fluorine.ASObject)parms["rates"]);
			DataManager.UpdateMethodCall saveChanges = new DataManager.UpdateMethodCall(updateRate);
			response["keyMap"] = base.updateDM(dm, "rates", "CurrencyRateKey", ref saveChanges,
				new DataManager.UpdateMethodCall(updateRate),
				new DataManager.DeleteMethodCall(deleteRate), true);
			
			return setResponse();
		}

		/// <summary>
		/// Saves one grid row: it reads the fields with fallbacks, normalizes the date, reads the
		/// current rate for the log, calls sptCurrencyRateUpdate and returns the procedure's return
		/// value to updateDM.
		/// </summary>
		private long updateRate(com.TheSilentGroup.Fluorine.ASObject item)
		{
			string currencyID = u.OverrideBlank(item["CurrencyID"]);
			long currencyRateKey = u.OverrideBlank(item["CurrencyRateKey"], 0, "");
			double exchangeRate = u.OverrideBlank(item["ExchangeRate"], 1.0, "", 7);
			long glCompanyKey = u.OverrideBlank(item["GLCompanyKey"], 0, "");
			DateTime effectiveDate = u.OverrideBlank(item["EffectiveDate"], Today, "");
            string toCurrencyID = u.OverrideBlank(item["ToCurrencyID"], "");
            
            effectiveDate = getCommonEffectiveDate(effectiveDate);

            // The old rate is read before the update so the log line can show both the previous
            // and the new value.
            double oldRate = Convert.ToDouble(getRate(companyKey, glCompanyKey, currencyID, toCurrencyID, effectiveDate));
			

			d.RemoveParameters(false);
			d.AddParameter("@CurrencyRateKey", currencyRateKey, 0, 0);
			d.AddParameter("@CompanyKey", companyKey, 0, 0);
			d.AddParameter("@GLCompanyKey", u.DBValue(glCompanyKey), 0, 0);
			d.AddParameter("@EffectiveDate", effectiveDate, 0, 0);
			d.AddParameter("@ExchangeRate", exchangeRate, 0, 0);
			d.AddParameter("@CurrencyID", currencyID, 0, 0);
            d.AddParameter("@ToCurrencyID", toCurrencyID, 0, 0);
            d.ExecNonQuery("sptCurrencyRateUpdate");

            // A negative return value from the procedure becomes a row error carrying that code,
            // tied to the row's CurrencyRateKey; the row is still logged and the value is still
            // returned.
            if (d.ReturnValue < 0)
            {
               appendError(d.ReturnValue.ToString(), "row", item["CurrencyRateKey"].ToString(),"adminClass");
            }

            try
            {
                f.LogEvent(userKey, "Currency", 0, "Update Currency Rate", 0, "Exchange Rate from " + currencyID + " to " + toCurrencyID + " updated from " + oldRate + " to " + exchangeRate + " for GL Company " + u.OverrideBlank(glCompanyKey,0,"") + " on " + effectiveDate.ToShortDateString(), "", "", 0);
                }
                catch (Exception ex)
                {
                }

			// The return value is also written to the response as CurrencyRateKey, so the last row
			// saved in a batch is the one left there.
			response["CurrencyRateKey"] = d.ReturnValue;
			return d.ReturnValue;
		}

        /// <summary>
        /// Pins a date to a fixed hour of that day in the user's time zone and converts it to UTC,
        /// so the stored value lands on the same day when converted back. For example, 5 March
        /// 09:30 becomes 5 March 12:00 local time before conversion.
        /// </summary>
        private DateTime getCommonEffectiveDate(DateTime effectiveDate)
        {
            //get the time zone
			DBSession dbSess = new DBSession();
            dbSess.Load("user", userKey, false);
            long timeZoneIndex = dbSess.TimeZoneIndex;
						
			
            // One time zone index, 290, uses 13:00 instead of 12:00; every other index uses noon.
            if (timeZoneIndex != 290)
            {
                effectiveDate = new DateTime(effectiveDate.Year, effectiveDate.Month, effectiveDate.Day, 12, 0, 0);
            }
            else
            {
                effectiveDate = new DateTime(effectiveDate.Year, effectiveDate.Month, effectiveDate.Day, 13, 0, 0);
            }

            effectiveDate = f.ToUTCTime(effectiveDate, (int)timeZoneIndex);
            return effectiveDate;
        }

		/// <summary>
		/// Returns the company's full rate list from sptCurrencyGetRateList; unlike getRates, no
		/// time zone conversion is applied to the rows.
		/// </summary>
		public com.TheSilentGroup.Fluorine.ASObject getAllRates(com.TheSilentGroup.Fluorine.ASObject request)
		{
			if (initRequest(request, true, false) == false) return response;
			if (!checkAccess("", 0, "gl_currencyrates", true, false, false, "")) return setResponseAccessDenied();

			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey, 0, 0);
			addTable(d.ExecuteDataTable("sptCurrencyGetRateList"), "list", "");
			
			return setResponse();
		}		

		/// <summary>
		/// Reads the rate row before deleting it so the event log can describe the currency pair,
		/// old rate, GL company and date that were removed.
		/// </summary>
		private void deleteRate(com.TheSilentGroup.Fluorine.ASObject item)
		{
			long currencyRateKey = u.OverrideBlank(item["CurrencyRateKey"], 0, "");

			d.RemoveParameters(false);
            d.AddParameter("@currencyRateKey", currencyRateKey, 0, 0);
            string sql = "SELECT * from tCurrencyRate WHERE CurrencyRateKey = @currencyRateKey";
			
			DataRow currRateDT = d.ExecuteDataRow(CommandType.Text, sql);

			d.RemoveParameters(false);
			d.AddParameter("@CurrencyRateKey", currencyRateKey, 0, 0);
			d.ExecNonQuery("sptCurrencyRateDelete");

            try
            {
                f.LogEvent(userKey, "Currency", 0, "Update Currency Rate", 0, "Exchange Rate from " + u.OverrideBlank(currRateDT["CurrencyID"]) + " to " + u.OverrideBlank(currRateDT["ToCurrencyID"]) + " updated from " + u.OverrideBlank(currRateDT["ExchangeRate"], 0, "").ToString() + " to nothing for GL Company " + u.OverrideBlank(currRateDT["GlCompanyKey"], 0, "").ToString() + " on " + DateTime.Parse(u.OverrideBlank(currRateDT["EffectiveDate"])).ToShortDateString(), "", "", 0);
                }
                catch (Exception ex)
                {
                }
		}

        /// <summary>
        /// Sends postData to endPoint with the given method and timeout, then returns the response
        /// body read as UTF-8. The defaults are POST, an empty body and 180000 ms (three minutes).
        /// Any exception is recorded with appendError and turned into "", which callers check
        /// through errorsExist.
        /// </summary>
        public string httpPostXML(string endPoint, string postData = "", long timeout = 180000, string postType = "POST")
		{
			try
			{
					// Both the certificate callback and the TLS 1.2 protocol setting are static
					// ServicePointManager values, so they stay in force for later requests in the
					// process.
					ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(certPolicy.CheckValidationResult);

                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;

					HttpWebRequest theRequest;
					UTF8Encoding encoding = new UTF8Encoding();

					theRequest = (HttpWebRequest)WebRequest.Create(endPoint);
                    byte[] data = encoding.GetBytes(postData);
                    theRequest.ContentType = "application/x-www-form-urlencoded|application/xml";
					theRequest.ContentLength = data.Length;
					theRequest.Method = postType;


					// The long timeout is cast to int because HttpWebRequest.Timeout is an int in
					// milliseconds.
					theRequest.Timeout = (int)timeout;
					Stream outputStream = theRequest.GetRequestStream();
					outputStream.Write(data, 0, data.Length);
					outputStream.Close();
                    Stream outputStream1 = theRequest.GetResponse().GetResponseStream();
					StreamReader readStream = new StreamReader(outputStream1, Encoding.UTF8);
					string rslt = readStream.ReadToEnd();
					outputStream1.Close();
					readStream.Close();

					theRequest = null;
					outputStream = null;
					readStream = null;

					return rslt.ToString();
			}
			catch (Exception err)
			{
				appendError("An error occurred while getting the exchange rate. Error = " + err.Message, "row", "", "");
				return "";
			}
		}

        /// <summary>
        /// Stores the BlockCurrencyDailyRates flag in the company's tPreference row and logs the
        /// change as a checkbox message.
        /// </summary>
        public com.TheSilentGroup.Fluorine.ASObject changeCurrencyDailyRates(com.TheSilentGroup.Fluorine.ASObject request)
        {
            if (initRequest(request, true, false) == false) return response;
            if (!checkAccess("", 0, "gl_currencyrates", true, true, false, "")) return setResponseAccessDenied();

            
            //update var
            int blockCurrencyDailyRates = Convert.ToInt32(u.OverrideBlank(parms["BlockCurrencyDailyRates"]));

            //update sql
            d.RemoveParameters(false);
            d.AddParameter("@blockCurrencyDailyRates", blockCurrencyDailyRates, 0, 0);
            d.AddParameter("@companyKey", companyKey, 0, 0);
            string sql;
            sql = "update tPreference set BlockCurrencyDailyRates = @blockCurrencyDailyRates where CompanyKey = @companyKey";
            d.ExecNonQuery(CommandType.Text, sql, true);
            
            //Log the change
            string msg = "";
            int oldSetting;
            // The old value is not read from the database; it is taken as the opposite of the new
            // one, so a new value of 1 logs "was Checked".
            if (blockCurrencyDailyRates == 0)
                oldSetting = 1;
            else
                oldSetting = 0;
            msg = "Block Download of Daily Exchange Rates" + formatCheckBoxMessage(ref oldSetting, ref blockCurrencyDailyRates);
            f.LogEvent(companyKey, userKey, "System Setup", 0, "Change", 0, msg, "", "", 0);

            return setResponse();
        }

        /// <summary>
        /// Compares the old and new values: old 1 and new 0 give " was UnChecked", and any other
        /// pair, including equal values, gives " was Checked".
        /// </summary>
        private string formatCheckBoxMessage(ref int oldVal, ref int newVal)
        {
            if (u.OverrideBlank(oldVal, 0, "") > u.OverrideBlank(newVal, 0, ""))
                return " was UnChecked";
            else
                return " was Checked";

        }

		private object getRate(long lCompanyKey, long glCompanyKey, string currencyID, string toCurrencyID, DateTime asOfDate)
		{
            d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey, 0, 0);
			d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0);
			d.AddParameter("@CurrencyID", currencyID, 0, 0);
            d.AddParameter("@ToCurrencyID", toCurrencyID, 0, 0);

            d.AddParameter("@AsOfDate", asOfDate, 0, 0);

            System.Data.SqlClient.SqlParameter exchangeRate = new System.Data.SqlClient.SqlParameter("@ExchangeRate", 1);
			exchangeRate.SqlDbType = SqlDbType.Decimal;
			exchangeRate.Precision = 24;
			exchangeRate.Scale = 7;
			exchangeRate.Direction = ParameterDirection.Output;
			// The output parameters are added directly to d.Parameters after the AddParameter
			// inputs, so they must be added after RemoveParameters and before the call.
			d.Parameters.Add(exchangeRate);

			System.Data.SqlClient.SqlParameter rateHistory = new System.Data.SqlClient.SqlParameter("@RateHistory", 1);
			rateHistory.SqlDbType = SqlDbType.Int;
			rateHistory.Direction = ParameterDirection.Output;
			d.Parameters.Add(rateHistory);

			d.ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRateToCurrency", true);

			double dExchangeRate = Convert.ToDouble(d.GetParameterValue("@ExchangeRate"));

			return dExchangeRate;
		}
			
		/// <summary>
		/// Checks one import row: currency length, date and rate format, the GL company name ("all"
		/// in any case becomes -1, anything else is looked up), and both currency codes. It returns
		/// false when any row error was recorded.
		/// </summary>
		public bool prepImport(ref Validation validation)
		{
			validation.validLength("Currency", 10);
			validation.validDate("EffectiveDate");
			validation.validNumber("ExchangeRate", true, true, 0);

			string glCompName = validation.getFieldValue("GLCompanyKey");
			long glCompKey;
			if (glCompName.ToLower() == "all")
			{
				validation.setEntityKey("GLCompanyKey", -1, false);
			}
			else
			{
				glCompKey = f.ValidGLCompany(validation.companyKey, glCompName, -1);
				validation.setEntityKey("GLCompanyKey", glCompKey, false);
			}

			string curID = validation.getFieldValue("CurrencyID");
			long curr = f.validCurrency(validation.companyKey, curID);
			// validCurrency must return exactly 1 for the code to be accepted; any other result
			// adds a row error.
			if (curr != 1) validation.addRowError("The value '" + curID + "' in field Currency is not valid");
				
			
			string toCurrencyID = validation.getFieldValue("ToCurrencyID");
			// The target currency is optional, so it is checked only when present; its error text
			// also names the field Currency.
			if (!string.IsNullOrEmpty(toCurrencyID))
			{
				long tocurr = f.validCurrency(validation.companyKey, toCurrencyID);
				if (tocurr != 1) validation.addRowError("The value '" + toCurrencyID + "' in field Currency is not valid");
			}

			return !validation.rowErrorsExist;
		}

		/// <summary>
		/// Adds no checks of its own and only reports the row errors that prepImport recorded.
		/// </summary>
		public bool validateData(ref Validation validation)
		{
			return !validation.rowErrorsExist;
		}

	}
}
