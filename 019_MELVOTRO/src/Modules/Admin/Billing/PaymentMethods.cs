/*
 * Serves admin requests for payment methods, which are stored as check methods: reading one by
 * key, loading the full list, saving and deleting edited rows, and checking import rows.
 * updateData hands the edited lines to updateDM, with updatePaymentMethod and deletePaymentMethod
 * as the save and delete handlers keyed by CheckMethodKey. The IValidation methods prepImport and
 * validateData record problems on the Validation object. They return false when it holds row
 * errors.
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
	public class PaymentMethods : RemoteObjectHandler , IValidation
	{
		public ASObject getData(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			d.RemoveParameters();
			// The request field paymentMethodKey is sent as @CheckMethodKey to sptCheckMethodGet.
			d.AddParameter("@CheckMethodKey", u.OverrideBlank(parms["paymentMethodKey"], 0, ""));
			DataTable dataT = d.ExecuteDataTable("sptCheckMethodGet");
			addTable(dataT, "table");
			return setResponse();
		}

		public ASObject loadPaymentMethods(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			string dtd = "paymentMethodSetup";

			// packageSetup runs only when loaded("loaded") returns false, so a load flagged as
			// done skips it.
			if (!loaded("loaded"))
				packageSetup(data, "", "", "", dtd);

			d.RemoveParameters();
			d.AddParameter("@List", "tCheckMethod");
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

			DataManager.UpdateMethodCall callReference = updatePaymentMethod;
			response["keyMap"] = updateDM(dm, "lines", "CheckMethodKey", ref callReference,
										updatePaymentMethod, deletePaymentMethod);
			return setResponse();
		}

		/// <summary>
		/// Saves one row through sptCheckMethodUpdate and returns the procedure's return value. A
		/// negative value adds "Error saving this record." tagged adminPaymentMethods and is still
		/// returned. An exception is reported and yields -1.
		/// </summary>
		private long updatePaymentMethod(ASObject dataItem)
		{
			try
			{

				d.RemoveParameters();
				d.AddParameter("@CheckMethodKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem["CheckMethodKey"], 0, ""));
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
				d.AddParameter("@CheckMethod", SqlDbType.VarChar, 100, dataItem["CheckMethod"]);
				d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem["Active"]));

				d.ExecNonQuery("sptCheckMethodUpdate");


				var newKey = d.ReturnValue;
				if (newKey < 0)
				{
					appendError("Error saving this record.", "row", u.OverrideBlank(dataItem["CheckMethodKey"], 0, "").ToString(), "adminPaymentMethods");
				}
				data["CheckMethodKey"] = newKey;
				// The reply names this key PaymentMethodKey, while data keeps the stored name
				// CheckMethodKey.
				response["PaymentMethodKey"] = newKey;
				return newKey;
			}
			catch (Exception ex)
			{
				appendError(ex.Message, "row", "");
				return -1;
			}
		}

		private void deletePaymentMethod(ASObject dataItem)
		{
			var checkMethodKey = Convert.ToInt64(u.OverrideBlank(dataItem["CheckMethodKey"]));

			d.RemoveParameters();
			d.AddParameter("@CheckMethodKey", checkMethodKey);
			d.ExecNonQuery("sptCheckMethodDelete");
			if (d.ReturnValue < 0)
			{
				// A negative return from sptCheckMethodDelete is reported as a row error tagged
				// adminPaymentMethodsDelete.
				appendError("Error deleting this record.", "row", checkMethodKey.ToString(), "adminPaymentMethodsDelete");
			}
		}

		public bool prepImport(ref Validation validation)
		{

			// The 100-character limit matches the VarChar(100) width that updatePaymentMethod
			// sends for @CheckMethod.
			validation.validLength("CheckMethod", 100);
			validation.validBoolean("Active", false);

			return !validation.rowErrorsExist;
		}

		public bool validateData(ref Validation validation)
		{

			// CheckMethod is the only required field.
			validation.required("CheckMethod");
			return !validation.rowErrorsExist;
		}
	}
}
