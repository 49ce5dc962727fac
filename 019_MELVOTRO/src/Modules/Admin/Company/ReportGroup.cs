/*
 * Serves report group setup for a company: listing groups, reading one, saving and deleting
 * batches of groups, moving a group to a new display order and checking imported rows. Each entry
 * point calls initRequest first and returns the existing response if it fails, and the write paths
 * also require the adminsetup_globaloptionslists right. Batch saves go through updateDM, which is
 * handed updateReportGroupLine and deleteReportGroupLine with ReportGroupKey as the key column.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework.Utility;

namespace MELVOTRO.Modules.Admin.Company
{
	public class ReportGroup : RemoteObjectHandler, IValidation
	{
		public ASObject loadReportGroups(ASObject request)
		{
			if(!initRequest(request)) return response;

			d.RemoveParameters(); 
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			DataTable table = d.ExecuteDataTable("sptReportGroupGetList");
			addTable(table, "list");

			return setResponse();
		}

		public ASObject updateReportGroup(ASObject request)
		{
			if(!initRequest(request)) return response;
			if(!hasRight("adminsetup_globaloptionslists")) return setResponseAccessDenied();
			DataManager dm = new DataManager((ASObject)parms["lines"]);
			DataManager.UpdateMethodCall update = new DataManager.UpdateMethodCall(updateReportGroupLine);
			response["keyMap"] = updateDM(dm, "lines", "ReportGroupKey", ref update, new DataManager.UpdateMethodCall (updateReportGroupLine), new DataManager.DeleteMethodCall (deleteReportGroupLine), true);
			return setResponse();
		}

		/// <summary>
		/// Saves one group and returns its key: a blank ReportGroupKey is sent as 0, and on success
		/// the key becomes the procedure's return value. On a negative return the error -1 is
		/// recorded and the original key is returned; any exception is recorded as a row error and
		/// -1 is returned.
		/// </summary>
		private long updateReportGroupLine(ASObject item)
		{
			try
			{
                long reportGroupKey = u.OverrideBlank(item["ReportGroupKey"], ((long)0), "");
                d.RemoveParameters();
                d.AddParameter("@ReportGroupKey",reportGroupKey, ParameterDir.Input, ParameterType.Long);
                d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
				d.AddParameter("@GroupName", u.DBValue(item["GroupName"]), ParameterDir.Input);
                d.AddParameter("@GroupType", u.OverrideBlank(item["GroupType"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
                d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
                d.ExecNonQuery("sptReportGroupUpdate");
                if (d.ReturnValue < 0)
                {
                    appendError("-1", "row", u.OverrideBlank(item["ReportGroupKey"], ((long)0), "").ToString());
                }
                else
                {
                    reportGroupKey = d.ReturnValue;
                }
                // Each call overwrites response["ReportGroupKey"] with the key from the latest
                // row.
                response["ReportGroupKey"] = reportGroupKey;
				return reportGroupKey;
			}
			catch(Exception x)
			{ 
				appendError(x.Message, "row");
				return -1;
			}
		}

		public void deleteReportGroupLine(ASObject item)
		{
			d.RemoveParameters();
			d.AddParameter("@ReportGroupKey", item["ReportGroupKey"], ParameterDir.Input, ParameterType.Long);
			d.ExecNonQuery("sptReportGroupDelete");
			// A failed delete is reported with the code -2, distinct from the -1 used for a failed
			// save.
			if (d.ReturnValue < 0)
			{
				appendError("-2", "row", u.OverrideBlank(item["ReportGroupKey"], ((long)0), "").ToString());
			}
		}

		public ASObject getData(ASObject request)
		{
			if(!initRequest(request)) return response;

			d.RemoveParameters();
			d.AddParameter("@ReportGroupKey", u.OverrideBlank(parms["ReportGroupKey"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
			DataTable table = d.ExecuteDataTable("sptReportGroupGet");
			addTable(table);
			return setResponse();
		}

		/// <summary>
		/// Sends the dragged group's key (dragKey) and its new displayOrder, then replaces the
		/// client's list with the table the procedure returns.
		/// </summary>
		public ASObject updateReportGroupDisplayOrder(ASObject request)
		{
			if(!initRequest(request)) return response;
			if(!hasRight("adminsetup_globaloptionslists")) return setResponseAccessDenied();
      
			d.RemoveParameters(); 
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@InsertedKey", parms["dragKey"], ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"], ParameterDir.Input, ParameterType.Long);
			DataTable table = d.ExecuteDataTable("sptReportGroupUpdateDisplayOrder");	
			addTable(table, "list");
			return setResponse();
		}
		
		#region Importe
		
		/// <summary>
		/// Import checks: GroupName at most 300 characters and DisplayOrder numeric; returns true
		/// only when no row errors exist.
		/// </summary>
		public bool prepImport(ref Validation validation)
		{
			validation.validLength("GroupName", ((long)300));
			validation.validNumber("DisplayOrder", (double)0, false);
			return !validation.rowErrorsExist;
		}
		
		public bool validateData(ref Validation validation)
		{
			// A group name is the only field an imported row must supply.
			validation.required("GroupName");
			return !validation.rowErrorsExist;
		}
		
		#endregion
	}
}
