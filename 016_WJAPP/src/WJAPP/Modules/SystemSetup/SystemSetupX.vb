' Handles remote requests for the system setup screens, where each method returns response early
' when initRequest fails and otherwise fills data before returning response. loadModule passes
' comma-separated package names and option keys to packageSetup. loadSecurityGroups runs two
' stored procedures in sequence and stores their results under two keys.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.SystemSetup
Public Class SystemSetupX
    Inherits RemoteObjectHandler
    Dim s As New GALTEVIO.Framework.DBSession

    Function loadModule(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim pkgString = "adminsetup_templates,adminsetup,adminsetup_acctinfo,adminsetup_globaloptions,adminsetup_globaloptionslists," & _
        "adminsetup_security,adminsetup_GLSettings,adminsetup_CM,adminsetup_timeoptions,adminsetup_media,adminsetup_specsheet,adminsetup_projrequest," & _
        "adminsetup_forms,adminsetup_purchasing,adminsetup_custfields,adminsetup_glcompanyaccess,adminsetup_billing,gl_currencyrates," & _
        "adminsetup_scheduleReports,adminsetup_changerequest,adminsetup_meetingrequest"
        Dim optionKeys = "UseBillingTitles,UseMedia,UseStatusOnDeliverables,UseTypeOnDeliverables,UseStatusOnToDo,UseTypeOnToDo,UseGLCompany,UseClass,MultiCurrency,EnableInvoiceEstimateLayouts,AvalaraEnabled"
        ' The second argument is omitted, so that optional parameter keeps its default.
        packageSetup(data, , pkgString, optionKeys)
        Return response
    End Function

    ''' <summary>
    ''' loads up the list of security groups and the custom app menu counts per group
    ''' </summary>
    Function loadSecurityGroups(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        'load companies
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Active", 1L)
        ' This query also filters on @Active set to 1 as a Long, and its table is turned into an
        ' array.
        Dim companies = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"))
        data.Add("securityGroups", companies)
        'load custom app menu counts per group
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' This table is added as is, without array conversion.
        data.Add("securityGroupCounts", d.ExecuteDataTable("sptSecurityGroupGetCustomAppMenuCount"))
        Return response
    End Function

End Class
End Namespace
