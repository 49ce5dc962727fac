/*
 * Serves admin billing requests for service records and time rate sheets, with each public handler
 * taking an ASObject request and returning an ASObject response. Every handler first calls
 * initRequest and then checks access on adminsetup_timeoptions. It returns response or an
 * access-denied response as soon as either check fails. Past those checks, handlers call
 * d.RemoveParameters(false), add the parameters for one named procedure, run it, and put the rows
 * into data or response before returning setResponse(). Batch saves go through updateDM, which is
 * handed per-line save and delete callbacks. prepImport and validateData supply the IValidation
 * checks for imported rows.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Linq;

using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.Billing {
  /// <summary>
  /// Uses the inherited request state (parms, data, response, companyKey, userKey) and helpers such
  /// as initRequest, checkAccess, hasRight, addTable, appendError and updateDM from
  /// RemoteObjectHandler.
  /// </summary>
  public class Services : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation {
    /// <summary>
    /// Set only through the Boolean constructor and left false by the parameterless one.
    /// </summary>
    private bool _forAPI = false;
    public Services() {}
    public Services(Boolean forAPI) {
      _forAPI = forAPI;
    }

    public ASObject loadServices(ASObject request) {
      // Check Access
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!checkAccess("", 0, "adminsetup_timeoptions", true, false, false)) {
        return setResponseAccessDenied();
      } else {
        // Package up access rights for use by client
        packageSetup(data, "", "adminUserSettings,adminsetup_glcompanyaccess", "RestrictToGLCompany,UseGLCompany,ShowInactiveInCriteria,UseClass,UseDepartment,ShowICTSetup,AvalaraEnabled", "serviceSetup", "");

        d.RemoveParameters(false);
        d.AddParameter("@CompanyKey", companyKey);
        DataSet ds = d.ExecuteDataset("sptServiceGetAllDetails");

        // Only the first result table of sptServiceGetAllDetails goes to the client, and any
        // further tables are dropped.
        addTable(ds.Tables[0], "list");

        return setResponse();
      }
    }

    /// <summary>
    /// Loads one service into data["service"]. The lookup passes both the serviceKey and
    /// serviceCode parameters, so the client may identify the service by either one.
    /// </summary>
    public ASObject getData(ASObject request) {
      // Check Access
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!checkAccess("", 0, "adminsetup_timeoptions", true, false, false)) {
        return setResponseAccessDenied();
      } else {
        // Package up access rights for use by client
        packageSetup(data, "", "adminUserSettings", "RestrictToGLCompany,UseGLCompany,ShowInactiveInCriteria,UseClass,UseDepartment", "serviceSetup", "");

        d.RemoveParameters(false);
         d.AddParameter("@ServiceKey", parms["serviceKey"]);
        d.AddParameter("@ServiceCode", parms["serviceCode"]);
        d.AddParameter("@CompanyKey", companyKey);
        // If sptServiceGet returns no rows, Rows[0] throws IndexOutOfRangeException instead of
        // producing an empty service.
        DataRow row = d.ExecuteDataTable("sptServiceGet").Rows[0];

        ASObject item = new ASObject();
        item = u.getASObjectFromDataRow(row, false);

        data.Add("service", item);

        return setResponse();
      }
    }

    /// <summary>
    /// Saves a batch of edited service lines. It uses hasRight instead of checkAccess and skips
    /// packageSetup, because it returns no setup data.
    /// </summary>
    public ASObject updateService(ASObject request) {
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!hasRight("adminsetup_timeoptions", true)) {
        return setResponseAccessDenied();
      } else {
        GALTEVIO.Framework.DataManager dm = new GALTEVIO.Framework.DataManager((ASObject)parms["lines"]);
        GALTEVIO.Framework.DataManager.UpdateMethodCall del = new GALTEVIO.Framework.DataManager.UpdateMethodCall(updateServiceLine);
        // updateDM is handed updateServiceLine for inserts and updates and deleteServiceLine for
        // removals, with ServiceKey as the key field. Its result goes back to the client as
        // keyMap.
        response["keyMap"] = updateDM(dm, "lines", "ServiceKey", ref del, updateServiceLine, deleteServiceLine);
        return setResponse();
      }
    }
    /// <summary>
    /// Saves one service line and returns the key from sptServiceUpdate; a negative value marks a
    /// failed save. After a successful save it logs an event when the Avalara tax code has been
    /// added, changed or removed. On either outcome it then rewrites the service's GL company
    /// access rows.
    /// </summary>
    private long updateServiceLine(ASObject item) {
      var serviceKey = u.OverrideBlank(item["ServiceKey"], 0, "");

      // Get existing Avalara Tax Code info (for comparison below)
      d.RemoveParameters(false);
      d.AddParameter("@ServiceKey", serviceKey);
      // The existing row is read before the update so that its AvalaraTaxCodeKey can be compared
      // with the incoming one. If it were read after the update, the two would always match. For a
      // new line, oldService can be null, and then no tax-code logging happens.
      DataRow oldService = d.ExecuteDataRow("sptServiceGet");
      string logMessage = "";

      d.RemoveParameters(false);
      d.AddParameter("@ServiceKey", SqlDbType.Int, 16, u.OverrideBlank(item["ServiceKey"], 0, ""));
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
      d.AddParameter("@ServiceCode", item["ServiceCode"]);
      d.AddParameter("@Description", item["Description"]);
      // The hourly rates are passed with precision 5, while HourlyCost below uses 2.
      d.AddParameter("@HourlyRate1", SqlDbType.Money, 16, u.OverrideBlank(item["HourlyRate1"], 0.00, "", 5));
      d.AddParameter("@HourlyRate2", SqlDbType.Money, 16, u.OverrideBlank(item["HourlyRate2"], 0.00, "", 5));
      d.AddParameter("@HourlyRate3", SqlDbType.Money, 16, u.OverrideBlank(item["HourlyRate3"], 0.00, "", 5));
      d.AddParameter("@HourlyRate4", SqlDbType.Money, 16, u.OverrideBlank(item["HourlyRate4"], 0.00, "", 5));
      d.AddParameter("@HourlyRate5", SqlDbType.Money, 16, u.OverrideBlank(item["HourlyRate5"], 0.00, "", 5));
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(item["Active"]));
      d.AddParameter("@Description1", u.DBValue(item["Description1"]));
      d.AddParameter("@Description2", u.DBValue(item["Description2"]));
      d.AddParameter("@Description3", u.DBValue(item["Description3"]));
      d.AddParameter("@Description4", u.DBValue(item["Description4"]));
      d.AddParameter("@Description5", u.DBValue(item["Description5"]));
      d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(item["WorkTypeKey"], 0));
      d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(item["DepartmentKey"], 0));
      d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.DBValue(item["GLAccountKey"], 0));
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(item["ClassKey"], 0));
      d.AddParameter("@HourlyCost", SqlDbType.Money, 16, u.OverrideBlank(item["HourlyCost"], 0.00, "", 2));
      d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(item["Taxable"], 0, ""));
      d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(item["Taxable2"], 0, ""));
      d.AddParameter("@AvalaraTaxCodeKey", u.DBValue(item["AvalaraTaxCodeKey"])); // Can be null
      d.AddParameter("@ServiceColor", u.DBValue(item["ServiceColor"])); // Can be null
      d.ExecNonQuery("sptServiceUpdate");
      // A negative return value is an error code. It is passed as text to appendError, tied to
      // this row's ServiceKey under the adminService context.
      long savedKey = d.ReturnValue;
      if (savedKey < 0) {
        appendError(d.ReturnValue.ToString(), "row", item["ServiceKey"].ToString(), "adminService");
      } else {
        // Check if Avalara Tax Code info has changed or is being added
        if (oldService != null) {
          // Logging is considered only when the stored and incoming tax-code keys differ. When
          // both sides compare equal, the whole block is skipped.
          if (u.OverrideBlank(oldService["AvalaraTaxCodeKey"], 0) != u.OverrideBlank(item["AvalaraTaxCodeKey"], 0)) {
            // Example of the branch choice. If the stored key is 3 and the incoming key is 7, this
            // branch runs and the message reads changed from code 3's text to code 7's. If the
            // incoming key is 0 instead, the else below logs that code 3's text was removed. If
            // the stored key is 0 and the incoming key is 7, the else-if further down logs
            // "updated to".
            if (u.OverrideNull(item["AvalaraTaxCodeKey"], 0) != u.OverrideNull(oldService["AvalaraTaxCodeKey"], 0) && u.OverrideBlank(oldService["AvalaraTaxCodeKey"], 0) > 0) {
              if (u.OverrideBlank(item["AvalaraTaxCodeKey"], 0) > 0) {
                logMessage = "Avalara Tax Code was changed from '" + f.GetAvalaraTaxCode(u.OverrideBlank(oldService["AvalaraTaxCodeKey"], 0)) + "' to '" + f.GetAvalaraTaxCode(u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "")) + "'";

              } else {
                logMessage = "Avalara Tax Code '" + f.GetAvalaraTaxCode(u.OverrideBlank(oldService["AvalaraTaxCodeKey"], 0)) + "' was removed";
              }

              // Each log entry is recorded under the "Service" entity and this ServiceKey, with
              // the service Description attached. item["Description"].ToString() throws if
              // Description is null.
              f.LogEvent(companyKey, userKey, "Service", u.OverrideBlank(item["ServiceKey"], 0), "Avalara Tax Code Changed", 0, logMessage, item["Description"].ToString(), "");

            } else if (u.OverrideNull(item["AvalaraTaxCodeKey"], 0) != u.OverrideNull(oldService["AvalaraTaxCodeKey"], 0) && u.OverrideBlank(oldService["AvalaraTaxCodeKey"], 0) == 0) {
              // The Service was created without an Avalara Tax Code, and an Avalara Tax Code is added later
              logMessage = "Avalara Tax Code was updated to '" + f.GetAvalaraTaxCode(u.OverrideBlank(item["AvalaraTaxCodeKey"], 0)) + "'";
              f.LogEvent(companyKey, userKey, "Service", u.OverrideBlank(item["ServiceKey"], 0), "Avalara Tax Code Changed", 0, logMessage, item["Description"].ToString(), "");
            }
          }
        }
      }
      // This runs after both branches above and uses savedKey as the parent key. GLCompanyKeys
      // from the client supplies the GLCompanyKey values for tGLCompanyAccess.
      updateChildEntityTable("tGLCompanyAccess", "tService", savedKey, "GLCompanyKey", u.OverrideNull(item["GLCompanyKeys"], ""));
      return savedKey;
    }

    /// <summary>
    /// Deletion callback that updateDM receives from updateService. It passes the raw ServiceKey to
    /// sptServiceDelete.
    /// </summary>
    public void deleteServiceLine(ASObject item) {
      d.RemoveParameters(false);
      d.AddParameter("@ServiceKey", item["ServiceKey"]);
      d.ExecNonQuery("sptServiceDelete");
      // A negative return value becomes a row error under the adminServiceDelete context, and
      // deletedComplete is then not set.
      if (d.ReturnValue < 0) {

        appendError(d.ReturnValue.ToString(), "row", item["ServiceKey"].ToString(), "adminServiceDelete");
      } else {
        // Tells the client that at least one delete in this request succeeded. Later failures do
        // not clear the flag.
        data["deletedComplete"] = true;
      }
    }

    /// <summary>
    /// Replaces one service with another through sptServiceReplace, using SelectedServiceKey and
    /// NewServiceKey from the request.
    /// </summary>
    public ASObject serviceReplaceUpdate(ASObject request) {
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!hasRight("adminsetup_timeoptions", true)) {
        return setResponseAccessDenied();
      } else {
        long serviceKey = u.OverrideBlank(parms["SelectedServiceKey"], 0);
        long newServiceKey = u.OverrideBlank(parms["NewServiceKey"], 0);

        d.RemoveParameters(false);
        d.AddParameter("@ServiceKey", serviceKey);
        d.AddParameter("@ReplaceByServiceKey", newServiceKey);
        // The procedure's return value is not read, so the client gets a normal response whatever
        // the procedure reports.
        d.ExecNonQuery("sptServiceReplace");

        return setResponse();
      }
    }

    public ASObject updateEDI(ASObject request) {
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!hasRight("adminsetup_timeoptions", true)) {
        return setResponseAccessDenied();
      } else {
        ASObject service = (ASObject)parms["services"];

        d.RemoveParameters(false);
        d.AddParameter("@ServiceKey", SqlDbType.Int, 16, u.OverrideBlank(service["ServiceKey"], 0, ""));
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
        d.AddParameter("@ServiceCode", service["ServiceCode"]);
        d.AddParameter("@Description", service["Description"]);
        d.AddParameter("@HourlyRate1", SqlDbType.Money, 16, u.OverrideBlank(service["HourlyRate1"], 0.00, "", 5));
        d.AddParameter("@HourlyRate2", SqlDbType.Money, 16, u.OverrideBlank(service["HourlyRate2"], 0.00, "", 5));
        d.AddParameter("@HourlyRate3", SqlDbType.Money, 16, u.OverrideBlank(service["HourlyRate3"], 0.00, "", 5));
        d.AddParameter("@HourlyRate4", SqlDbType.Money, 16, u.OverrideBlank(service["HourlyRate4"], 0.00, "", 5));
        d.AddParameter("@HourlyRate5", SqlDbType.Money, 16, u.OverrideBlank(service["HourlyRate5"], 0.00, "", 5));
        d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(service["Active"]));
        d.AddParameter("@Description1", u.DBValue(service["Description1"]));
        d.AddParameter("@Description2", u.DBValue(service["Description2"]));
        d.AddParameter("@Description3", u.DBValue(service["Description3"]));
        d.AddParameter("@Description4", u.DBValue(service["Description4"]));
        d.AddParameter("@Description5", u.DBValue(service["Description5"]));
        d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(service["WorkTypeKey"], 0));
        d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(service["DepartmentKey"], 0));
        // The client field here is SalesAccountKey, but it fills the same @GLAccountKey parameter
        // that updateServiceLine fills from GLAccountKey.
        d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.DBValue(service["SalesAccountKey"], 0));
        d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(service["ClassKey"], 0));
        d.AddParameter("@HourlyCost", SqlDbType.Money, 16, u.OverrideBlank(service["HourlyCost"], 0.00, "", 2));
        d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(service["Taxable"], 0, ""));
        d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(service["Taxable2"], 0, ""));
        d.AddParameter("@AvalaraTaxCodeKey", u.DBValue(service["AvalaraTaxCodeKey"])); // Can be null
        d.ExecNonQuery("sptServiceUpdate");
        long savedKey = d.ReturnValue;
        if (savedKey < 0) {
          appendError(d.ReturnValue.ToString(), "row", service["ServiceKey"].ToString(), "adminService");
        }
        // serviceKey is returned even when it is negative, so a client can read an error code from
        // it as well as from the appended error.
        response.Add("serviceKey", savedKey);
        return setResponse();
      }
    }

    /// <summary>
    /// Lists the company's time rate sheets as "list", with setup flags packaged under
    /// "adminServiceRateSheet".
    /// </summary>
    public ASObject loadServiceRateSheets(ASObject request) {
      // Check Access
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!checkAccess("", 0, "adminsetup_timeoptions", true, false, false)) {
        return setResponseAccessDenied();
      } else {
        // Package up access rights for use by client
        packageSetup(data, "", "adminsetup_timeoptions", "", "adminServiceRateSheet", "");

        d.RemoveParameters(false);
        d.AddParameter("@CompanyKey", companyKey);
        DataTable dtList = d.ExecuteDataTable("sptTimeRateSheetGetList");

        addTable(dtList, "list");

        return setResponse();
      }
    }

    /// <summary>
    /// Creates or updates a rate sheet header from parms["rateSheet"], then returns the sheet's
    /// detail rates as "lines". Any exception is turned into a row error, and setResponse still
    /// runs.
    /// </summary>
    public ASObject updateServiceRateSheet(ASObject request) {
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!hasRight("adminsetup_timeoptions", true)) {
        return setResponseAccessDenied();
      } else {
        ASObject sheet = (ASObject)parms["rateSheet"];
        try {
          d.RemoveParameters(false);
          d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, 16, u.OverrideBlank(sheet["TimeRateSheetKey"], 0, ""));
          d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, u.DBValue(sheet["RateSheetName"]));
          d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
          d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(sheet["Active"]));
          d.ExecNonQuery("sptTimeRateSheetUpdate");
          // On failure a fixed message is appended. On success the saved key goes to
          // response["key"].
          if (d.ReturnValue < 0) {
            appendError("This Rate Sheet could not be updated", "row", "", "");
          } else {
            response["key"] = d.ReturnValue;
          }

          // The key and companyKey are copied into data so the client can tie the lines that
          // follow to this sheet. This matters most for a new sheet, whose key was just assigned.
          long key = d.ReturnValue;
          data["TimeRateSheetKey"] = key;
          data["CompanyKey"] = companyKey;

          d.RemoveParameters(false);
          d.AddParameter("@CompanyKey", companyKey);
          d.AddParameter("@TimeRateSheetKey", key);
          // sptTimeRateSheetDetailGetRates takes both the company and the sheet key, so a newly
          // created sheet still returns one line per rate for the client to fill in.
          addTable(d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines");
        } catch (Exception ex) {
          appendError(ex.Message, "row", "", "");
        }

        return setResponse();
      }
    }

    /// <summary>
    /// Returns one rate sheet as "header" plus its rate lines as "lines", with setup flags under
    /// "adminServiceRateSheetDetails".
    /// </summary>
    public ASObject loadServiceRateSheetDetails(ASObject request) {
      // Check Access
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!checkAccess("", 0, "adminsetup_timeoptions", true, false, false)) {
        return setResponseAccessDenied();
      } else {
        // Package up access rights for use by client
        packageSetup(data, "", "adminsetup_timeoptions", "", "adminServiceRateSheetDetails", "");

        // The same key is used for both lookups that follow.
        long key = u.OverrideBlank(parms["TimeRateSheetKey"], 0);

        d.RemoveParameters(false);
        d.AddParameter("@TimeRateSheetKey", key);
        addTable(d.ExecuteDataTable("sptTimeRateSheetGet"), "header");

        d.RemoveParameters(false);
        d.AddParameter("@CompanyKey", companyKey);
        d.AddParameter("@TimeRateSheetKey", key);
        addTable(d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines");

        return setResponse();
      }
    }

    /// <summary>
    /// Deletes a rate sheet and reports the outcome in data["results"] as a Boolean.
    /// </summary>
    public ASObject deleteServiceRateSheetDetails(ASObject request) {
      // Check Access
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!checkAccess("", 0, "adminsetup_timeoptions", true, false, false)) {
        return setResponseAccessDenied();
      } else {

        long key = u.OverrideBlank(parms["TimeRateSheetKey"], 0);

        d.RemoveParameters(false);
         d.AddParameter("@TimeRateSheetKey", u.OverrideBlank(parms["TimeRateSheetKey"], 0));
        d.ExecNonQuery("sptTimeRateSheetDelete");
        if (d.ReturnValue < 0) {
          // Only a return value of -1 adds a row error. Any other negative value just sets results
          // to false with no error entry.
          switch (d.ReturnValue) {
            case -1:
              appendError((d.ReturnValue - 1).ToString(), "row", key.ToString(), "adminServiceRateSheet");
              break;
            default:
              break;
          }
          data["results"] = false;
        } else {
          data["results"] = true;
        }

        return setResponse();
      }
    }

    /// <summary>
    /// Saves a batch of rate sheet detail lines through updateDM, using
    /// updateServiceRateSheetDetailLine and deleteServiceRateSheetDetailLine as its callbacks and
    /// ServiceKey as the key field.
    /// </summary>
    public ASObject updateServiceRateSheetDetails(ASObject request) {
      // Check Access
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!checkAccess("", 0, "adminsetup_timeoptions", true, false, false)) {
        return setResponseAccessDenied();
      } else {
        GALTEVIO.Framework.DataManager dm = new GALTEVIO.Framework.DataManager((ASObject)parms["lines"]);
        GALTEVIO.Framework.DataManager.UpdateMethodCall del = new GALTEVIO.Framework.DataManager.UpdateMethodCall(updateServiceRateSheetDetailLine);
        response["keyMap"] = updateDM(dm, "lines", "ServiceKey", ref del, updateServiceRateSheetDetailLine, deleteServiceRateSheetDetailLine);
        return setResponse();
      }
    }
    /// <summary>
    /// Deletion callback for updateServiceRateSheetDetails. A negative return value is reported
    /// against the item's ActivityTypeKey under the adminActivityType context.
    /// </summary>
    public void deleteServiceRateSheetDetailLine(ASObject item) {
      d.RemoveParameters(false);
      d.AddParameter("@TimeRateSheetKey", item["ActivityTypeKey"]);
      d.ExecNonQuery("sptTimeRateSheetDelete");
      if (d.ReturnValue < 0) {
        appendError((d.ReturnValue - 1).ToString(), "row", item["ActivityTypeKey"].ToString(), "adminActivityType");
      }
    }
    /// <summary>
    /// Writes one service's five rates for a rate sheet through sptTimeRateSheetDetailInsert. The
    /// return value tells the outcome: the line's ServiceKey when the procedure returns 0, 0 for
    /// any other return value, and -1 after an exception.
    /// </summary>
    private long updateServiceRateSheetDetailLine(ASObject item) {
      try {
        d.RemoveParameters(false);
        d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, item["TimeRateSheetKey"]);
        d.AddParameter("@ServiceKey", SqlDbType.Int, item["ServiceKey"]);
        d.AddParameter("@HourlyRate1", SqlDbType.Money, u.OverrideBlank(item["Rate1"], 0.00, "", 5));
        d.AddParameter("@HourlyRate2", SqlDbType.Money, u.OverrideBlank(item["Rate2"], 0.00, "", 5));
        d.AddParameter("@HourlyRate3", SqlDbType.Money, u.OverrideBlank(item["Rate3"], 0.00, "", 5));
        d.AddParameter("@HourlyRate4", SqlDbType.Money, u.OverrideBlank(item["Rate4"], 0.00, "", 5));
        d.AddParameter("@HourlyRate5", SqlDbType.Money, u.OverrideBlank(item["Rate5"], 0.00, "", 5));

        d.ExecNonQuery("sptTimeRateSheetDetailInsert");
        long savedKey = d.ReturnValue;
        // The ServiceKey is also stored in data["ServiceKey"]. If it cannot be converted with
        // Convert.ToInt64, the exception is caught below and the method returns -1.
        if (savedKey == 0) {
          data["ServiceKey"] = item["ServiceKey"];
          return Convert.ToInt64(item["ServiceKey"]);
        }
      } catch (Exception ex) {
        appendError(ex.Message, "row", "", "");
        // The exception message is kept as a row error, so one failed line does not stop updateDM
        // from handling the others.
        return -1;
      }
      return 0;
    }

    /// <summary>
    /// Writes every line sent for one rate sheet, then reads the sheet back as "header" and "lines"
    /// so the client gets the stored values.
    /// </summary>
    public ASObject saveAdjustments(ASObject request) {
      // Check Access
      if (!initRequest(request, true, false)) {
        return response;
      } else if (!checkAccess("", 0, "adminsetup_timeoptions", true, false, false)) {
        return setResponseAccessDenied();
      } else {
        long key = u.OverrideBlank(parms["rateSheetKey"], 0);
        double adjust = u.OverrideBlank(parms["adjustment"], 0.00, "", 2);

        // parms["lines"] must be an Array whose elements are ASObject. The foreach casts each
        // element, and any other element type throws.
        Array lines = (Array)parms["lines"];

        // Each row goes through sptTimeRateSheetDetailInsert with the sheet key from rateSheetKey,
        // not from the row. Return values are not checked, so a failing row does not stop the
        // loop.
        foreach (ASObject row in lines) {
          d.RemoveParameters(false);
          d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, key);
          d.AddParameter("@ServiceKey", SqlDbType.Int, row["ServiceKey"]);
          d.AddParameter("@HourlyRate1", SqlDbType.Money, u.OverrideBlank(row["Rate1"], 0.00, "", 5));
          d.AddParameter("@HourlyRate2", SqlDbType.Money, u.OverrideBlank(row["Rate2"], 0.00, "", 5));
          d.AddParameter("@HourlyRate3", SqlDbType.Money, u.OverrideBlank(row["Rate3"], 0.00, "", 5));
          d.AddParameter("@HourlyRate4", SqlDbType.Money, u.OverrideBlank(row["Rate4"], 0.00, "", 5));
          d.AddParameter("@HourlyRate5", SqlDbType.Money, u.OverrideBlank(row["Rate5"], 0.00, "", 5));

          d.ExecNonQuery("sptTimeRateSheetDetailInsert");
        }

        // Both tables are read after all inserts, so they reflect every row written in this
        // request.
        d.RemoveParameters(false);
        d.AddParameter("@TimeRateSheetKey", key);
        addTable(d.ExecuteDataTable("sptTimeRateSheetGet"), "header");

        d.RemoveParameters(false);
        d.AddParameter("@CompanyKey", companyKey);
        d.AddParameter("@TimeRateSheetKey", key);
        addTable(d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines");

        return setResponse();
      }
    }

    /// <summary>
    /// Checks and normalizes one import row in place through the validation object. Text fields are
    /// checked against length limits, rates and cost against numbers with default 0, and flags as
    /// Booleans with default false. Each lookup field is overwritten by setEntityKey with the key
    /// returned by the matching f.Valid... call.
    /// </summary>
    public Boolean prepImport(ref GALTEVIO.Framework.Validation validation) {
      validation.validLength("ServiceCode", 50);
      validation.validLength("Description", 100);
      validation.validNumber("HourlyRate1", (Double)0);
      validation.validNumber("HourlyRate2", (Double)0);
      validation.validNumber("HourlyRate3", (Double)0);
      validation.validNumber("HourlyRate4", (Double)0);
      validation.validNumber("HourlyRate5", (Double)0);
      validation.validBoolean("Active", (Object)false);
      validation.validLength("Description1", 100);
      validation.validLength("Description2", 100);
      validation.validLength("Description3", 100);
      validation.validLength("Description4", 100);
      validation.validLength("Description5", 100);
      // Every setEntityKey call casts the lookup result to Int64, so the key columns always hold a
      // number after this method runs.
      validation.setEntityKey("WorkTypeKey", (Int64)f.ValidBillingItem(validation.getFieldValue("WorkTypeKey"), validation.companyKey));
      validation.validLength("InvoiceDescription", 100);
      validation.setEntityKey("SalesAccountKey", (Int64)f.ValidGLAccount(validation.companyKey, validation.getFieldValue("SalesAccountKey"), GALTEVIO.Framework.GLAccountType.All, false));
      validation.setEntityKey("ClassKey", (Int64)f.ValidClassID(validation.companyKey, validation.getFieldValue("ClassKey")));
      validation.validNumber("HourlyCost", (Double)0);
      validation.validBoolean("Taxable", (Object)false);
      validation.validBoolean("Taxable2", (Object)false);
      validation.setEntityKey("DepartmentKey", (Int64)f.ValidDepartment(validation.companyKey, validation.getFieldValue("DepartmentKey")));
      validation.setEntityKey("AvalaraTaxCodeKey", (Int64)f.ValidAvalaraTaxCode(validation.companyKey, validation.getFieldValue("AvalaraTaxCodeKey"), -1));

      // Returns true only when none of the checks above recorded a row error. Each check runs
      // anyway, so every problem in the row is collected in one pass.
      return !validation.rowErrorsExist;
    }
    /// <summary>
    /// Adds the required-field rule for ServiceCode and Description. Like prepImport, it returns
    /// false if any row error exists, including errors recorded earlier for the row.
    /// </summary>
    public Boolean validateData(ref GALTEVIO.Framework.Validation validation) {
      validation.required("ServiceCode");
      validation.required("Description");

      return !validation.rowErrorsExist;
    }
  }
}
