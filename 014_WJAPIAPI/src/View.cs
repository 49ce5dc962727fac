/*
 * Handles HTTP verbs for saved report views. GET loads one report by its reportKey query value
 * through ReportingManager and stores its data under "report". POST is refused. PUT saves a batch
 * of 1 to 100 view objects from parms["array"] one at a time through saveListing, appending a
 * success or error entry for each item. DELETE removes a view by reportKey, but only when the
 * AllowAPIDeletes setting converts to true. The handlers share inherited request state, and
 * saveListing overwrites the reportKey field. Exceptions are caught and appended as errors rather
 * than rethrown.
 */
using com.TheSilentGroup.Fluorine;


using System;
using System.Collections;

using System.Web;

using GALTEVIO.Framework;
using GALTEVIO.Reports.Framework.Platinum;

namespace WJAPI.API
{
	public class View : APIBase
	{
		public View(string path)
		{
			this.path = path;
		}


		/// <summary>
		/// A report is loaded only when the query string has a non-empty reportKey; otherwise rep
		/// stays a fresh empty ASObject. A non-numeric key makes long.Parse throw, and that
		/// exception is caught and appended as an error.
		/// </summary>
		public override void getHandler()
		{
			RemoteObjectRequest reqObj = new RemoteObjectRequest(companyKey, userKey);
			ReportingManager rpt = new ReportingManager();
			ASObject rep = new ASObject();

			try
			{
				if(request.QueryString.HasKeys())
				{
					if(request.QueryString["reportKey"] != null)
					{
						if(request.QueryString["reportKey"].Length > 0)
						{
							long reportKey = long.Parse(request.QueryString["reportKey"]);

							reqObj.clearParams();
							reqObj.addParam("reportKey", reportKey);

							rep = rpt.loadReport(reqObj);
						}
					}
				}
			}
			catch(Exception ex)
			{
				appendError("Unknown error: " + ex.Message);
			}
			finally
			{
			}

			// This line sits after the try block, so the "report" entry is added whether or not a
			// report was loaded.
			data.Add("report", rep["data"]);
		}

		/// <summary>
		/// POST isn't supported here, so every call gets responseInvalid.
		/// </summary>
		public override void postHandler()
		{
			responseInvalid();
		}

