/*
 * Serves admin requests for payment terms, each a description with a number of due days: reading
 * by key or description, loading the list, saving and deleting edited rows, and checking import
 * rows. updateData hands the edited lines to updateDM, with updatePaymentTerm and
 * deletePaymentTerm as the save and delete handlers keyed by PaymentTermsKey. prepImport and
 * validateData also catch exceptions. They report each failure both in the response and as a row
 * error, then fail the row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Runtime.Remoting;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.Billing
{
	public class PaymentTerms : RemoteObjectHandler, IValidation
	{
		public ASObject getData(ASObject request)
		{
			if (!initRequest(request))
				return response;

			d.RemoveParameters();
			// The lookup sends the key, the description and the company together to
			// sptPaymentTermsGet.
			d.AddParameter("@PaymentTermsKey", u.OverrideBlank(parms["PaymentTermsKey"], 0, ""));
			d.AddParameter("@TermsDescription", u.OverrideBlank(parms["TermsDescription"]));
			d.AddParameter("@CompanyKey", companyKey);
			DataTable dataT = d.ExecuteDataTable("sptPaymentTermsGet");
			addTable(dataT, "table");
			return setResponse();
		}

		public ASObject loadPaymentTerms(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			string dtd = "paymentTermsSetup";

			if (!loaded("loaded"))
				packageSetup(data, "", "", "", dtd);

			d.RemoveParameters();
			d.AddParameter("@List", "tPaymentTerms");
			d.AddParameter("@CheckTime", DBNull.Value);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@UserKey", userKey);
			addTable(d.ExecuteDataTable("spInitLoad"), "list");

			return setResponse();
		}

		public ASObject updateData(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!hasRight("adminsetup_billing"))
				return setResponseAccessDenied();

			var dm = new DataManager((ASObject)parms["lines"]);

			DataManager.UpdateMethodCall callReference = updatePaymentTerm;
			response["keyMap"] = updateDM(dm, "lines", "PaymentTermsKey", ref callReference,
										updatePaymentTerm, deletePaymentTerm);
			return setResponse();
		}

		/// <summary>
		/// Saves one row through sptPaymentTermsUpdate and returns the procedure's return value as
		/// the key. A negative value adds "Error saving this record." tagged adminPaymentTerms and
		/// is still returned. An exception is reported and yields -1.
		/// </summary>
		private long updatePaymentTerm(ASObject dataItem)
		{
				try
				{
					d.RemoveParameters();
					d.AddParameter("@PaymentTermsKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem["PaymentTermsKey"], 0, ""));
					d.AddParameter("@TermsDescription", SqlDbType.VarChar, 300, u.DBValue(dataItem["TermsDescription"]));
					d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
					d.AddParameter("@DueDays", SqlDbType.Int, 16, u.DBValue(dataItem["DueDays"]));					
					d.ExecNonQuery("sptPaymentTermsUpdate");

					long newKey = d.ReturnValue;
					if (newKey < 0)
					{
						appendError("Error saving this record.", "row", u.OverrideBlank(dataItem["PaymentTermsKey"], 0, "").ToString(), "adminPaymentTerms");
					}
					// The key goes only into data. Unlike the other billing handlers, this one
					// adds no entry to response.
					data["PaymentTermsKey"] = newKey;
					return newKey;
				}
				catch (Exception ex)
				{
				appendError(ex.Message, "row", "");
				return -1;
				}
		}

		private void deletePaymentTerm(ASObject dataItem)
		{
			// The key is converted to Int64 before it is sent to sptPaymentTermsDelete.
			long paymentTermsKey = Convert.ToInt64(u.OverrideBlank(dataItem["PaymentTermsKey"]));

			d.RemoveParameters();
			d.AddParameter("@PaymentTermsKey", paymentTermsKey);
			d.ExecNonQuery("sptPaymentTermsDelete");
				if (d.ReturnValue < 0)
				{
					// A negative delete result is reported against the row's key with the tag
					// adminPaymentTermsDelete.
					appendError("Error deleting this record.", "row", paymentTermsKey.ToString(), "adminPaymentTermsDelete");
				}
		}

		public bool prepImport(ref Validation validation)
		{
			var fn = new Functions();

			try
			{
				// Import rows have TermsDescription capped at 100 characters and DueDays checked
				// as a number.
				validation.validLength("TermsDescription", 100);
				validation.validNumber("DueDays", 0, false);
				

				return !validation.rowErrorsExist;

			}
			catch (Exception ex)
			{
				// An exception from the checks adds its message to the response and to the row's
				// errors. The row then fails even if no other error was recorded.
				appendError("Validate Payment Terms " + ex.Message, "row", "", "");
				validation.addRowError(ex.Message);
				return false;
			}
		}

        public bool validateData(ref Validation validation)
		{
			var fn = new Functions();

			    try {
				DBSession s = validation.s;
				// TermsDescription is the only required field.
				validation.required("TermsDescription");
				
				return !validation.rowErrorsExist;

			    }
			    catch (Exception ex)
			    {
				appendError("Validate Payment Terms " + ex.Message, "row", "", "");
				validation.addRowError(ex.Message);
				return false;
			    }
		}

	}
}
