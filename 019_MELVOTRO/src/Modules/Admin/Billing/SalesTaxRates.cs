/*
 * Serves admin requests for sales tax rates: loading the list, looking up one rate by key or by
 * ID, saving and deleting edited rows, saving a single imported record, and checking import rows.
 * Both lookups call sptSalesTaxGet with the company and differ only in whether @SalesTaxKey or
 * @SalesTaxID is sent. updateSalesTaxRate is shared by updateData, through updateDM, and by
 * updateEDI, so both paths return keys and report row errors the same way. prepImport turns vendor
 * and GL account references into entity keys before the save sends them as integers.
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
	public class SalesTaxRates : RemoteObjectHandler , IValidation
	{
		public ASObject loadSalesTaxRates(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			string dtd = "salesTaxRateSetup";

			// Setup is packaged only when loaded("loaded") returns false. The two lookup methods
			// repeat this same step.
			if (!loaded("loaded"))
				packageSetup(data, "", "", "", dtd);
			    
			d.RemoveParameters();
			d.AddParameter("@List", "tSalesTax");
			d.AddParameter("@CheckTime", DBNull.Value);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@UserKey", userKey);
			addTable(d.ExecuteDataTable("spInitLoad"), "list");

			return setResponse();
		}

		public ASObject getSalesTaxRatesbyKey(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			string dtd = "salesTaxRateSetup";

			if (!loaded("loaded"))
				packageSetup(data, "", "", "", dtd);

			d.RemoveParameters();
			// The key from parms is passed without conversion, and the result goes under "list"
			// like the full list load.
			d.AddParameter("@SalesTaxKey", parms["SalesTaxKey"]);
			d.AddParameter("@CompanyKey", companyKey);
			addTable(d.ExecuteDataTable("sptSalesTaxGet"), "list");

			return setResponse();
		}

		public ASObject getSalesTaxRatesByID(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			string dtd = "salesTaxRateSetup";

			if (!loaded("loaded"))
				packageSetup(data, "", "", "", dtd);

			d.RemoveParameters();
			// The request field is salesTaxID in lower camel case, sent as @SalesTaxID.
			d.AddParameter("@SalesTaxID", parms["salesTaxID"]);
			d.AddParameter("@CompanyKey", companyKey);
			addTable(d.ExecuteDataTable("sptSalesTaxGet"), "list");

			return setResponse();
		}

		public ASObject updateData(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!hasRight("adminsetup_billing"))
				return setResponseAccessDenied();

			var dm = new DataManager((ASObject)parms["lines"]);

			DataManager.UpdateMethodCall callReference = updateSalesTaxRate;
			response["keyMap"] = updateDM(dm, "lines", "SalesTaxKey", ref callReference,
										updateSalesTaxRate, deleteSalesTaxRate);
			return setResponse();
		}

		/// <summary>
		/// Saves one rate through sptSalesTaxUpdate, sending every field of the line including tax
		/// rate, payable accounts and the PiggyBackTax flag. It returns the procedure's return
		/// value as the key. A negative value is reported and still returned, and an exception is
		/// reported and yields -1.
		/// </summary>
		private long updateSalesTaxRate(ASObject dataItem)
		{
			try
			{

				d.RemoveParameters();
    
				d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem["SalesTaxKey"], 0, ""));
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
				d.AddParameter("@SalesTaxID", SqlDbType.VarChar, 100, dataItem["SalesTaxID"]);
				d.AddParameter("@SalesTaxName", SqlDbType.VarChar, 100, dataItem["SalesTaxName"]);
				d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(dataItem["Description"]));
				d.AddParameter("@PayTo", SqlDbType.Int, 16, u.DBValue(dataItem["PayTo"]));
				d.AddParameter("@PayableGLAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem["PayableGLAccountKey"]));
				d.AddParameter("@APPayableGLAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem["APPayableGLAccountKey"]));
				d.AddParameter("@TaxRate", SqlDbType.Decimal, 16, u.DBValue(dataItem["TaxRate"]), 24, 4);
				d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem["Active"]));
				d.AddParameter("@PiggyBackTax", SqlDbType.TinyInt, 16, u.DBValue(dataItem["PiggyBackTax"]));
				
				d.ExecNonQuery("sptSalesTaxUpdate");

				var newKey = d.ReturnValue;
				if (newKey < 0)
				{
					// A return of -1 is reported with the text "-1". Every other negative return
					// gets "Error saving this record.". Both are tagged adminSalesTaxRates against
					// the row's key.
					switch(newKey)
					{
						case -1:
							appendError((-1).ToString(), "row", u.OverrideBlank(dataItem["SalesTaxKey"], 0, "").ToString(), "adminSalesTaxRates");
							break;
						default :
							appendError("Error saving this record.", "row", u.OverrideBlank(dataItem["SalesTaxKey"], 0, "").ToString(), "adminSalesTaxRates");
							break;
					}
				}
				// The key goes only into data, under SalesTaxKey.
				data["SalesTaxKey"] = newKey;
				return newKey;
			}
			catch (Exception ex)
			{
				appendError(ex.Message, "row", "");
				return -1;
			}
		}

		private void deleteSalesTaxRate(ASObject dataItem)
		{
			var salesTaxKey = Convert.ToInt64(u.OverrideBlank(dataItem["SalesTaxKey"]));

			d.RemoveParameters();
			d.AddParameter("@SalesTaxKey", salesTaxKey);
			d.ExecNonQuery("sptSalesTaxDelete");
			if (d.ReturnValue < 0)
			{
				// A negative return from sptSalesTaxDelete is reported against the row's key with
				// the tag adminSalesTaxRatesDelete.
				appendError("Error deleting this record.", "row", salesTaxKey.ToString(), "adminSalesTaxRatesDelete");
			}
		}


		#region ImportInterface #####################################################################
		// entities for this interface: SalesTax
		public ASObject updateEDI(ASObject request)
		{
			// Takes a single SalesTax object from parms and saves it through updateSalesTaxRate.
			// It returns response directly rather than through setResponse, with salesTaxKey
			// added. A negative key means the save failed.
			if (!initRequest(request))
				return response;

			var r = new RemoteObjectRequest(companyKey, userKey);

			long salesTaxKey = updateSalesTaxRate((ASObject)parms["SalesTax"]);

			response.Add("salesTaxKey", salesTaxKey);

			return response;
		}
		#endregion ImportInterface #################################################################

		public bool prepImport(ref Validation validation)
		{
			var fn = new Functions();

			// The length limits of 100, 100 and 300 match the VarChar widths that
			// updateSalesTaxRate sends for SalesTaxID, SalesTaxName and Description.
			validation.validLength("SalesTaxID", 100);
			validation.validLength("SalesTaxName", 100);
			validation.validLength("Description", 300);
			// PayTo and both GL account fields are looked up for the row's company. The lookup
			// results are set as entity keys, because updateSalesTaxRate sends these three fields
			// as Int parameters.
			validation.setEntityKey("PayTo", fn.ValidVendor(validation.s.CompanyKey, validation.getFieldValue("PayTo"), 0));
			validation.setEntityKey("PayableGLAccountKey", fn.ValidGLAccount(validation.s.CompanyKey, validation.getFieldValue("PayableGLAccountKey"), GLAccountType.All, false));
			validation.setEntityKey("APPayableGLAccountKey", fn.ValidGLAccount(validation.s.CompanyKey, validation.getFieldValue("APPayableGLAccountKey"), GLAccountType.All, false));
			validation.validNumber("TaxRate", 100, false);
			validation.validBoolean("PiggyBackTax", 0);
			validation.validBoolean("Active", 0);

			return !validation.rowErrorsExist;
		}

		public bool validateData(ref Validation validation)
		{
			// SalesTaxID and SalesTaxName are both required, and a row missing either fails
			// validation.
			validation.required("SalesTaxID");
			validation.required("SalesTaxName");
			return !validation.rowErrorsExist;
		}
	}
}
