Namespace WJAPP.Modules.SystemSetup
Public Class SystemSetup

    Inherits GALTEVIO.Framework.RemoteObjectHandler

    Dim s As New GALTEVIO.Framework.DBSession()

#Region "SystemSetup"

    ''' <summary>
    ''' Loads the setup data packages and company parameters for the system setup module.
    ''' </summary>
    ''' <param name="request">ASObject containing request parameters</param>
    ''' <returns>ASObject containing response message</returns>
    ''' <remarks>
    ''' This function uses a utility function to package the setup data for the client.
    ''' </remarks>
    Function loadModule(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        ' When initialization fails, response is returned without any setup data added.
        If Not MyBase.initRequest(request) Then
            Return response
        End If

        ' Comma-separated with no spaces; each name is one setup data package for the client.
        Dim dataPack As String = "adminsetup_templates,adminsetup,adminsetup_acctinfo,adminsetup_globaloptions,adminsetup_globaloptionslists,adminsetup_security,adminsetup_GLSettings,adminsetup_CM,adminsetup_timeoptions,adminsetup_media,adminsetup_specsheet,adminsetup_projrequest,adminsetup_forms,adminsetup_purchasing,adminsetup_custfields,adminsetup_glcompanyaccess,adminsetup_billing,gl_currencyrates,adminsetup_scheduleReports,adminsetup_changerequest,adminsetup_meetingrequest"
        ' Company parameters sent with the packages, in the same comma-separated format.
        Dim cparams As String = "UseBillingTitles,UseMedia,UseStatusOnDeliverables,UseTypeOnDeliverables,UseStatusOnToDo,UseTypeOnToDo,UseGLCompany,UseClass,MultiCurrency,EnableInvoiceEstimateLayouts,AvalaraEnabled"

        MyBase.packageSetup(Me.data, "", dataPack, cparams)

        Return response

    End Function

    ''' <summary>
    ''' Loads the security groups for a company
    ''' </summary>
    ''' <param name="request">ASObject containing request parameters</param>
    ''' <returns>ASObject containing response message</returns>
    ''' <remarks>
    ''' This function accesses the sptSecurityGroupGetCompanyList and sptSecurityGroupGetCustomAppMenuCount stored procedures.
    ''' </remarks>
    Function loadSecurityGroups(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not initRequest(request) Then
            Return response
        End If

        Dim securityGroups As System.Array


        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        ' Limits the list to active security groups.
        d.AddParameter("@Active", 1)
        securityGroups = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"))
        data.Add("securityGroups", securityGroups)

        ' Reset parameters before the second procedure so @Active from the first call is not sent
        ' to it.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        ' The counts are sent as a DataTable, unlike securityGroups, which is converted to an
        ' array first.
        data.Add("securityGroupCounts", d.ExecuteDataTable("sptSecurityGroupGetCustomAppMenuCount"))


        Return response

    End Function

#End Region

End Class
End Namespace
