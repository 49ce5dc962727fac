' Admin-only remote handler that copies a company's setup from another site into the current
' company's database. loadCompanies and loadCompanyDetails pass requests to a remote data.aspx
' through callServer and return its decoded JSON. updateServer takes a posted "data" object of
' tables and runs loader groups picked by option flags. The loaders share the tables field and key
' maps that turn source keys into newly inserted keys, so call order matters: field sets come
' before project requests, and security groups before their rights. Progress and error text builds
' up in msbStatus and is returned as "status".
Imports GALTEVIO.MasterPage
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
    Partial Public Class LoadSettingsX
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Holds the posted "data" object. updateServer sets it before any loader runs, and each
        ''' loader reads its named arrays from it, such as "SecurityGroup" and "GroupRight".
        ''' </summary>
        Private tables As ASObject
        Protected mhTasks As New ASObject
        Protected mhProjects As New ASObject
        ''' <summary>
        ''' Key maps from source keys to new keys. Only mhFieldSets is read here, by
        ''' LoadProjectRequests, to turn a source FieldSetKey into the local one.
        ''' </summary>
        Protected mhFieldDefs As New ASObject
        Protected mhFieldSets As New ASObject

        ''' <summary>
        ''' Shared by every loader in one updateServer call. Each loader appends a success or error
        ''' line, and the whole text goes back as data("status").
        ''' </summary>
        Public msbStatus As New Text.StringBuilder
        Private reportGroupKeymap As New ASObject

        Public Function loadModule(ByVal request As ASObject) As ASObject
            ' If initRequest fails, the response it has already set is returned unchanged. Every
            ' public entry point checks admin permission next.
            If initRequest(request, True, False) = False Then Return response
            If permissions.Admin() = False Then Return setResponseAccessDenied()

            Dim ldbSession As New DBSession
            ldbSession.Load("user", Me.userKey, False)
            ' Reads the session row for the current user to find its company key, then returns
            ' that company's name to the caller.
            DirectCast(response, Hashtable)("loggedInCompanyName") = f.GetCompanyName(ldbSession.CompanyKey)

            Return setResponse()
        End Function
        Public Function loadCompanies(ByVal request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then Return response
            If permissions.Admin() = False Then Return setResponseAccessDenied()
            '****************************
            response = callServer(CType(parms("siteURL"), String), "sendCompanies", "")
            Return setResponse()
        End Function
        Public Function loadCompanyDetails(ByVal request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then Return response
            If permissions.Admin() = False Then Return setResponseAccessDenied()
            '****************************
            response = callServer(CType(parms("siteURL"), String), "sendCompanyDetails", "{companyKey:" & parms("companyKey") & "}")
            Return setResponse()
        End Function
        Public Function updateServer(ByVal request As ASObject) As ASObject
            Dim lSerializer As New Converters.WJsonSerializer
            If initRequest(request, True, False) = False Then Return response
            If permissions.Admin() = False Then Return setResponseAccessDenied()
            '****************************
            tables = CType(parms("data"), ASObject)
            ' counter and area are not used by the loaders. They are written back unchanged into
            ' data, next to the status text.
            Dim lnCounter As Integer = CType(parms("counter"), Integer)
            Dim lnArea As Integer = CType(parms("area"), Integer)
            Try
                ' options is keyed by the strings "1" to "6", and a value of 1 turns that group
                ' on. The groups run in the order written here (1, 5, 2, 3, 4, 6), not in key
                ' order.
                If parms("options")("1") = 1 Then  '1
                    LoadSecurity()
                End If
                ' Within this group each LoadFieldDef call comes before the LoadFieldSet for the
                ' same area. LoadFieldSet("RequestDef") comes before LoadProjectRequests, which
                ' looks up field sets in mhFieldSets.
                If parms("options")("5") = 1 Then
                    LoadGLAccounts()
                    InsertPrefAccounts()
                    LoadBillingItems()
                    LoadTimeOptions()
                    LoadServices()
                    LoadServiceRateSheet()
                    LoadExpenseReceiptItems()
                    LoadPurchaseItems()
                    LoadProjectTypes()
                    LoadTaskPriorities()
                    LoadBillingStatusCodes()
                    LoadProjectStatus()
                    LoadTerms()
                    LoadLeadOutCome()
                    LoadLeadStatus()
                    LoadLeadStage()
                    InsertPreferences()
                    LoadCompanyTypes()
                    LoadCalendarTypes()
                    LoadCalendarDefault()
                    LoadCalendarResources()
                    LoadSkills()
                    LoadSalesTaxRates()
                    LoadCheckMethods()
                    LoadWriteOffReasons()
                    LoadInvoiceTemplates()
                    LoadEstimateTemplates()
                    LoadMediaItems()
                    LoadMediaMarkets()
                    LoadFieldDef("Spec")
                    LoadFieldSet("Spec")
                    LoadFieldDef("PO_Header")
                    LoadFieldSet("PO_Header")
                    LoadFieldDef("PO_Detail")
                    LoadFieldSet("PO_Detail")
                    LoadPOTypes()
                    LoadStringCompany()
                    LoadCheckFormats()
                    LoadMediaRevisionReasons()
                    LoadWidgetCompany()
                    LoadFieldDef("RequestDef")
                    LoadFieldSet("RequestDef")
                    LoadProjectRequests()
                End If
                If parms("options")("2") = 1 Then    '2
                    LoadReportGroups()
                    LoadReports()
                    LoadGraphs()
                End If
                If parms("options")("3") = 1 Then    '3
                    LoadLayouts()
                    LoadLayoutReports()
                End If
                ' Projects load first, then task predecessors, then rescheduling, so predecessors
                ' and rescheduling run after projects are in place.
                If parms("options")("4") = 1 Then         '4
                    LoadProjects()
                    LoadTaskPredecessors()
                    RescheduleProjects()
                End If
                If parms("options")("6") = 1 Then
                    LoadFieldDef("General")
                    LoadFieldSet("Company")
                    LoadFieldSet("Contact")
                    LoadFieldSet("Employees")
                    LoadFieldSet("Project")
                    LoadFieldDef("Activity")
                    LoadFieldSet("Activity")
                    LoadFieldDef("Campaign")
                    LoadFieldSet("Campaign")
                    LoadFieldDef("Forms")
                    LoadFieldSet("Forms")
                    LoadFieldDef("Lead")
                    LoadFieldSet("Lead")
                    LoadFieldDef("Retainer")
                    LoadFieldSet("Retainer")
                    LoadFieldDef("Deliverable")
                    LoadFieldSet("Deliverable")
                    LoadFieldSet("DeliverableType")
                End If

            Catch ex As Exception
                ' An exception that escapes a loader skips every later loader, and its message and
                ' stack trace go into the status. LoadProjectRequests and LoadSecurity catch their
                ' own errors, so a failure in them does not stop the loaders after them.
                msbStatus.Append(ex.Message & "</br>" & ex.StackTrace & "</br>")
            End Try

            ' Results go into data, not response. setResponse then builds the reply.
            DirectCast(data, Hashtable)("status") = msbStatus.ToString
            DirectCast(data, Hashtable)("counter") = lnCounter
            DirectCast(data, Hashtable)("area") = lnArea
            Return setResponse()
        End Function
        ''' <summary>
        ''' Posts a fixed set of form fields to the remote site's data.aspx. It decodes the reply
        ''' bytes as UTF-8 and deserializes them as JSON. Network errors from WebClient are not
        ''' caught here, so they reach the calling entry point.
        ''' </summary>
        Private Function callServer(ByVal address As String, ByVal method As String, Optional ByVal params As String = "") As ASObject
            Using latteWebClient As New Net.WebClient
                Dim MainformDelegate As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection
                Dim str As String
                Dim MainformResponeNew() As Byte
                Dim jser As New Converters.WJsonSerializer
                ' An address that contains "localhost" gets "/data.aspx" added directly. Any other
                ' address gets "/platinum/data.aspx".
                If address.IndexOf("localhost") > -1 Then
                    str = address & "/data.aspx"
                Else
                    str = address & "/platinum/data.aspx"
                End If
                ' c carries this class's full name, m the method requested, and params the
                ' JSON-like string. tranID is always "0".
                MainformDelegate.Add("tranID", CType(0, String))
                MainformDelegate.Add("c", "WJAPP.Modules.Admin.LoadSettingsX")
                MainformDelegate.Add("m", method)
                MainformDelegate.Add("a", "00000")
                MainformDelegate.Add("params", params)
                MainformDelegate.Add("app", "internal")

                MainformResponeNew = latteWebClient.UploadValues(str, "POST", MainformDelegate)
                Return jser.DeserializeObject(New Text.UTF8Encoding().GetString(MainformResponeNew))
            End Using
        End Function


        ''' <summary>
        ''' Returns row(Field). A fallback is used only when that lookup throws: "" if bIsString is
        ''' True, otherwise 0 as a Long.
        ''' </summary>
        Public Function GetField(ByVal row As ASObject, ByVal Field As String, ByVal bIsString As Boolean) As Object
            Try
                Return row(Field)
            Catch ex As Exception
                If bIsString = True Then Return ""
                Return CLng(0)
            End Try
        End Function
        ''' <summary>
        ''' Runs in two passes. The first inserts each RequestDef row and records its new identity
        ''' under the source RequestDefKey. The second inserts the RequestDefSpec rows, linked to
        ''' those new keys.
        ''' </summary>
        Protected Sub LoadProjectRequests()
            Dim lData As Array
            Dim lDataRequestFieldSet As Array
            Dim row As ASObject
            Dim lnFieldSet As Int64
            Dim RequestDefKey As Hashtable = New Hashtable
            Dim lrKeyMap As Int64

            lData = CType(tables("RequestDef"), Array)
            lDataRequestFieldSet = CType(tables("RequestDefSpec"), Array)
            Try

                For Each row In lData
                    ' Turns the source field set key into the local key through mhFieldSets.
                    lnFieldSet = mhFieldSets(CType(row("FieldSetKey"), Int64))
                    ' Clears the previous row's parameters, because the shared command object d is
                    ' reused for every insert.
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, Me.companyKey, 0, 0)
                    d.AddParameter("@UserKey", SqlDbType.Int, 16, Me.userKey, 0, 0)
                    d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(row("RequestName")), 0, 0)
                    d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lnFieldSet), 0, 0)
                    d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(row("RequestPrefix")), 0, 0)
                    d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(row("Description")), 0, 0)
                    d.AddParameter("@ProjectDescription", SqlDbType.Text, Integer.MaxValue, u.DBValue(row("ProjectDescription")), 0, 0)
                    d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(row("NextRequestNum")), 0, 0)
                    d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(row("DisplayProjectFields")), 0, 0)
                    d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(row("DisplayClientProjNbr")), 0, 0)
                    d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(row("RequireProjectName")), 0, 0)
                    d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(row("RequireProjectDescription")), 0, 0)
                    d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(row("RequesterToProjectTeam")), 0, 0)
                    d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(row("SendConfirmation")), 0, 0)
                    d.AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(row("ConfirmationMessage")), 0, 0)
                    d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(row("Active")), 0, 0)
                    d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(row("UseDefaultNameAndEmail")), 0, 0)
                    d.AddParameter("@MinDays", u.DBValue(row("MinDays")), 0, 0)
                    d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(row("DisplayCampaign")), 0, 0)
                    d.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, u.DBValue(row("PrintSpecOnSeparatePages")), 0, 0)
                    d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, u.DBValue(row("TemplateProjectNumber")), 0, 0)
                    d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(row("RejectEmailSubject")), 0, 0)
                    d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(row("ApproveEmailSubject")), 0, 0)
                    d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(row("SendForApprovalEmailSubject")), 0, 0)

                    ' The identity output is read only after ExecNonQuery. It is stored under the
                    ' source key, so that the second pass can translate it.
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptRequestDefInsert")
                    RequestDefKey(row("RequestDefKey")) = d.GetIdentity("@oIdentity")

                Next row
                For Each row In lDataRequestFieldSet
                    lnFieldSet = mhFieldSets(CType(row("FieldSetKey"), Int64))
                    ' A spec row whose source RequestDefKey is not in the map gets Nothing from
                    ' the Hashtable, which becomes 0 in the Int64.
                    lrKeyMap = RequestDefKey(CType(row("RequestDefKey"), Long))
                    d.RemoveParameters(False)
                    d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(lrKeyMap), 0, 0)
                    d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lnFieldSet), 0, 0)
                    d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(row("Subject")), 0, 0)
                    d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(row("Description")), 0, 0)
                    d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                    d.ExecNonQuery("sptRequestDefSpecInsert")

                Next row
                ' Appended only when both passes finish. The first exception ends both loops, and
                ' the rows after it are not inserted.
                msbStatus.Append("<br />Loaded Project Requests")
            Catch ex As Exception
                msbStatus.Append("<br />Project Request Error: " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Inserts each SecurityGroup row and maps its source key to the key returned by
        ''' InsertSecurityGroup. It then inserts each GroupRight row under the mapped group key.
        ''' </summary>
        Protected Sub LoadSecurity()
            Dim lnSecurityGroup As Int64
            Dim GroupKeyList As New ASObject
            Dim rKeyMap As Int64
            Dim row As ASObject
            Dim lData As Array = CType(tables("SecurityGroup"), Array)
            Dim lDataRights As Array = CType(tables("GroupRight"), Array)
            Dim row2 As ASObject

            Try
                For Each row In lData
                    ' A null source key becomes 0, so every group with a null key shares map slot
                    ' 0, and a later group overwrites an earlier one.
                    lnSecurityGroup = u.OverrideNull(row("SecurityGroupKey"), 0L)
                    ' Defaults for missing values are "unknown" for the name and "" for the
                    ' desktop. ChangeLayout, ChangeDesktop and ChangeWindow each default to 1.
                    ' GroupName goes through GetField, so a lookup that throws also falls back to
                    ' "unknown".
                    rKeyMap = InsertSecurityGroup(u.OverrideNull(GetField(row, "GroupName", True), "unknown"), u.OverrideNull(row("StandardDesktop"), ""), u.OverrideNull(row("ChangeLayout"), CType(1, Long)), u.OverrideNull(row("ChangeDesktop"), CType(1, Long)), u.OverrideNull(row("ChangeWindow"), CType(1, Long)))
                    GroupKeyList(lnSecurityGroup) = rKeyMap
                Next row
                For Each row2 In lDataRights
                    ' The right is filed under the new group key found through GroupKeyList, and a
                    ' null RightID becomes 0. This pass depends on the group loop above having
                    ' filled the map.
                    Call InsertRights(CType(GroupKeyList(row2("SecurityGroupKey")), Int64), u.OverrideNull(row2("RightID"), CType(0, Long)))
                Next row2
                msbStatus.Append("<br>Loaded Security")
            Catch ex As Exception
                ' Any error stops both loops. The rights and groups after the failing row are not
                ' inserted.
                msbStatus.Append("<br>Security Error: " & ex.Message)
            End Try
        End Sub

    End Class
End Namespace
