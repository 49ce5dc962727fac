/*
 * Handles two admin setup requests from a remote client. One gathers setup sections and option
 * flags through the base class's packaging, and the other reads the company's active security
 * groups and their custom menu counts into the data collection. Each method first validates the
 * request through the base class and stops early if that fails.
 */
using System;
using System.Web;
using System.Security.Cryptography;
using System.Web.Mail;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Shared;
using GALTEVIO.Account;
using GALTEVIO.Preferences;
namespace MELVOTRO.Modules.Admin
{
    public class SystemSetup : RemoteObjectHandler
    {
        GALTEVIO.Framework.DBSession s = new GALTEVIO.Framework.DBSession();
        public com.TheSilentGroup.Fluorine.ASObject loadModule(com.TheSilentGroup.Fluorine.ASObject request)
        {
            // When initialization fails, the base response is returned as it is and nothing is
            // loaded.
            if (!base.initRequest(request, true, false))
            {
                return base.response;
            }
            // Section names go to the base class as one comma-separated string, and the option
            // element names below are passed the same way.
            string select = "adminsetup_templates,adminsetup,adminsetup_acctinfo,adminsetup_globaloptions,adminsetup_globaloptionslists,adminsetup_security,adminsetup_GLSettings,adminsetup_CM,adminsetup_timeoptions,adminsetup_media,adminsetup_specsheet,adminsetup_projrequest,adminsetup_forms,adminsetup_purchasing,adminsetup_custfields," +
                                                                                 "adminsetup_glcompanyaccess,adminsetup_billing,gl_currencyrates,adminsetup_scheduleReports,adminsetup_changerequest,adminsetup_meetingrequest,adminsetup_automation";
            string optionelements = "UseBillingTitles,UseMedia,UseStatusOnDeliverables,UseTypeOnDeliverables,UseStatusOnToDo,UseTypeOnToDo,UseGLCompany,UseClass,MultiCurrency,EnableInvoiceEstimateLayouts,AvalaraEnabled";
            base.packageSetup(this.data, "", select, optionelements, "", "");

            return response;
        }

        public com.TheSilentGroup.Fluorine.ASObject loadSecurityGroups(com.TheSilentGroup.Fluorine.ASObject request)
        {
            if (!base.initRequest(request, true, false))
            {
                return base.response;
            }
            // Clearing the parameters first keeps values from an earlier query off this stored
            // procedure call.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            // The value 1 limits the list to active groups.
            d.AddParameter("@Active", 1L, 0, 0);
            Array securityGroups = base.getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"),false);
            data.Add("securityGroups", securityGroups);

            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            // The counts are stored as the raw table rather than converted to an array like the
            // groups.
            data.Add("securityGroupCounts", d.ExecuteDataTable("sptSecurityGroupGetCustomAppMenuCount"));

            return response;
        }
    }
}
