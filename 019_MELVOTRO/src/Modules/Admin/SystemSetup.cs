/*
 * Serves two remote requests for the admin setup module. One packages a fixed list of setup
 * templates and company flags; the other returns the company's active security groups and their
 * custom app menu counts. Each method first calls initRequest and returns response at once when it
 * reports false. Results are added to data before response is returned.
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
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin
{
	public class SystemSetup : GALTEVIO.Framework.RemoteObjectHandler
	{
		private DBSession s = new DBSession();
		public ASObject loadModule(ASObject request)
		{
			if (initRequest(request, true, false) == false) return response;

			// Both lists are single comma-separated strings handed to packageSetup, so adding a
			// template or flag means adding a name to the string.
			string ls_Templates = "adminsetup_templates,adminsetup,adminsetup_acctinfo,adminsetup_globaloptions,adminsetup_globaloptionslists,adminsetup_security,adminsetup_GLSettings,adminsetup_CM,adminsetup_timeoptions,adminsetup_media,adminsetup_specsheet,adminsetup_projrequest,adminsetup_forms,adminsetup_purchasing,adminsetup_custfields,adminsetup_glcompanyaccess,adminsetup_billing,gl_currencyrates,adminsetup_scheduleReports,adminsetup_changerequest,adminsetup_meetingrequest,adminsetup_automation";
			string ls_CompanyFlags = "UseBillingTitles,UseMedia,UseStatusOnDeliverables,UseTypeOnDeliverables,UseStatusOnToDo,UseTypeOnToDo,UseGLCompany,UseClass,MultiCurrency,EnableInvoiceEstimateLayouts,AvalaraEnabled";

			packageSetup(data, "", ls_Templates, ls_CompanyFlags, "", "");

			return response;
		}
		public ASObject loadSecurityGroups(ASObject request)
		{
			if (initRequest(request, true, false) == false) return response;

			// d is shared between calls, so parameters from an earlier procedure are cleared
			// first. Each procedure then receives only its own parameters.
			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey, 0, 0);
			d.AddParameter("@Active", 1L, 0, 0);
			Array securityGroups = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"), false);
			((Hashtable)data).Add("securityGroups", securityGroups);

			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey, 0, 0);
			DataTable customAppMenu = d.ExecuteDataTable("sptSecurityGroupGetCustomAppMenuCount");
			((Hashtable)data).Add("securityGroupCounts", customAppMenu);

			return response;
		}
	}
}
