/*
 * Lets sys_admin users list, save and delete invoice issue records, and overrides updateData and
 * deleteData from TransactionEntryBase. Each method checks sys_admin after initRequest, runs one
 * stored procedure on the shared command object d, and reports through data, appendError and
 * setResponse.
 */
using System;
using System.Data;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;


namespace MELVOTRO.Modules.JaldeLio
{
	public class InvoiceIssues : TransactionEntryBase
	{
        #region Retrieve

        //*** loadInvoices
        public ASObject loadInvoices(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            if (!hasRight("sys_admin", true)) return setResponseAccessDenied();

            packageSetup(data, "", "sys_admin", "", "", "");

            d.RemoveParameters(false);
            // A value of 1 asks the list procedure to include inactive rows as well.
            d.AddParameter("@GetInactive", 1L, 0, 0);
            addTable(d.ExecuteDataTable("sptInvoiceIssuesGetList"), "list", "");

            return setResponse();
        }
        #endregion

		#region Update
		public override ASObject updateData(ASObject request)
		{
			if(!initRequest(request, true, false)) return response;
			if(!hasRight("sys_admin", true)) return setResponseAccessDenied();
			// A blank InvoiceIssuesKey becomes 0 here and in the parameter below.
			long invoiceIssuesKey = u.OverrideBlank(parms["InvoiceIssuesKey"], 0L, "");
			try{
				d.RemoveParameters(false);
				d.AddParameter("@InvoiceIssuesKey", SqlDbType.Int, 16, u.OverrideBlank(parms["InvoiceIssuesKey"], 0L, ""), 0, 0);
				d.AddParameter("@Description", SqlDbType.VarChar, 100, u.DBValue(parms["Description"]), 0, 0);
				d.AddParameter("@AssignedUser", SqlDbType.Int, 16, u.DBValue(parms["AssignedUser"]), 0, 0);
                d.AddParameter("@Instructions", SqlDbType.VarChar, 4000, u.DBValue(parms["Instructions"]), 0, 0);
                // A blank Active value is sent as 0.
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(parms["Active"], 0L, ""), 0, 0);
				d.ExecNonQuery("sptInvoiceIssuesUpdate");
				// A negative return value gives error -600, with the key as text in the third
				// argument, and the method returns at once.
				if (d.ReturnValue < 0) {
					appendError("-600", "row", u.OverrideBlank(parms["InvoiceIssuesKey"], 0L, "").ToString(), "NJAdmin");		
				    return setResponse();
				}
				invoiceIssuesKey = d.ReturnValue;
			} 
			catch(Exception e){
				// The exception message itself is passed as the error code, with no module name.
				appendError(e.Message, "row", "","");
			}
			return setResponse();
		}

        //*** deleteData
        public override ASObject deleteData(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            if (!hasRight("sys_admin", true)) return setResponseAccessDenied();

            d.RemoveParameters(false);
            d.AddParameter("@InvoiceIssuesKey", parms["InvoiceIssuesKey"], (short)0, (short)0);
            // There is no try block here, so an exception from the procedure reaches the caller.
            d.ExecNonQuery("sptInvoiceIssuesDelete");
            // The error code is the return value minus one, so a return of -1 is reported as "-2".
            if (d.ReturnValue < 0) { appendError((d.ReturnValue - 1).ToString(), "row", Convert.ToString(parms["InvoiceIssuesKey"]), "NJAdmin"); }

            return setResponse();
        }
		#endregion

	}
}
