' RemoteObjectHandler members the WJAPP site (016) calls: its service classes reach the handler's DAL (d) under
' the names below, its Utilities (u) and Functions (f) objects under the names after them, and call the
' Functions members listed last without naming f.
Partial Public Class RemoteObjectHandler

    ''' <summary>
    ''' Every DAL-typed property in this class returns the same field d, so parameters added through
    ''' one name are those the next command run through any other name sends; a command built
    ''' through one name must be cleared before the next, whichever name is used.
    ''' </summary>
    Protected ReadOnly Property db As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dbCommand As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dba As DAL
        Get
            Return d
        End Get
    End Property
    ''' <summary>
    ''' Each getter reads the field when called and keeps nothing of its own, so these properties
    ''' add no state to the handler.
    ''' </summary>
    Protected ReadOnly Property objData As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property oDB As DAL
        Get
            Return d
        End Get
    End Property
    ''' <summary>
    ''' Whatever the name suggests (cmd, cn, connTx), the type is DAL: members used through these
    ''' must exist on DAL, and a missing one is a build error, unlike with the CallByName forwarders
    ''' further down.
    ''' </summary>
    Protected ReadOnly Property cmd As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dataConnection As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property cn As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dataProxy As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dataAccess As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property QDS As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dataProvider As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property da As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dao As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dbh As DAL
        Get
            Return d
        End Get
    End Property
    ''' <summary>
    ''' connTx is the same d as the others and holds no transaction of its own.
    ''' </summary>
    Protected ReadOnly Property connTx As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property DBParms As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property DataHelper As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property Datacommand As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dbData As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dm As DAL
        Get
            Return d
        End Get
    End Property

    ''' <summary>
    ''' From here the names switch among the three handler fields; the declared type shows which one
    ''' comes back: Sql gives d, while Util, Utility, form and utils give u.
    ''' </summary>
    Protected ReadOnly Property Sql As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property Util As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property Utility As Utilities
        Get
            Return u
        End Get
    End Property
    ''' <summary>
    ''' form returns the Utilities object u, so only Utilities members can be called through it.
    ''' </summary>
    Protected ReadOnly Property form As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property wjUtils As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property utils As Utilities
        Get
            Return u
        End Get
    End Property
    ''' <summary>
    ''' Though named like a method, GetDBContext is a read-only property; each read gives the same
    ''' d, not a new context.
    ''' </summary>
    Protected ReadOnly Property GetDBContext As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property sp As DAL
        Get
            Return d
        End Get
    End Property
    ''' <summary>
    ''' fx and the other Functions-typed names return the one Functions object f, so anything f
    ''' holds is shared by every caller that reaches it through any of these names.
    ''' </summary>
    Protected ReadOnly Property fx As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property Master As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dl As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property ut As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property pm As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property bi As Functions
        Get
            Return f
        End Get
    End Property
    ''' <summary>
    ''' DBC is typed Utilities, not DAL, so calls through it reach u's members.
    ''' </summary>
    Protected ReadOnly Property DBC As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property SEP As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property fw As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property fnc As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property dbRWManager As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property y_ As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property wjAppFWO As Functions
        Get
            Return f
        End Get
    End Property
    ''' <summary>
    ''' myCompany returns the DAL d, not company data.
    ''' </summary>
    Protected ReadOnly Property myCompany As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property frw As DAL
        Get
            Return d
        End Get
    End Property
    ''' <summary>
    ''' dbPO is typed Functions in spite of its db prefix, while frw above is DAL; the declared type
    ''' decides which members resolve.
    ''' </summary>
    Protected ReadOnly Property dbPO As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property goc As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property gu As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property adminDB As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property moduleCore As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property flds As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property AuditData As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property DataUtil As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property factory As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property adminData As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property proj As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property eventLogger As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property fun As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property fullCacheFuncs As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property dataFramework As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property moDBHelper As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property dal As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property Utilities As Utilities
        Get
            Return u
        End Get
    End Property
    ''' <summary>
    ''' The forwarders from here call f's methods by name through CallByName: the member and
    ''' overload are found at run time from the string and the runtime types of args, so a
    ''' misspelled name, or an argument list no overload fits, raises an exception at the call
    ''' instead of failing the build.
    ''' </summary>
    Protected Function GetProjectStatus(ParamArray args() As Object) As Object
        Return CallByName(f, "GetProjectStatus", CallType.Method, args)
    End Function
    ''' <summary>
    ''' Results come back as Object, so a typed caller relies on a run-time conversion; a Long from
    ''' a Valid* check arrives boxed.
    ''' </summary>
    Protected Function GetBillingStatusName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetBillingStatusName", CallType.Method, args)
    End Function
    ''' <summary>
    ''' A call with no arguments passes an empty array, and CallByName then looks for an overload on
    ''' f that takes none.
    ''' </summary>
    Protected Function GetTaskUser(ParamArray args() As Object) As Object
        Return CallByName(f, "GetTaskUser", CallType.Method, args)
    End Function
    Protected Function ValidCampaignByID(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidCampaignByID", CallType.Method, args)
    End Function
    ''' <summary>The layout's name, or "" when the key names no layout.</summary>
    Protected Function GetLayoutName(ByVal layoutKey As Long) As String
        ' A new DAL is used rather than the shared d, so this lookup neither sends nor clears
        ' parameters a caller is building on d.
        Dim lookup As New DAL
        lookup.AddParameter("@LayoutKey", layoutKey)
        ' The next line takes a Nothing row to mean the key names no layout.
        Dim row As DataRow = lookup.ExecuteDataRow(CommandType.Text, "SELECT LayoutName FROM tLayout (nolock) WHERE LayoutKey = @LayoutKey")
        ' A null LayoutName goes through OverrideNull with "" as its fallback, so a missing row
        ' and an empty name both give "".
        Return If(row Is Nothing, "", u.OverrideNull(row("LayoutName"), ""))
    End Function
    ' The handler's DAL (d) reached without naming it, as parts of the schedule service call it.
    Protected Sub AddParameter(ParamArray args() As Object)
        ' Arguments go to d in the order given, so the parameter lands in the same list that
        ' ExecNonQuery below and every DAL alias above use.
        CallByName(d, "AddParameter", CallType.Method, args)
    End Sub
    Protected Sub RemoveParameters(ParamArray args() As Object)
        ' d is shared with every DAL alias above, so this clears the list for all of them.
        CallByName(d, "RemoveParameters", CallType.Method, args)
    End Sub
    Protected Function ExecNonQuery(ParamArray args() As Object) As Object
        ' Runs on d with whatever AddParameter and AddParameterDec put there; ReturnValue below
        ' reads d afterwards.
        Return CallByName(d, "ExecNonQuery", CallType.Method, args)
    End Function
    Protected ReadOnly Property ReturnValue As Long
        Get
            ' Read after ExecNonQuery: it gives what d holds at the moment of reading, so a later
            ' command on d through any alias can change it.
            Return d.ReturnValue
        End Get
    End Property
    Protected Sub AddParameterDec(ParamArray args() As Object)
        CallByName(d, "AddParameterDec", CallType.Method, args)
    End Sub
    Protected Function ValidTaskConstraint(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidTaskConstraint", CallType.Method, args)
    End Function
    Protected Function getProjectWorkDays(ParamArray args() As Object) As Object
        Return CallByName(f, "getProjectWorkDays", CallType.Method, args)
    End Function
    Protected Function ValidEstimate(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidEstimate", CallType.Method, args)
    End Function
    Protected Function ValidEstimateType(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidEstimateType", CallType.Method, args)
    End Function
    Protected Function ValidEstimateTemplate(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidEstimateTemplate", CallType.Method, args)
    End Function
    Protected Function ValidLaborTaxable(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidLaborTaxable", CallType.Method, args)
    End Function
    Protected Function LogEvent(ParamArray args() As Object) As Object
        Return CallByName(f, "LogEvent", CallType.Method, args)
    End Function
    Protected Function GetUserName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetUserName", CallType.Method, args)
    End Function
    Protected Function GetUserRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetUserRow", CallType.Method, args)
    End Function
    Protected Function GetProjectRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetProjectRow", CallType.Method, args)
    End Function
    Protected Function logAppHistory(ParamArray args() As Object) As Object
        Return CallByName(f, "logAppHistory", CallType.Method, args)
    End Function
    Protected Function GetCompanyRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetCompanyRow", CallType.Method, args)
    End Function
    ''' <summary>
    ''' Late binding in VB matches names without case, so validUser here and a ValidUser method on f
    ''' meet.
    ''' </summary>
    Protected Function validUser(ParamArray args() As Object) As Object
        Return CallByName(f, "validUser", CallType.Method, args)
    End Function
    Protected Function GetClientAddress(ParamArray args() As Object) As Object
        Return CallByName(f, "GetClientAddress", CallType.Method, args)
    End Function
    Protected Function GetPreferenceRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetPreferenceRow", CallType.Method, args)
    End Function
    Protected Function GetInvoiceRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetInvoiceRow", CallType.Method, args)
    End Function
    Protected Function GetCampaignRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetCampaignRow", CallType.Method, args)
    End Function
    Protected Function GetCompanyAddress(ParamArray args() As Object) As Object
        Return CallByName(f, "GetCompanyAddress", CallType.Method, args)
    End Function
    Protected Function GetAvalaraTaxCode(ParamArray args() As Object) As Object
        Return CallByName(f, "GetAvalaraTaxCode", CallType.Method, args)
    End Function
    Protected Function GetProjectRequestRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetProjectRequestRow", CallType.Method, args)
    End Function
    Protected Function GetCompanyName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetCompanyName", CallType.Method, args)
    End Function
    Protected Function ValidVendor(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidVendor", CallType.Method, args)
    End Function
    Protected Function ValidSalesTax(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidSalesTax", CallType.Method, args)
    End Function
    Protected Function ValidGLCompany(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidGLCompany", CallType.Method, args)
    End Function
    Protected Function ValidClassID(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidClassID", CallType.Method, args)
    End Function
    ''' <summary>
    ''' A Boolean result arrives boxed; used in an If it is converted at run time, and Nothing
    ''' converts to False.
    ''' </summary>
    Protected Function UserIsAdmin(ParamArray args() As Object) As Object
        Return CallByName(f, "UserIsAdmin", CallType.Method, args)
    End Function
    Protected Function GetTaskRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetTaskRow", CallType.Method, args)
    End Function
    Protected Function GetProjectAddress(ParamArray args() As Object) As Object
        Return CallByName(f, "GetProjectAddress", CallType.Method, args)
    End Function
    Protected Function GetTitleRateSheetName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetTitleRateSheetName", CallType.Method, args)
    End Function
    Protected Function GetProjectName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetProjectName", CallType.Method, args)
    End Function
    Protected Function GetGLCompanyRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetGLCompanyRow", CallType.Method, args)
    End Function
    Protected Function ValidTaskPercentComplete(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidTaskPercentComplete", CallType.Method, args)
    End Function
    Protected Function ValidTask(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidTask", CallType.Method, args)
    End Function
    Protected Function ValidProjectNumber(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidProjectNumber", CallType.Method, args)
    End Function
    Protected Function ValidProject(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidProject", CallType.Method, args)
    End Function
    Protected Function ValidOffice(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidOffice", CallType.Method, args)
    End Function
    Protected Function ValidItem(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidItem", CallType.Method, args)
    End Function
    ''' <summary>
    ''' Goes to f by name, so which RescheduleProject overload runs, the session form or the one
    ''' taking a user key and automation list, depends on the runtime types passed.
    ''' </summary>
    Protected Function RescheduleProject(ParamArray args() As Object) As Object
        Return CallByName(f, "RescheduleProject", CallType.Method, args)
    End Function
    Protected Function GetOrderRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetOrderRow", CallType.Method, args)
    End Function
    Protected Function GetGLCompanyName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetGLCompanyName", CallType.Method, args)
    End Function
    Protected Function GetClientProductName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetClientProductName", CallType.Method, args)
    End Function
    Protected Function GetClientDivisionName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetClientDivisionName", CallType.Method, args)
    End Function
    Protected Function GetBillingGroupCode(ParamArray args() As Object) As Object
        Return CallByName(f, "GetBillingGroupCode", CallType.Method, args)
    End Function
    Protected Function GetActivityRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetActivityRow", CallType.Method, args)
    End Function
    Protected Function DeleteAttachments(ParamArray args() As Object) As Object
        Return CallByName(f, "DeleteAttachments", CallType.Method, args)
    End Function
    Protected Function validFieldSetID(ParamArray args() As Object) As Object
        Return CallByName(f, "validFieldSetID", CallType.Method, args)
    End Function
    Protected Function validClientProduct(ParamArray args() As Object) As Object
        Return CallByName(f, "validClientProduct", CallType.Method, args)
    End Function
    Protected Function ValidOfficeRestrict(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidOfficeRestrict", CallType.Method, args)
    End Function
    Protected Function ValidLayout(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidLayout", CallType.Method, args)
    End Function
    Protected Function ValidGLCompanyRestrict(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidGLCompanyRestrict", CallType.Method, args)
    End Function
    Protected Function ValidDepartment(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidDepartment", CallType.Method, args)
    End Function
    ''' <summary>
    ''' f's ValidClient has a two-argument form (company key and customer ID) that treats ActiveOnly
    ''' as 0; this forwarder reaches it when exactly those two are passed.
    ''' </summary>
    Protected Function ValidClient(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidClient", CallType.Method, args)
    End Function
    Protected Function GetTimeRateSheetName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetTimeRateSheetName", CallType.Method, args)
    End Function
    Protected Function GetItemRateSheetName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetItemRateSheetName", CallType.Method, args)
    End Function
    Protected Function validStandardText(ParamArray args() As Object) As Object
        Return CallByName(f, "validStandardText", CallType.Method, args)
    End Function
    Protected Function validService(ParamArray args() As Object) As Object
        Return CallByName(f, "validService", CallType.Method, args)
    End Function
    Protected Function validPurchaseOrderType(ParamArray args() As Object) As Object
        Return CallByName(f, "validPurchaseOrderType", CallType.Method, args)
    End Function
    Protected Function validClientDivision(ParamArray args() As Object) As Object
        Return CallByName(f, "validClientDivision", CallType.Method, args)
    End Function
    Protected Function restrictToGLCompany(ParamArray args() As Object) As Object
        Return CallByName(f, "restrictToGLCompany", CallType.Method, args)
    End Function
    Protected Function ValidUserTask(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidUserTask", CallType.Method, args)
    End Function
    Protected Function ValidMediaPlanVoucher(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidMediaPlanVoucher", CallType.Method, args)
    End Function
    Protected Function ValidMediaPlan(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidMediaPlan", CallType.Method, args)
    End Function
    Protected Function ValidItemRestrict(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidItemRestrict", CallType.Method, args)
    End Function
    Protected Function ValidCompanyMedia(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidCompanyMedia", CallType.Method, args)
    End Function
    Protected Function ValidClientProject(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidClientProject", CallType.Method, args)
    End Function
    Protected Function ValidCampaign(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidCampaign", CallType.Method, args)
    End Function
    Protected Function ValidBillingItem(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidBillingItem", CallType.Method, args)
    End Function
    Protected Function GetWebDAVServerOptions(ParamArray args() As Object) As Object
        Return CallByName(f, "GetWebDAVServerOptions", CallType.Method, args)
    End Function
    Protected Function GetProjectNumber(ParamArray args() As Object) As Object
        Return CallByName(f, "GetProjectNumber", CallType.Method, args)
    End Function
    Protected Function GetMediaEstimateRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetMediaEstimateRow", CallType.Method, args)
    End Function
    Protected Function GetLeadRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetLeadRow", CallType.Method, args)
    End Function
    Protected Function GetChangeRequestRow(ParamArray args() As Object) As Object
        Return CallByName(f, "GetChangeRequestRow", CallType.Method, args)
    End Function
    Protected Function GetAllocateOHKey(ParamArray args() As Object) As Object
        Return CallByName(f, "GetAllocateOHKey", CallType.Method, args)
    End Function
    Protected Function CopyDefaultDash(ParamArray args() As Object) As Object
        Return CallByName(f, "CopyDefaultDash", CallType.Method, args)
    End Function
    ''' <summary>
    ''' log, logger and the names after them are further Functions aliases, each returning f, so a
    ''' call through log and one through this class's LogEvent reach the same object.
    ''' </summary>
    Protected ReadOnly Property log As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property logger As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property clevel As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property dbEvents As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property contextsec As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property clsFramework As Functions
        Get
            Return f
        End Get
    End Property
    ''' <summary>
    ''' Of is a VB keyword, and names are matched without case, so oF needs brackets to be declared
    ''' as a member.
    ''' </summary>
    Protected ReadOnly Property [oF] As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property GLSetup As Functions
        Get
            Return f
        End Get
    End Property
    ''' <summary>
    ''' oData and qd go back to the DAL d, between aliases typed Functions.
    ''' </summary>
    Protected ReadOnly Property oData As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property qd As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property lm As Functions
        Get
            Return f
        End Get
    End Property
    ''' <summary>
    ''' Get is a keyword, so the property is declared in brackets; code in the class writes [get] or
    ''' Me.get to read it.
    ''' </summary>
    Protected ReadOnly Property [get] As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property acct As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property ObjectDB As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property lperDB As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property ws As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property prefs As Functions
        Get
            Return f
        End Get
    End Property
    Protected Function usingWebDAV(ParamArray args() As Object) As Object
        Return CallByName(f, "usingWebDAV", CallType.Method, args)
    End Function
    Protected Function GetGLCompanyKey(ParamArray args() As Object) As Object
        Return CallByName(f, "GetGLCompanyKey", CallType.Method, args)
    End Function
    Protected Function GetLeadStatusName(ParamArray args() As Object) As Object
        Return CallByName(f, "GetLeadStatusName", CallType.Method, args)
    End Function
    Protected Function validCompanyName(ParamArray args() As Object) As Object
        Return CallByName(f, "validCompanyName", CallType.Method, args)
    End Function
    Protected Function validProjectType(ParamArray args() As Object) As Object
        Return CallByName(f, "validProjectType", CallType.Method, args)
    End Function
    Protected Function validFolderAdd(ParamArray args() As Object) As Object
        Return CallByName(f, "validFolderAdd", CallType.Method, args)
    End Function
    Protected Function validLeadStageName(ParamArray args() As Object) As Object
        Return CallByName(f, "validLeadStageName", CallType.Method, args)
    End Function
    Protected Function validLeadStatusName(ParamArray args() As Object) As Object
        Return CallByName(f, "validLeadStatusName", CallType.Method, args)
    End Function
    Protected Function validLeadOutcome(ParamArray args() As Object) As Object
        Return CallByName(f, "validLeadOutcome", CallType.Method, args)
    End Function
    ''' <summary>
    ''' Forwarders take arguments by position only; a ParamArray call cannot name them.
    ''' </summary>
    Protected Function GetUserRight(ParamArray args() As Object) As Object
        Return CallByName(f, "GetUserRight", CallType.Method, args)
    End Function
    ''' <summary>
    ''' Unlike the forwarders around it, this call is bound at build time and returns a DataTable,
    ''' so a missing or changed f.getFontList is a build error.
    ''' </summary>
    Protected Function getFontList() As DataTable
        Return f.getFontList()
    End Function
    Protected Function getPreference(ByVal companyKey As Long, ByVal setting As String) As Object
        ' Bound at build time to f.GetPreference; the name's different case does not matter in VB,
        ' and the value stays Object.
        Return f.GetPreference(companyKey, setting)
    End Function
    Protected Function validPurchaseOrder(ParamArray args() As Object) As Object
        Return CallByName(f, "validPurchaseOrder", CallType.Method, args)
    End Function
    Protected Function ValidVendorRestrict(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidVendorRestrict", CallType.Method, args)
    End Function
    Protected Function validCurrency(ParamArray args() As Object) As Object
        Return CallByName(f, "validCurrency", CallType.Method, args)
    End Function
    Protected Function ValidMediaEstimate(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidMediaEstimate", CallType.Method, args)
    End Function
    Protected Function validPurchaseOrderLineType(ParamArray args() As Object) As Object
        Return CallByName(f, "validPurchaseOrderLineType", CallType.Method, args)
    End Function
    Protected Function ValidGLAccount(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidGLAccount", CallType.Method, args)
    End Function
    ' The forms below take the calls that leave arguments out (", ,"), which a ParamArray cannot.
    Protected Function ValidProject(ByVal CompanyKey As Long, ByVal ProjectNumber As String, ByVal UserKey As Long,
                                    Optional ByVal ActiveOnly As ProjectActiveStatus = ProjectActiveStatus.ActiveOnly,
                                    Optional ByVal OverrideIfBlank As Long = -1, Optional ByVal AccountingType As Long = 1, Optional ByVal ValidateProjectKey As Long = 0) As Long
        ' The defaults (ActiveOnly, OverrideIfBlank -1, AccountingType 1, ValidateProjectKey 0)
        ' are filled in here and all seven values are passed on, so f.ValidProject's own defaults
        ' play no part in calls through this form.
        Return f.ValidProject(CompanyKey, ProjectNumber, UserKey, ActiveOnly, OverrideIfBlank, AccountingType, ValidateProjectKey)
    End Function
    Protected Function ValidItemRestrict(ByVal CompanyKey As Long, ByVal ItemID As String, Optional ByVal ItemType As ItemType = ItemType.All, Optional ByVal OverrideIfBlank As Long = -1,
                                         Optional ByVal GLCompanyKey As Long = 0, Optional ByVal UserKey As Long = 0, Optional ByVal SearchMode As String = "transactions") As Long
        ' The omitted values arrive as set here (all item types, -1, GL company and user 0, search
        ' mode "transactions"), and all seven are passed on.
        Return f.ValidItemRestrict(CompanyKey, ItemID, ItemType, OverrideIfBlank, GLCompanyKey, UserKey, SearchMode)
    End Function
    Protected Sub LogEvent(ByVal companyKey As Long, ByVal userKey As Long, ByVal Entity As String, ByVal EntityKey As Long, ByVal Action As String,
                           Optional ByVal ProjectKey As Long = 0, Optional ByVal Comments As String = "", Optional ByVal Reference As String = "",
                           Optional ByVal SourceCompanyID As String = "", Optional ByVal CampaignKey As Long = 0)
        ' All ten arguments are passed, so any the caller left out reach f as the 0 or "" given
        ' here.
        f.LogEvent(companyKey, userKey, Entity, EntityKey, Action, ProjectKey, Comments, Reference, SourceCompanyID, CampaignKey)
    End Sub
    Protected Sub logAppHistory(ByVal companyKey As Long, ByVal userKey As Long, ByVal Section As String, ByVal ActionID As String, ByVal ActionKey As Long,
                                ByVal Label As String, Optional ByVal Description As String = "", Optional ByVal Icon As String = "",
                                Optional ByVal CustomHTML As Boolean = False, Optional ByVal io As String = "")
        ' All ten are passed on; CustomHTML is False and the text fields are "" unless given.
        f.logAppHistory(companyKey, userKey, Section, ActionID, ActionKey, Label, Description, Icon, CustomHTML, io)
    End Sub
    ''' <summary>
    ''' updateDM for a list the caller holds as Object (parms("lines")): a DataManager is used as it is,
    ''' anything else is read as the client's ASObject.
    ''' </summary>
    Public Function updateDM(ByVal dm As Object, ByVal tableName As String, ByVal primaryKeyField As String,
                             Optional ByVal insertFunction As DataManager.UpdateMethodCall = Nothing, Optional ByVal updateFunction As DataManager.UpdateMethodCall = Nothing,
                             Optional ByVal deleteFunction As DataManager.DeleteMethodCall = Nothing, Optional sortInserted As Boolean = False) As Array
        ' A DataManager is used as it is; any other value is cast to ASObject, and one that is
        ' neither fails that cast with an InvalidCastException before update runs. Nothing fails
        ' the TypeOf test and reaches the constructor as a null ASObject.
        Dim manager As DataManager = If(TypeOf dm Is DataManager, CType(dm, DataManager), New DataManager(CType(dm, com.TheSilentGroup.Fluorine.ASObject)))
        ' The callbacks that are not given reach update as Nothing, and its array is returned as
        ' it comes back.
        Return manager.update(tableName, primaryKeyField, insertFunction, updateFunction, deleteFunction, sortInserted)
    End Function

    ''' <summary>The user's culture (LCID), as response.setError takes it.</summary>
    Protected ReadOnly Property locale() As Int32
        Get
            ' Returns the handler's culture field as read at each access.
            Return culture
        End Get
    End Property

End Class