		public override void putHandler()
		{
			ASObject reqObj = new ASObject();
			ASObject rtn = new ASObject();
			ASObject err = new ASObject();
			// The batch size is checked before anything is saved. More than 100 items gets error
			// -900 with TOO_MANY_REQUESTS, and an empty array gets -901 with BAD_REQUEST. The
			// dynamic cast needs parms["array"] to expose Length at runtime, as an array does.
			if(Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
			{
				rtn.Clear();
				rtn.Add("error", responseErrors(Convert.ToInt32("-900"), "company"));
				appendError(rtn);
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
			}
			else if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
			{
				rtn.Clear();
				rtn.Add("error", responseErrors(Convert.ToInt32("-901"), "company"));
				appendError(rtn);
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
			}
			else
			{
				// saveListing overwrites the reportKey field with each save's result. The value
				// from before the loop is kept here and restored at the top of each pass. With
				// three items, each one starts from that same reportKey rather than the key
				// returned for the item before it.
				var startReportKey = reportKey;
				foreach(ASObject asReport in (IEnumerable)parms["array"])
				{
					rtn = new ASObject();
					err = new ASObject();
					reqObj = new ASObject();

					reportKey = startReportKey;
					long viewKey;
					try
					{
						// A failed save is appended as an error for that item, and the loop
						// continues, so one bad item doesn't stop the rest of the batch.
						viewKey = saveListing(asReport);
					}
					catch (Exception ex)
					{
						appendError("Unknown error: " + ex.Message);
						continue;
					}
					if(Convert.ToBoolean(err.ContainsKey("errors")))
					{
						if(u.OverrideBlank(asReport["gridKey"]).Length > 0)
						{
							gridKey = Convert.ToString(asReport["gridKey"]);
						}

						rtn.Add("error", responseErrors(err, "view", StatusCodes.BAD_REQUEST));
						appendError(rtn);
					}
					else
					{
						// Each successful item echoes its input along with the key saveListing
						// returned, converted to a string.
						rtn.Add("data", asReport);
						rtn.Add("reportKey", viewKey.ToString());
						appendSuccess(rtn);
					}
				}
			}
		}

		public override void deleteHandler()
		{
			// Deletes are gated by the AllowAPIDeletes app setting. When it converts to false,
			// DELETE answers with responseInvalid and nothing is removed.
			bool ad = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes")));
			if(ad == false)
			{
				responseInvalid();
			}
			else
			{


				ReportingManager rpt = new ReportingManager();
				RemoteObjectRequest reqObj = new RemoteObjectRequest(companyKey, userKey);
				ASObject rtn = new ASObject();

				try
				{
					if(request.QueryString.HasKeys())
					{
						if(request.QueryString["reportKey"] != null)
						{
							if(request.QueryString["reportKey"].Length > 0)
							{
								// The key is wrapped in an object under "ReportKey" and passed to
								// deleteView as the "report" parameter. A non-numeric key throws
								// here and is caught below, so no delete is attempted.
								long reportKey = Convert.ToInt64(request.QueryString["reportKey"]);
								reqObj.clearParams();

								ASObject report = new ASObject();
								report.Add("ReportKey", reportKey);

								reqObj.addParam("report", report);

								rpt.deleteView(reqObj);

								rtn.Add("message", "Report Deleted.");
								appendSuccess(rtn);
							}
						}
					}
				}
				catch(Exception ex)
				{
					appendError("Unknown error: " + ex.Message);
				}
				finally
				{
				}
			}
		}

		private long saveListing(ASObject asReport)
		{
			d.RemoveParameters();

			// Numeric fields pass a fallback with the raw value, for example 0L for reportKey, 12
			// for maxItemCount, and 0.00 with 2 for the data targets.
			d.AddParameter("@ReportKey", u.OverrideBlank(asReport["reportKey"], 0L, ""));
			d.AddParameter("@Name", asReport["name"]);
			d.AddParameter("@ReportType", u.OverrideBlank(asReport["reportType"], 0, ""));
			d.AddParameter("@FieldDefinition", u.DBValue(asReport["fieldDefinition"]));
			d.AddParameter("@Private", 1);
			d.AddParameter("@UserKey", u.DBValue(userKey));
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@ViewKey", asReport["viewKey"]);
			d.AddParameter("@ReportHeading1", u.DBValue(asReport["reportHeading1"]));
			d.AddParameter("@ReportHeading1Align", u.DBValue(asReport["reportHeading1Align"]));
			d.AddParameter("@ReportHeading2", u.DBValue(asReport["reportHeading2"]));
			d.AddParameter("@ReportHeading2Align", u.DBValue(asReport["reportHeading2Align"]));
			d.AddParameter("@Orientation", u.OverrideBlank(asReport["orientation"], 0, ""));
			d.AddParameter("@ReportID", u.DBValue(asReport["reportID"]));
			d.AddParameter("@GroupByDefinition", u.DBValue(asReport["groupByDefinition"]));
			d.AddParameter("@ConditionDefinition", u.DBValue(asReport["conditionDefinition"]));
			d.AddParameter("@LockedColumns", u.OverrideBlank(asReport["lockedColumns"], 0, ""));
			d.AddParameter("@DefaultReportKey", u.DBValue(u.OverrideBlank(asReport["defaultReportKey"], 0, ""), 0));
			d.AddParameter("@AutoExpandGroups", u.OverrideBlank(asReport["autoExpandGroups"], 0, ""));
			d.AddParameter("@ReportFilter", u.DBValue(asReport["reportFilter"]));
			d.AddParameter("@GroupBy", u.OverrideBlank(asReport["groupBy"], 0, ""));
			d.AddParameter("@ShowConditions", u.OverrideBlank(asReport["showConditions"], 0, ""));
			d.AddParameter("@ReportGroupKey", u.OverrideBlank(asReport["reportGroupKey"], 0, ""));
			d.AddParameter("@AutoRun", u.OverrideBlank(asReport["autoRun"], 0, ""));
			d.AddParameter("@Description", u.DBValue(asReport["description"]));
			d.AddParameter("@UpdateByKey", userKey);
			d.AddParameter("@DisplayType", u.DBValue(u.OverrideBlank(asReport["displayType"])));
			d.AddParameter("@TabName", u.DBValue(asReport["tabName"]));
			d.AddParameter("@DataTargetUpper", u.OverrideBlank(asReport["dataTargetUpper"], 0.00, "", 2));
			d.AddParameter("@DataTargetLower", u.OverrideBlank(asReport["dataTargetLower"], 0.00, "", 2));
			d.AddParameter("@MaxItemCount", u.OverrideBlank(asReport["maxItemCount"], 12, ""));
			d.AddParameter("@XAxisLabel", u.DBValue(asReport["xAxisLabel"]));
			d.AddParameter("@YAxisLabel", u.DBValue(asReport["yAxisLabel"]));
			d.AddParameter("@PivotSettings", u.DBValue(asReport["pivotSettings"]));
			d.AddParameter("@XAxisHasCField", u.DBValue(asReport["xAxisHasCField"], 0));
			d.AddParameter("@YAxisHasCField", u.DBValue(asReport["yAxisHasCField"], 0));
			d.AddParameter("@SeriesHasCField", u.DBValue(asReport["seriesHasCField"], 0));

			// The value read from ReturnValue replaces the reportKey field as well as being
			// returned, which is why putHandler restores that field before each item.
			d.ExecNonQuery("sptReportListingUpdateP");
			reportKey = d.ReturnValue;

			return reportKey;
		}
	}
}
