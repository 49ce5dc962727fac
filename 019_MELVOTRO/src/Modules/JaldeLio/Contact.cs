/*
 * Serves remote requests for a company's contacts: loading the setup package, reading one contact,
 * updating, inserting and deleting. Each method calls initRequest and returns its response at once
 * if that fails, then checks rights with hasRight, runs one stored procedure through the shared
 * command object d, and finishes with setResponse. Every command starts with
 * RemoveParameters(false), so parameters from earlier use of d are not carried into the call.
 * Update, insert and delete use paired error codes: the first code when the procedure returns -1,
 * the second when an exception is caught.
 */
using System;
using System.Data;
using System.Xml.Serialization;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using System.Xml.XPath;

namespace MELVOTRO.Modules.JaldeLio
{
	public class Contact: GALTEVIO.Framework.RemoteObjectHandler
	{

		//*** loadAddModule
		public ASObject loadAddModule(ASObject request)
		{
			if(!initRequest(request, true, false)) return response;
			if(!hasRight("bill_companysetup,bill_companysetupedit", true)) return setResponseAccessDenied();
			packageSetup(data, "", "bill_companysetup,bill_companysetupedit,userpasswords", "", "", "");
			return setResponse();
		}
		//*** loadContact

		public ASObject loadContact(ASObject request)
		{
			if(!initRequest(request, true, false)) return response;
			if(!hasRight("bill_companysetup,bill_companysetupedit", false)) return setResponseAccessDenied();
			// The setup package is built only while loaded("loaded") is false, and this list adds
			// the delete right that loadAddModule does not request.
			if(!loaded("loaded")) packageSetup(data, "", "bill_companysetup,bill_companysetupedit,bill_companysetupdelete,userpasswords", "", "", "");
			d.RemoveParameters(false);
			d.AddParameter("@CompanyContactKey", parms["companyContactKey"], (short)0, (short)0);
			// The procedure's table goes back to the client under the key "contact".
			data["contact"] = d.ExecuteDataTable("sptCompanyContactGet");
			return setResponse();
		}
		
		//*** updateData
		public ASObject updateData(ASObject request)
		{
			if(!initRequest(request, true, false)) return response;
			if(!hasRight("bill_companysetup", true)) return setResponseAccessDenied();

			long affected=0;
			// This cast is outside the try block, so a value of another type throws here instead
			// of producing -501; a null value passes the cast and then fails inside the try at
			// c[...], giving -501.
			ASObject c = (ASObject)parms["contact"];

			try {
				d.RemoveParameters(false);
				d.AddParameter("@CompanyContactKey", u.DBValue(c["CompanyContactKey"]), 0, 0);
				d.AddParameter("@CompanyKey", u.DBValue(c["CompanyKey"]), 0, 0);
				d.AddParameter("@Name ", u.DBValue(c["Name"]), 0, 0);
				d.AddParameter("@Email", u.DBValue(c["Email"]), 0, 0);
				d.AddParameter("@SendEmail", u.DBValue(c["SendEmail"]), 0, 0);
				d.AddParameter("@UserID", u.DBValue(c["UserID"]), 0, 0);
				d.AddParameter("@Password", u.DBValue(c["Password"]), 0, 0);
				d.AddParameter("@Active", u.DBValue(c["Active"]), 0, 0);
				d.AddParameter("@Administrator", u.DBValue(c["Administrator"]), 0, 0);
				d.ExecNonQuery("sptCompanyContactUpdate");
				// Only a return value of -1 counts as failure; any other value is accepted.
				affected = d.ReturnValue;
				if (affected == -1)
					appendError("-500", "row", "", "NJAdmin");					
			}
			catch (Exception){
				appendError("-501", "row", "", "NJAdmin");					
			}
			return setResponse();
		}

		//*** newContact
		public ASObject newContact(ASObject request)
		{
			if(!initRequest(request, true, false)) return response;
			if(!hasRight("bill_companysetup", true)) return setResponseAccessDenied();

			ASObject c = (ASObject)parms["contact"];
			long affected=0;
			try {
				d.RemoveParameters(false);
				// Unlike updateData, the company key comes from the top-level parms and not from
				// the contact object.
				d.AddParameter("@CompanyKey", u.DBValue(parms["companyKey"]), 0, 0);
				d.AddParameter("@Name ", u.DBValue(c["Name"]), 0, 0);
				d.AddParameter("@Email", u.DBValue(c["Email"]), 0, 0);
				d.AddParameter("@SendEmail", u.DBValue(c["SendEmail"]), 0, 0);
				d.AddParameter("@UserID", u.DBValue(c["UserID"]), 0, 0);
				d.AddParameter("@Password", u.DBValue(c["Password"]), 0, 0);
				d.AddParameter("@Active", u.DBValue(c["Active"]), 0, 0);
				d.AddParameter("@Administrator", u.DBValue(c["Administrator"]), 0, 0);
				// This output parameter receives the identity of the inserted row, which is read
				// back after the call.
				d.AddParameter("@oIdentity",SqlDbType.Int,ParameterDirection.Output);
				d.ExecNonQuery("sptCompanyContactInsert");
				affected = d.ReturnValue;
				if (affected != -1){
					int newContactKey = (int)u.OverrideNull(d.GetParameterValue("@oIdentity"),0L);
					// The new key goes back to the client so it can refer to the contact it just
					// created.
					data["companyContactKey"] = newContactKey;
				}
				else{
					appendError("-502", "row", "", "NJAdmin");					
				}
			}
			catch (Exception){
				appendError("-503", "row", "", "NJAdmin");					
			}
			return setResponse();
		}


		//*** deleteContact
		public ASObject deleteContact(ASObject request)
		{
			if(!initRequest(request, true, false)) return response;
			if(!hasRight("bill_companysetupdelete", true)) return setResponseAccessDenied();

			long affected;

			try {
				d.RemoveParameters(false);
				// The key is read from "CompanyContactKey" in parms and passed without DBValue.
				d.AddParameter("@CompanyContactKey", parms["CompanyContactKey"], (short)0, (short)0);
				d.ExecNonQuery("sptCompanyContactDelete");
				affected = d.ReturnValue;
				if (affected == -1)
					appendError("-504", "row", "", "NJAdmin");					
			}
			catch (Exception){
				appendError("-505", "row", "", "NJAdmin");					
			}
			return setResponse();
		}
	}
}
