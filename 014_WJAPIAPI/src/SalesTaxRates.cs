/*
 * Exposes sales tax rates over HTTP by mapping each verb onto a billing module or an EDI importer,
 * with results and failures gathered into the inherited data and errors collections. GET either
 * reads one rate by its decrypted key or lists every rate, and optionally nests the result one
 * level deeper. POST and PUT accept a batch of 1 to 100 rows, rename each row's fields, and hand
 * each row to EDI.ProcessData, reporting every row on its own. DELETE runs only when the
 * AllowAPIDeletes app setting is on, and submits a single row marked as deleted through
 * updateData.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Framework.CommonObjects;

namespace WJAPI.API
{
	public class SalesTaxRates : APIBase
	{
		public SalesTaxRates(string path)
		{
			this.path = path;
		}

		public override void deleteHandler()
		{
			// When the AllowAPIDeletes setting does not convert to true, responseInvalid answers
			// the call and nothing is deleted.
			bool allowDelete = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

			if(!(allowDelete))
			{
				this.responseInvalid();
				return;
			}

			MELVOTRO.Modules.Admin.Billing.SalesTaxRates iSalesTaxRates = new MELVOTRO.Modules.Admin.Billing.SalesTaxRates();
			RemoteObjectRequest iRequest = new RemoteObjectRequest(this.companyKey, this.userKey);
			ASObject response = new ASObject();

			try
			{
				// The query string must have keys, must contain salesTaxKey, and that key must be
				// non-empty; each failed check records error -504.
				if(this.request.QueryString.HasKeys())
				{
					if(this.request.QueryString["salesTaxKey"] != null)
					{
						if(this.request.QueryString["salesTaxKey"].Length > 0)
						{
							DataManager dataManager = new DataManager();
							ArrayList deletedItems = new ArrayList();
							ASObject deleteRow = new ASObject();

							// The client sends the key encrypted, so it is decrypted here; the
							// deleted row carries only SalesTaxKey.
							deleteRow["SalesTaxKey"] = Decrypt(this.request.QueryString["salesTaxKey"]);
							deletedItems.Add(deleteRow);
							dataManager.deletedItems = deletedItems.ToArray();

							iRequest.clearParams();
							// The deletion goes out as a manager object under "lines" with one
							// entry in deletedItems, and updateData handles it.
							iRequest.addParam("lines", dataManager.toASObject());

							iSalesTaxRates.updateData(iRequest);

							response.Add("message", "Sales Tax Deleted.");

							appendSuccess(response);
						}
						else
						{
							errors.Add("-504");
						}
					}
					else
					{
						errors.Add("-504");
					}
				}
				else
				{
					errors.Add("-504");
				}
			}
			catch (Exception exc)
			{
				// Any exception, including one thrown by Decrypt or updateData, becomes a 500
				// error that includes the exception message.
				appendError("Unknown error: " + exc.Message, "", 500);
			}
		}

		public override void getHandler()
		{
			RemoteObjectRequest iRequest = new RemoteObjectRequest(this.companyKey, this.userKey);
			DataTable dt;
			long salesTaxKey = 0;

			MELVOTRO.Modules.Admin.Billing.SalesTaxRates iSalesTaxRates = new MELVOTRO.Modules.Admin.Billing.SalesTaxRates();

			try
			{
				// If the query string has salesTaxKey, it is read as a single-rate lookup.
				// Without salesTaxKey the request falls back to the full list.
				if(this.request.QueryString["salesTaxKey"] != null)
				{
					if(this.request.QueryString["salesTaxKey"] != null)
					{
						if(this.request.QueryString["salesTaxKey"].Length > 0)
						{
							// If the decrypted text is not a whole number, Convert.ToInt64 throws
							// and the catch below reports a 500.
							salesTaxKey = Convert.ToInt64(Decrypt(this.request.QueryString["salesTaxKey"]));
							iRequest.clearParams();
							iRequest.addParam("SalesTaxKey", salesTaxKey);

							ASObject aResponse = iSalesTaxRates.getSalesTaxRatesbyKey(iRequest);
							// The response is expected to hold a DataTable at data.list; any other
							// shape makes this cast throw, and the catch handles it.
							dt = (DataTable)((ASObject)((ASObject)aResponse)["data"])["list"];

							// With isZap=1 the row list is wrapped in an outer list. Three rates
							// therefore come back as [[r1,r2,r3]] rather than [r1,r2,r3]. An
							// absent or blank isZap is read as 0 and gives the flat form.
							if (u.OverrideBlank(this.request.QueryString["isZap"], 0, "") == 1)
							{
								ArrayList zapData = new ArrayList();
								zapData.Add(getArrayListFromDataTable(dt));
								data.Add("salesTaxRates", zapData);
							}
							else
							{
								data.Add("salesTaxRates", getArrayListFromDataTable(dt));
							}
						}
						else
						{
							errors.Add("-504");
						}
					}
				}
				else
				{
					// With no salesTaxKey and no params, loadSalesTaxRates returns the full list
					// of rates.
					iRequest.clearParams();

					ASObject aResponse = null;
					aResponse = iSalesTaxRates.loadSalesTaxRates(iRequest);
					dt = (DataTable)((ASObject)((ASObject)aResponse)["data"])["list"];

					if (u.OverrideBlank(this.request.QueryString["isZap"], 0, "") == 1)
					{
						ArrayList zapData = new ArrayList();
						zapData.Add(getArrayListFromDataTable(dt));
						data.Add("salesTaxRates", zapData);
					}
					else
					{
						data.Add("salesTaxRates", getArrayListFromDataTable(dt));
					}
				}
			}
			catch (Exception exc)
			{
				appendError("Unknown error: " + exc.Message, "", 500);
			}
		}

		public override void postHandler()
		{
			EDI iEDI = new EDI(EDI.ImportType.SalesTaxRateFile, this.companyKey, this.userKey);
			ASObject resultRow = new ASObject();
			ASObject aResponse = new ASObject();
			ASObject aRow = new ASObject();

			// If the batch has more than 100 rows, the whole batch is rejected with -500 and
			// status 429, and no row is processed; a batch of 101 rows saves nothing.
			if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
			{
				resultRow.Clear();
				resultRow.Add("error", responseErrors(Convert.ToInt32("-500"), "salesTaxRates"));
				appendError(resultRow);
				setupResponse(this.context, StatusCodes.TOO_MANY_REQUESTS);
				return;
			}

			// An empty batch is rejected with -501 and status 400.
			if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
			{
				resultRow.Clear();
				resultRow.Add("error", responseErrors(Convert.ToInt32("-501"), "salesTaxRates"));
				appendError(resultRow);
				setupResponse(this.context, StatusCodes.BAD_REQUEST);
				return;
			}

			// Rows are processed one at a time and on their own, so one failed row does not stop
			// the rest, and a response can mix successes and errors.
			foreach (ASObject row in (IEnumerable)parms["array"])
			{
				resultRow = new ASObject();
				aResponse = new ASObject();
				aRow = new ASObject();

				addSalesTaxRateFields(aRow, row);

				// The false flag passed here is the only difference from putHandler, which passes
				// true.
				aResponse = iEDI.ProcessData(aRow, false);

				if (aResponse.ContainsKey("salesTaxKey"))
				{
					// The new key is encrypted before it is returned, matching the encrypted keys
					// that GET and DELETE accept.
					resultRow.Add("salesTaxKey", Encrypt(Convert.ToString(aResponse["salesTaxKey"])));
				}

				if (aResponse.ContainsKey("errors"))
				{
					ASObject respObject = new ASObject();

					// A non-empty gridKey is stored on the instance field before the error is
					// built. The field is never reset here, so a later failing row without its own
					// gridKey keeps the earlier value.
					if (u.OverrideBlank(row["gridKey"]).Length > 0)
					{
						this.gridKey = Convert.ToString(row["gridKey"]);
					}

					respObject.Add("error", responseErrors(aResponse, "salesTaxRates", StatusCodes.BAD_REQUEST));
					appendError(respObject);
					continue;
				}

				// A successful row echoes the row the client sent, not the renamed copy.
				resultRow.Add("data", row);

				appendSuccess(resultRow);
			}
		}

		public override void putHandler()
		{
			EDI iEDI = new EDI(EDI.ImportType.SalesTaxRateFile, this.companyKey, this.userKey);
			ASObject resultRow = new ASObject();
			ASObject aResponse = new ASObject();
			ASObject aRow = new ASObject();

			if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
			{
				resultRow.Clear();
				resultRow.Add("error", responseErrors(Convert.ToInt32("-500"), "salesTaxRates"));
				appendError(resultRow);
				setupResponse(this.context, StatusCodes.TOO_MANY_REQUESTS);
				return;
			}

			if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
			{
				resultRow.Clear();
				resultRow.Add("error", responseErrors(Convert.ToInt32("-501"), "salesTaxRates"));
				appendError(resultRow);
				setupResponse(this.context, StatusCodes.BAD_REQUEST);
				return;
			}

			foreach (ASObject row in (IEnumerable)parms["array"])
			{
				resultRow = new ASObject();
				aResponse = new ASObject();
				aRow = new ASObject();

				addSalesTaxRateFields(aRow, row);

				// Passing true here is what separates PUT from POST; the rest of the code matches
				// postHandler.
				aResponse = iEDI.ProcessData(aRow, true);

				if (aResponse.ContainsKey("salesTaxKey"))
				{
					resultRow.Add("salesTaxKey", Encrypt(Convert.ToString(aResponse["salesTaxKey"])));
				}

				if (aResponse.ContainsKey("errors"))
				{
					ASObject respObject = new ASObject();

					if (u.OverrideBlank(row["gridKey"]).Length > 0)
					{
						this.gridKey = Convert.ToString(row["gridKey"]);
					}

					respObject.Add("error", responseErrors(aResponse, "salesTaxRates", StatusCodes.BAD_REQUEST));
					appendError(respObject);
					continue;
				}

				resultRow.Add("data", row);

				appendSuccess(resultRow);
			}
		}

		/// <summary>
		/// Copies the client's camelCase fields into the PascalCase names that the EDI importer
		/// reads, and sets isImport first. SalesTaxKey and CompanyKey pass an extra true argument
		/// to addField.
		/// </summary>
		private void addSalesTaxRateFields(ASObject dest, ASObject src)
		{
			dest["isImport"] = this.isImport;

			addField(dest, src, "SalesTaxKey", "salesTaxKey", true);
			addField(dest, src, "CompanyKey", "companyKey", true);
			addField(dest, src, "SalesTaxID", "salesTaxID");
			addField(dest, src, "SalesTaxName", "salesTaxName");
			addField(dest, src, "Description", "description");
			addField(dest, src, "PayTo", "payTo");
			addField(dest, src, "PayableGLAccountKey", "payableGLAccountKey");
			addField(dest, src, "APPayableGLAccountKey", "aPPayableGLAccountKey");
			addField(dest, src, "TaxRate", "taxRate");
			addField(dest, src, "PiggyBackTax", "piggyBackTax");
			addField(dest, src, "Active", "active");
		}
	}
}
