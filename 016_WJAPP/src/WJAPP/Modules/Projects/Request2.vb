' Serves the remote calls behind project requests. It loads a request with its approval steps,
' lists and copies requests, updates, cancels and deletes them, and keeps each step's approver and
' notify-user assignments in step with lists sent by the client. Every public handler except the
' shared getSubject and the plain getActiveUserFlag helper calls initRequest first and returns
' response untouched when it fails. Most handlers then check rights with hasRight and check the
' single record with checkAccess on "tRequest". The inherited parms, data, response and d are
' shared by every step of a call, so each stored-procedure call is preceded by d.RemoveParameters.
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects

''' <summary>
''' Its public functions take and return ASObject values and rely on the base class for request
''' setup, rights checks and response packaging.
''' </summary>
Public Class Request2
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds the full screen payload for one request: an Administrator flag, the request row, its
    ''' approval steps with nested approver and notify lists converted to local time, and, when the
    ''' request row exists, division and product lookups for its client.
    ''' </summary>
    Public Function loadRequestModule(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        ' Or evaluates both rights; access is denied only when the user holds neither of them.
        If (hasRight("pr_viewrequests") Or hasRight("client_prview")) = False Then
            Return setResponseAccessDenied()
        End If
        Dim administrator As Integer = 0
        Dim rightsList As String = "pr_editrequests,pr_viewrequests,pr_deleterequests,pr_editapproval,client_prview,client_prdelete,client_predit,client_pradd,client_editprojectspecs,prjeditspecs,adminCreateProject"
        Dim styles As String = "ProjectNumStyle"
        ' Package setup and WebDAV initialisation run only when loaded("loaded") is False, so
        ' repeat loads skip them.
        If MyBase.loaded("loaded") = False Then
            packageSetup(data, "", rightsList, "", "", "")
            WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If
        Dim rightsItem As New Rights(userKey, companyKey)
        rightsItem.loadPreferences(companyKey)
        ' The client receives the admin state as the integer 1 or 0 rather than a Boolean.
        If rightsItem.Admin Then
            administrator = 1
        End If
        data.Add("Administrator", administrator)
        Dim requestKey As Long = u.OverrideBlank(parms("RequestKey"), 0)
        ' The right checks above are general; this one is for the specific request, and it runs
        ' before any data is read.
        If checkAccess("tRequest", requestKey) = False Then
            Return setResponseAccessDenied()
        End If
        ' The four result sets of sptRequestGetApproval are read by position: 0 is the request, 1
        ' is steps, 2 is step approvers and 3 is notify users. Changing the procedure's output
        ' order would misplace them.
        Dim ds As DataSet = getData(requestKey)
        data("request") = u.getASObjectFromDataRow(ds.Tables(0))
        Dim dvSteps As DataView = ds.Tables(1).DefaultView
        Dim dvStepsUsers As DataView = ds.Tables(2).DefaultView
        Dim dvNotifyUsers As DataView = ds.Tables(3).DefaultView
        Dim arrStepsUsersList As New ArrayList
        Dim appStepKey As Integer = 0
        ' Loops over the underlying table rather than the view, so no filter limits the steps
        ' themselves.
        For Each strRow As DataRow In dvSteps.Table.Rows
            appStepKey = strRow("ApprovalStepKey")
            ' The same two views are re-filtered for each step; for step key 42 both get
            ' "ApprovalStepKey = 42" and expose only that step's rows.
            dvStepsUsers.RowFilter = "ApprovalStepKey = " & appStepKey.ToString
            dvNotifyUsers.RowFilter = "ApprovalStepKey = " & appStepKey.ToString
            ' A missing step time zone is filled from the session's timeZoneIndex before the
            ' DueDate conversion below reads it, so this line must stay ahead of that conversion.
            strRow("TimeZoneIndex") = u.OverrideNull(strRow("TimeZoneIndex"), timeZoneIndex)
            If IsDate(u.OverrideNull(strRow("DueDate"))) Then
                strRow("DueDate") = u.ToLocalTime(strRow("DueDate"), strRow("TimeZoneIndex"))
            End If
            ' Edits through DataRowView write back into table 2. Approver dates use the session
            ' timeZoneIndex, not the step's own zone.
            For Each strSuRow As DataRowView In dvStepsUsers
                If u.OverrideBlank(strSuRow("DueDate")).Length > 0 Then
                    ' OriginalDueDate and DueDate receive the same converted value, giving the
                    ' client a copy to compare against after the user edits DueDate.
                    strSuRow("OriginalDueDate") = u.ToLocalTime(strSuRow("DueDate"), timeZoneIndex)
                    strSuRow("DueDate") = u.ToLocalTime(strSuRow("DueDate"), timeZoneIndex)
                End If
                If u.OverrideBlank(strSuRow("NextReminder")).Length > 0 Then
                    strSuRow("OriginalNextReminder") = u.ToLocalTime(strSuRow("NextReminder"), timeZoneIndex)
                    strSuRow("NextReminder") = u.ToLocalTime(strSuRow("NextReminder"), timeZoneIndex)
                End If
            Next
            Dim stepItem As New ASObject
            stepItem = getASObjectFromDataRow(strRow)
            ' ToTable copies the currently filtered rows, so each step keeps its own lists after
            ' the next iteration changes the filters.
            stepItem.Add("ApprovalUsers", getArrayFromDataTable(dvStepsUsers.ToTable))
            stepItem.Add("NotifyUsers", getArrayFromDataTable(dvNotifyUsers.ToTable))
            arrStepsUsersList.Add(stepItem)
        Next
        ' Steps reach the client in the row order of result set 1.
        data.Add("steps", arrStepsUsersList.ToArray)

        If data("request") IsNot Nothing Then
            ' The division and product lookups use the request's own ClientKey, so they are filled
            ' only when a request row came back.
            Dim clientKey As Long = u.OverrideBlank(data("request")("ClientKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@ClientKey", clientKey)
            ' DBNull is passed as the division key, and "All" is passed as the last
            ' packageLookupList argument, as in getClientDivisionList.
            d.AddParameter("@ClientDivisionKey", DBNull.Value)
            Dim dt As DataTable = d.ExecuteDataTable("sptClientDivisionGetActiveList")
            Dim arrDivision As Array = Framework.LookupUtils.packageLookupList(dt, "DivisionName", "ClientDivisionKey", "",,,,,, "All")
            data.Add("division", arrDivision)

            ' The product list is narrowed by the request's stored division, using the same calls
            ' as getClientProductList.
            Dim clientDivisionKey As Long = u.OverrideBlank(data("request")("ClientDivisionKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@ClientKey", clientKey)
            d.AddParameter("@ClientDivisionKey", clientDivisionKey)
            dt = d.ExecuteDataTable("sptClientProductGetDivisonList")
            Dim arrProduct As Array = Framework.LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", "",,,,,, "All")
            data.Add("product", arrProduct)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Shared by loadRequestModule and copyRequest, which both read the returned tables by
    ''' position.
    ''' </summary>
    Private Function getData(requestKey As Long) As DataSet
        d.RemoveParameters()
        d.AddParameter("@RequestKey", requestKey)
        Return d.ExecuteDataset("sptRequestGetApproval")
    End Function

    ''' <summary>
    ''' Returns True only when the step row exists, its Entity is exactly "ProjectRequest", and
    ''' checkAccess passes for its EntityKey. AndAlso stops at the first failure, so checkAccess
    ''' never runs on a missing row. updateApprovers, updateStep and deleteStep use it to tie a step
    ''' key to a request the user may reach.
    ''' </summary>
    Private Function stepInAccessibleRequest(approvalStepKey As Object) As Boolean
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(approvalStepKey))
        Dim stepRow As DataRow = d.ExecuteDataRow("sptApprovalStepGet")
        Return stepRow IsNot Nothing AndAlso u.OverrideNull(stepRow("Entity"), "") = "ProjectRequest" AndAlso checkAccess("tRequest", u.OverrideNull(stepRow("EntityKey"), 0))
    End Function

    ''' <summary>
    ''' copyRequest reads the first row of this table for RequestPrefix and NextRequestNum.
    ''' </summary>
    Private Function GetRequestDefInfo(requestDefKey As Long) As DataTable
        d.RemoveParameters()
        d.AddParameter("@RequestDefKey", requestDefKey)
        Return d.ExecuteDataTable("sptRequestDefGet")
    End Function

    ''' <summary>
    ''' Lists requests for the session company, with Status and RequestDefKey fixed at 0 and the
    ''' client key taken from parms("companyKey"). Rows go out under "projectRequests".
    ''' </summary>
    Public Function getRequestList(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If (hasRight("pr_viewrequests") Or hasRight("client_prview")) = False Then
            Return setResponseAccessDenied()
        End If
        Dim clientKey As Long = u.OverrideBlank(parms("companyKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Status", 0L)
        d.AddParameter("@ClientKey", clientKey)
        d.AddParameter("@RequestDefKey", 0L)
        addTable(d.ExecuteDataTable("sptRequestGetList"), "projectRequests")
        Return setResponse()
    End Function

    ''' <summary>
    ''' With a RequestKey of 0 or less, no query runs and an empty projectRequest is returned.
    ''' Otherwise the custom-field set is attached under "CF" only when the request has a
    ''' CustomFieldKey above 0.
    ''' </summary>
    Public Function getRequestCFInfo(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        Dim requestKey As Long = u.OverrideBlank(parms("RequestKey"), 0)
        If checkAccess("tRequest", requestKey) = False Then
            Return setResponseAccessDenied()
        End If
        Dim projRequest As New ASObject
        Dim fieldManager As New CFManager
        If requestKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@RequestKey", SqlDbType.Int, 16, requestKey)
            projRequest = d.ExecuteASObject("sptRequestGetApproval")
            If d.Populated Then
                Dim CFKey As Long = u.OverrideNull(projRequest("CustomFieldKey"), 0)
                If CFKey > 0 Then
                    ' Field set key 0 is passed here, whereas getList passes each spec row's
                    ' FieldSetKey.
                    Dim cf As ASObject = fieldManager.loadCF(0, CFKey, False, userKey)
                    projRequest("CF") = cf
                End If
            End If
        End If
        data.Add("projectRequest", projRequest)
        Return setResponse()

    End Function
    ''' <summary>
    ''' Returns spec sheets for one entity, each with its custom fields loaded. Only the entity
    ''' "ProjectRequest" is accepted, and OrElse denies any other entity before checkAccess runs.
    ''' </summary>
    Public Function getList(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        Dim entity As String = u.OverrideBlank(parms("entity"), "")
        Dim entityKey As Long = u.OverrideBlank(parms("entityKey"), 0)
        If entity <> "ProjectRequest" OrElse checkAccess("tRequest", entityKey) = False Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters()
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        Dim dt As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")
        Dim fieldManager As New CFManager
        Dim item As ASObject
        Dim specs As New ArrayList

        For Each row As DataRow In dt.Rows
            item = New ASObject
            item = u.getASObjectFromDataRow(row)
            ' Called DB then did ExecuteASObject that tries to close connection so loadCF couldn't use connection
            item("CF") = fieldManager.loadCF(row("FieldSetKey"), u.OverrideNull(row("CustomFieldKey"), 0), False, userKey)
            specs.Add(item)
        Next
        data("specs") = specs.ToArray
        ' Ends with setEndTime and returns response directly, as getClientDivisionList and
        ' getClientProductList also do, instead of calling setResponse.
        setEndTime()
        Return response
    End Function

    Public Function getEmails(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        ' With no "type" in parms the fallback 1 is used, stored in a String.
        Dim emailType As String = u.OverrideBlank(parms("type"), 1)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Type", emailType)
        addTable(d.ExecuteDataTable("sptUserGetListByType"), "emails")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds an email subject from a review round. Being Shared, it has no instance d and creates
    ''' its own DAL. When sptReviewRoundGet returns no row, the result is "". An action not listed
    ''' below, such as "send", leaves the prefix empty.
    ''' </summary>
    Public Shared Function getSubject(reviewRoundKey As Long, action As String, approval As GALTEVIO.Framework.Common.ApprovalProcessV2) As String
        Dim subject As String = ""
        Dim action_string As String = ""
        Dim status_string As String = ""
        Dim item As DataRow
        Dim dal2 As New DAL
        dal2.RemoveParameters()
        dal2.AddParameter("@ReviewRoundKey", reviewRoundKey)
        item = dal2.ExecuteDataRow("sptReviewRoundGet")
        If dal2.Populated Then
            Select Case action
                Case "approve"
                    action_string = "APPROVED: "
                    status_string = " was "
                Case "complete"
                    action_string = "COMPLETE: "
                    status_string = " was "
                Case "reject"
                    action_string = "CHANGES NEEDED: "
                    status_string = " was "
                Case "cancel"
                    action_string = "CANCELLED: "
                    status_string = " was "
                Case "newStep"
                    action_string = "STEP COMPLETED: "
                    status_string = " had a "
                Case "comment"
                    action_string = "COMMENT ADDED: "
                    status_string = " had a "
            End Select

            ' Example: action "approve", DeliverableName "Logo", ProjectNumber "P-100",
            ' ProjectName "Spring" gives "APPROVED: Round on Logo for project P-100 - Spring".
            subject = action_string & "Round on " & item("DeliverableName") & " for project " & item("ProjectNumber") & " - " & item("ProjectName")

        End If
        Return subject
    End Function

    ''' <summary>
    ''' Members take the default values 0 (All) through 6 (TimeAndExpense), so reordering them
    ''' changes any stored or compared number.
    ''' </summary>
    Enum ProjectActiveStatus
        All
        ActiveOnly
        NotClosed
        Time
        Expense
        Template
        TimeAndExpense
    End Enum

    ''' <summary>
    ''' Maps 1 to 1 and every other value, such as 0, 2 or -1, to 0. updateStep uses it to build the
    ''' routing flag for default step users.
    ''' </summary>
    Public Function getActiveUserFlag(value As Integer) As Integer
        Select Case value
            Case 0
                Return 0
            Case 1
                Return 1
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Passes the same request to Framework.Desktop.loadTimeZones, takes the rows at
    ''' data/TimeZones/rows from its response, and repackages them as a lookup keyed by "index" with
    ''' "standardName" as the text.
    ''' </summary>
    Public Function loadTimeZones(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim adm As New Framework.Desktop
        Dim resp As ASObject = adm.loadTimeZones(request)
        Dim arrTimeZones As Array = resp("data")("TimeZones")("rows")
        data("TimeZones") = Framework.LookupUtils.packageLookupList(arrTimeZones, "standardName", "index")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the active divisions for parms("ClientKey") with an "All" entry, using the same
    ''' procedure and arguments as loadRequestModule.
    ''' </summary>
    Public Function getClientDivisionList(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim clientKey As Long = u.OverrideBlank(parms("ClientKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@ClientKey", clientKey)
        d.AddParameter("@ClientDivisionKey", DBNull.Value)
        Dim dt As DataTable = d.ExecuteDataTable("sptClientDivisionGetActiveList")
        Dim arrDivision As Array = Framework.LookupUtils.packageLookupList(dt, "DivisionName", "ClientDivisionKey", "",,,,,, "All")
        data.Add("division", arrDivision)
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Returns products for a client and division with an "All" entry. A missing ClientDivisionKey
    ''' is passed with 0 as its fallback.
    ''' </summary>
    Public Function getClientProductList(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim clientKey As Long = u.OverrideBlank(parms("ClientKey"), 0)
        Dim clientDivisionKey As Long = u.OverrideBlank(parms("ClientDivisionKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@ClientKey", clientKey)
        d.AddParameter("@ClientDivisionKey", clientDivisionKey)
        dt = d.ExecuteDataTable("sptClientProductGetDivisonList")
        Dim arrProduct As Array = Framework.LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", "",,,,,, "All")
        data.Add("product", arrProduct)
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Saves the edited fields from parms("projectRequest") for one request, after an edit right
    ''' and record access are both confirmed.
    ''' </summary>
    Public Function updateRequest(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If (hasRight("pr_editrequests") Or hasRight("client_predit")) = False Then
            Return setResponseAccessDenied()
        End If
        Dim requestKey As Long = u.OverrideBlank(parms("RequestKey"), 0)
        If checkAccess("tRequest", requestKey) = False Then
            Return setResponseAccessDenied()
        End If
        Dim req As ASObject = parms("projectRequest")
        d.RemoveParameters()
        d.AddParameter("@RequestKey", requestKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ClientKey", u.OverrideBlank(req("ClientKey"), 0))
        d.AddParameter("@RequestedBy", u.OverrideBlank(req("RequestedBy"), ""))
        d.AddParameter("@NotifyEmail", u.OverrideBlank(req("NotifyEmail"), ""))
        ' Blank dates go through u.DBValue with "" as input, as DueDate does below.
        d.AddParameter("@DateCompleted", u.DBValue(u.OverrideBlank(req("DateCompleted"), "")))
        d.AddParameter("@Subject", u.OverrideBlank(req("Subject"), ""))
        d.AddParameter("@ClientProjectNumber", u.OverrideBlank(req("ClientProjectNumber"), ""))
        d.AddParameter("@DueDate", u.DBValue(u.OverrideBlank(req("DueDate"), "")))

        d.AddParameter("@ProjectDescription", u.OverrideBlank(req("ProjectDescription"), ""))
        d.AddParameter("@CampaignID", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(req("CampaignID"))))

        d.ExecNonQuery("sptRequestUpdate")
        ' Only a return of -1 records an error, as ErrorAdd(-2). Other negative values still reach
        ' setResponse with no error added.
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
                u.ErrorAdd(-2)
            End If
        End If


        Return setResponse()
    End Function
    ''' <summary>
    ''' Marks a request cancelled by calling sptRequestUpdateStatus with Status 1 and Cancelled 1.
    ''' Either of the view rights is enough.
    ''' </summary>
    Public Function cancelRequest(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If (hasRight("pr_viewrequests") Or hasRight("client_prview")) = False Then
            Return setResponseAccessDenied()
        End If
        Dim requestKey As Long = u.OverrideBlank(parms("requestKey"), 0)
        If checkAccess("tRequest", requestKey) = False Then
            Return setResponseAccessDenied()
        End If
        Dim requestRow As DataRow = f.GetProjectRequestRow(requestKey)
        ' requestName joins RequestID and a non-empty Subject with an underscore; RequestID "R-12"
        ' and Subject "Logo" give "R-12_Logo".
        Dim requestName As String = u.OverrideNull(requestRow("RequestID"), "")

        If u.OverrideNull(requestRow("Subject"), "") <> "" Then
            requestName = requestName & "_" & u.OverrideNull(requestRow("Subject"))
        End If
        d.RemoveParameters()
        d.AddParameter("@RequestKey", requestKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Status", 1L)
        d.AddParameter("@Cancelled", 1L)
        d.ExecNonQuery("sptRequestUpdateStatus")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Duplicates a request, its custom fields and its spec sheets inside one transaction, and
    ''' returns the new key under "key". If the insert fails, "key" still holds the source request's
    ''' key.
    ''' </summary>
    Public Function copyRequest(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If (hasRight("pr_viewrequests") Or hasRight("client_prview")) = False Then
            Return setResponseAccessDenied()
        End If
        Dim requestKey As Long = u.OverrideBlank(parms("requestKey"), 0)
        If checkAccess("tRequest", requestKey) = False Then
            Return setResponseAccessDenied()
        End If
        Dim row As DataRow
        Dim specSheetEntityKey As Long = requestKey
        Dim fieldManager As New CFManager
        Dim userRights As New Rights(userKey, companyKey)
        userRights.loadPreferences(companyKey)
        ' The connection is kept open for the whole transaction and reopened for automatic closing
        ' only after commit or rollback.
        d.AutoCloseConnection = False
        d.BeginTransaction()
        Try
            Dim ds As DataSet = getData(requestKey)
            ' A missing request or definition row throws here; the Catch turns that into a row
            ' error, which leads to rollback.
            row = ds.Tables(0).Rows(0)
            Dim rDefInfo As DataRow = GetRequestDefInfo(row("RequestDefKey")).Rows(0)
            Dim CFKey As Long = u.OverrideNull(row("CustomFieldKey"), 0)
            ' coming from the parent record but could be set to nothing so dont loop below
            If CFKey > 0 Then
                ' Giving the field manager this same d makes the custom-field copy run inside the
                ' open transaction.
                fieldManager.DAL = d
                CFKey = fieldManager.Copy(CFKey, userKey)
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ClientKey", u.DBValue(row("ClientKey")))
            d.AddParameter("@RequestDefKey", u.DBValue(row("RequestDefKey")))
            d.AddParameter("@CustomFieldKey", CFKey)
            d.AddParameter("@Prefix", u.OverrideNull(rDefInfo("RequestPrefix")))
            ' The new request number is the definition's NextRequestNum plus 1; a stored 57 is
            ' sent as 58.
            d.AddParameter("@NextNumber", u.OverrideNull(rDefInfo("NextRequestNum"), 0) + 1)
            d.AddParameter("@EnteredByKey", userKey)
            d.AddParameter("@RequestedBy", u.DBValue(row("RequestedBy")))
            d.AddParameter("@NotifyEmail", u.DBValue(row("NotifyEmail")))
            ' DateAdded is today's date as a short date string, not the source request's date.
            d.AddParameter("@DateAdded", Now.ToShortDateString)
            d.AddParameter("@Subject", u.DBValue(row("Subject")))
            d.AddParameter("@ClientProjectNumber", u.DBValue(row("ClientProjectNumber")))
            d.AddParameter("@DueDate", u.DBDateValue(u.OverrideBlank(row("DueDate"))))
            d.AddParameter("@ProjectDescription", u.DBValue(row("ProjectDescription")))
            d.AddParameter("@CampaignID", u.DBValue(row("CampaignID")))
            d.AddParameter("@Copied", 1L)
            d.AddParameter("@ClientDivisionKey", u.DBValue(row("ClientDivisionKey")))
            d.AddParameter("@ClientProductKey", u.DBValue(row("ClientProductKey")))

            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptRequestInsert")
            ' A return of -1 reports an invalid request type; any other negative value reports a
            ' general copy problem. Either one blocks the spec copy and forces rollback.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("The Project Request Type was Not valid", "row")
                    Case Else
                        appendError("There was a problem copying this request", "row")
                End Select
            Else
                ' requestKey now holds the new request, while specSheetEntityKey still holds the
                ' source key used to read the specs below.
                requestKey = d.GetIdentity("@oIdentity")
            End If

            ' Copy Specs
            If errorsExist = False Then
                d.RemoveParameters()
                d.AddParameter("@Entity", "ProjectRequest")
                d.AddParameter("@EntityKey", specSheetEntityKey)
                dt = d.ExecuteDataTable("sptSpecSheetGetList")
                ' The loop reuses row, which is safe only because the parent row is no longer
                ' needed at this point.
                For Each row In dt.Rows
                    ' Each spec's custom-field set is copied on its own, so the new request shares
                    ' no field data with the source.
                    CFKey = u.OverrideNull(row("CustomFieldKey"), 0)
                    ' coming from the parent record but could be set to nothing so dont loop below
                    If CFKey > 0 Then
                        fieldManager.DAL = d
                        CFKey = fieldManager.Copy(CFKey, userKey)
                    End If
                    d.RemoveParameters()
                    d.AddParameter("@Entity", "ProjectRequest")
                    d.AddParameter("@EntityKey", requestKey)
                    d.AddParameter("@FieldSetKey", u.DBValue(row("FieldSetKey")))
                    d.AddParameter("@CustomFieldKey", u.DBValue(CFKey))
                    d.AddParameter("@Subject", u.DBValue(row("Subject")))
                    d.AddParameter("@Description", u.DBValue(row("Description")))
                    d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                    d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                    d.ExecNonQuery("sptSpecSheetInsert")

                    ' The first failed spec insert stops the loop; the recorded error then causes
                    ' the whole copy to roll back.
                    If d.ReturnValue < 0 Then
                        appendError("There was a problem copying the Specifications On this request", "row")
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try
        ' Commit happens only when no error was appended, whether from return codes or from the
        ' Catch.
        If Not errorsExist Then
            d.CommitTransaction()
        Else
            d.RollbackTransaction()
        End If
        d.AutoCloseConnection = True
        response.Add("key", requestKey)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Makes a step's approvers match parms("Users"): stored approvers missing from the list are
    ''' deleted and listed users not yet stored are inserted. For stored {5,7} and incoming {7,9},
    ''' user 5 is deleted, 9 is inserted, and 7 is left as it is, so its DisplayOrder is not
    ''' changed.
    ''' </summary>
    Public Function updateApprovers(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If hasRight("pr_editapproval") = False Then
            Return setResponseAccessDenied()
        End If
        Dim usersList As Array = parms("Users")
        Dim usersStepsList As New ArrayList
        Dim query As String = ""
        Dim querySend As Boolean = False
        Dim args As New ASObject
        args = parms("Data")
        ' Data("ApprovalStepKey") must belong to a request the user can reach before anything is
        ' changed.
        If stepInAccessibleRequest(args("ApprovalStepKey")) = False Then
            Return setResponseAccessDenied()
        End If
        For Each row In usersList
            ' Keys are stored as Long so that Contains, which compares with Equals, matches the
            ' CLng values taken from the stored rows below.
            usersStepsList.Add(CLng(row("AssignedUserKey")))
        Next
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
        Dim dv As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")
        If dv IsNot Nothing Then
            For Each thisRow As DataRow In dv.Table.Rows
                If Not usersStepsList.Contains(CLng(thisRow("AssignedUserKey"))) Then
                    query = "Delete tApprovalStepUser Where ApprovalStepKey = " & u.SQLKey(args("ApprovalStepKey")) & " And AssignedUserKey = " & thisRow("AssignedUserKey")
                    d.ExecNonQuery(CommandType.Text, query)
                    querySend = True
                End If
            Next
        End If
        ' With no view returned, every listed user is inserted.
        If dv Is Nothing Then
            For Each row In usersList
                Dim activeUserCheck As Boolean = False
                ' A user becomes the active user only when routing is enabled and the user's
                ' DisplayOrder is 1; And evaluates both sides.
                If u.OverrideBlank(args("EnableRouting")) = 1 And row("DisplayOrder") = 1 Then
                    activeUserCheck = True
                Else
                    activeUserCheck = False
                End If
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
                d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(row("AssignedUserKey")))
                d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.DBValue(row("DisplayOrder")))
                d.AddParameter("@ActiveUser", SqlDbType.Int, 16, u.DBBool(activeUserCheck))
                d.ExecNonQuery("sptApprovalStepUserInsert")
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError(-4)
                    End If
                End If
            Next

        Else
            For Each row In usersList
                Dim activeUserCheck As Boolean = False
                If u.OverrideBlank(args("EnableRouting")) = 1 And row("DisplayOrder") = 1 Then
                    activeUserCheck = True
                Else
                    activeUserCheck = False
                End If
                ' The filter narrows the stored approvers to this user, so a count of 0 means the
                ' user is not assigned yet.
                dv.RowFilter = "AssignedUserKey = " & row("AssignedUserKey")
                If dv.Count = 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
                    d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(row("AssignedUserKey")))
                    d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.DBValue(row("DisplayOrder")))
                    d.AddParameter("@ActiveUser", SqlDbType.Int, 16, u.DBBool(activeUserCheck))
                    d.ExecNonQuery("sptApprovalStepUserInsert")
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            appendError(-4)
                        End If
                    End If
                End If
            Next
        End If

        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
        ' Runs after every insert and delete so it sees the final set of approvers.
        d.ExecNonQuery("sptApprovalStepUpdateStatusNames")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Inserts a new step when ApprovalStepKey is below 1, otherwise updates it. It then matches
    ''' the step's notify users to parms("NotifyUsers") the same way updateApprovers handles
    ''' approvers. The request in Data("EntityKey") is always access-checked, and an existing step
    ''' is also checked with stepInAccessibleRequest.
    ''' </summary>
    Public Function updateStep(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If hasRight("pr_editapproval") = False Then
            Return setResponseAccessDenied()
        End If
        Dim usersList As Array = parms("NotifyUsers")
        Dim usersStepsList As New ArrayList
        Dim query As String = ""
        Dim querySend As Boolean = False
        Dim args As New ASObject
        args = parms("Data")
        Dim stepEntityKey As Long = u.OverrideBlank(args("EntityKey"), 0)
        If checkAccess("tRequest", stepEntityKey) = False Then
            Return setResponseAccessDenied()
        End If
        If args("ApprovalStepKey") >= 1 AndAlso stepInAccessibleRequest(args("ApprovalStepKey")) = False Then
            Return setResponseAccessDenied()
        End If
        For Each row In usersList
            usersStepsList.Add(CLng(row("AssignedUserKey")))
        Next
        If args("ApprovalStepKey") < 1 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey))
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, "ProjectRequest")
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(args("EntityKey"), 0))
            d.AddParameter("@Subject", u.OverrideBlank(args("Subject")))
            ' New steps always start with Action 0; only the update branch takes Action from the
            ' client.
            d.AddParameter("@Action", SqlDbType.SmallInt, 16, 0)
            d.AddParameter("@Instructions", u.OverrideBlank(args("Instructions")))
            d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.OverrideBlank(args("EnableRouting"), 0))
            d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.OverrideBlank(args("AllApprove"), 0))
            d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.OverrideBlank(args("DaysToApprove"), 0))
            d.AddParameter("@Internal", SqlDbType.Int, 16, u.OverrideBlank(args("Internal"), 0))
            d.AddParameter("@Pause", SqlDbType.TinyInt, 16, u.OverrideBlank(args("Pause"), 0))
            d.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, u.OverrideBlank(args("LoginRequired"), 0))
            d.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, u.OverrideBlank(args("SendReminder"), 0))
            d.AddParameter("@DueDate", SqlDbType.DateTime, u.DBValue(args("DueDate")))
            d.AddParameter("@ReminderType", SqlDbType.TinyInt, u.OverrideBlank(args("ReminderType"), 0))
            d.AddParameter("@ReminderInterval", SqlDbType.Int, u.OverrideBlank(args("ReminderInterval"), 0))
            d.AddParameter("@TimeZoneIndex", SqlDbType.Int, u.OverrideBlank(args("TimeZoneIndex"), 0))
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptApprovalStepInsert")
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    appendError(-1)
                End If
            End If
            ' The new identity is written back into args so the notify-user sync below targets the
            ' step just created.
            args("ApprovalStepKey") = u.OverrideBlank(d.GetParameterValue("@oIdentity"), 0)
            ' Default users are added only for a new step with an empty notify list.
            If usersList.Length = 0 Then
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, args("ApprovalStepKey"))
                d.AddParameter("@Internal", SqlDbType.TinyInt, 0)
                ' getActiveUserFlag sends 1 only when EnableRouting is 1, and 0 for any other
                ' value.
                d.AddParameter("@EnableRouting", SqlDbType.Int, 16, getActiveUserFlag(u.OverrideBlank(args("EnableRouting"))))
                d.ExecNonQuery("sptApprovalStepUserDefaultsInsert")
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError(-2)
                    End If
                End If
            End If
        Else
            d.RemoveParameters()
            d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey))
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, "ProjectRequest")
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(args("EntityKey"), 0))
            d.AddParameter("@Subject", u.OverrideBlank(args("Subject")))
            d.AddParameter("@Action", SqlDbType.SmallInt, 16, u.OverrideBlank(args("Action"), 0))
            d.AddParameter("@Instructions", u.OverrideBlank(args("Instructions")))
            d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.OverrideBlank(args("EnableRouting"), 0))
            d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.OverrideBlank(args("AllApprove"), 0))
            d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.OverrideBlank(args("DaysToApprove"), 0))
            d.AddParameter("@Internal", SqlDbType.Int, 16, u.OverrideBlank(args("Internal"), 0))
            d.AddParameter("@Pause", SqlDbType.TinyInt, 16, u.OverrideBlank(args("Pause"), 0))
            d.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, u.OverrideBlank(args("LoginRequired"), 0))
            d.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, u.OverrideBlank(args("SendReminder"), 0))
            d.AddParameter("@DueDate", SqlDbType.DateTime, u.DBValue(args("DueDate")))
            d.AddParameter("@ReminderType", SqlDbType.TinyInt, 16, u.DBValue(args("ReminderType")))
            d.AddParameter("@ReminderInterval", SqlDbType.Int, 16, u.DBValue(args("ReminderInterval")))
            d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(args("TimeZoneIndex")))
            d.ExecNonQuery("sptApprovalStepUpdate")
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    appendError(-3)
                End If
            End If
        End If
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
        Dim dv As DataView = d.ExecuteDataView("sptApprovalStepNotifyUserGetList")
        If dv IsNot Nothing Then
            For Each thisRow As DataRow In dv.Table.Rows
                ' Notify users still stored but missing from the incoming list are removed, using
                ' the same Long comparison as updateApprovers.
                If Not usersStepsList.Contains(CLng(thisRow("AssignedUserKey"))) Then
                    query = "Delete tApprovalStepNotify Where ApprovalStepKey = " & u.SQLKey(args("ApprovalStepKey")) & " And AssignedUserKey = " & thisRow("AssignedUserKey")
                    d.ExecNonQuery(CommandType.Text, query)
                End If
            Next
        End If
        If dv Is Nothing Then
            For Each row In usersList
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
                ' In this branch a row without AssignedUserKey falls back to its UserKey; the
                ' branch below reads AssignedUserKey only.
                d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.OverrideBlank(row("AssignedUserKey"), row("UserKey")))
                d.ExecNonQuery("sptApprovalStepNotifyInsert")
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError(-4)
                    End If
                End If
            Next
        Else
            For Each row In usersList
                dv.RowFilter = "AssignedUserKey = " & row("AssignedUserKey")
                If dv.Count = 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(args("ApprovalStepKey")))
                    d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, row("AssignedUserKey"))
                    d.ExecNonQuery("sptApprovalStepNotifyInsert")
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            appendError(-4)
                        End If
                    End If
                End If
            Next
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' validateTicket is passed on to initRequest. The subject comes from parms("subject") when it
    ''' is non-empty, otherwise from getSubject with the action "send", which gets no listed prefix.
    ''' Any exception becomes a row error, and setResponse still runs.
    ''' </summary>
    Public Function unPauseHandler(ByVal request As ASObject, Optional validateTicket As Boolean = True) As ASObject
        Try
            If initRequest(request, validateTicket) = False Then
                Return response
            End If
            Dim approvalReq As New CommonObjects.ApprovalProcessV2App
            approvalReq.setEntityPosition(CStr(Me.parms("keys")), userKey, "tReviewRound")
            Dim subject As String
            If (u.OverrideBlank(parms("subject")).ToString.Length > 0) Then
                subject = parms("subject")
            Else
                subject = getSubject(Me.parms("ReviewRoundKey"), "send", approvalReq)
            End If
        Catch ex As Exception
            Me.appendError(ex.Message & vbCrLf & u.Encrypt(ex.StackTrace), "row")
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a request after a delete right and record access are confirmed.
    ''' </summary>
    Public Function deleteRequest(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If (hasRight("pr_deleterequests") Or hasRight("client_prdelete")) = False Then
            Return setResponseAccessDenied()
        End If
        Dim requestKey As Long = u.OverrideBlank(parms("RequestKey"), 0)
        If checkAccess("tRequest", requestKey) = False Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("@RequestKey", requestKey)
        d.AddParameter("@UserKey", userKey)
        d.ExecNonQuery("sptRequestDelete")
        ' Attachments are removed and the "deleted" notification is sent only when d has no errors
        ' and the delete returned zero or more. A negative return records error -1 and leaves the
        ' attachments in place.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                appendError(-1, "row")
            Else
                f.DeleteAttachments("ProjectRequest", requestKey, companyKey, userKey)
                u.notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.ProjectRequest, requestKey, "deleted")
            End If
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Removes one approval step. OrElse runs the step-to-request check only for users who hold
    ''' pr_editapproval.
    ''' </summary>
    Public Function deleteStep(request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If
        If hasRight("pr_editapproval") = False OrElse stepInAccessibleRequest(parms("approvalStepKey")) = False Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, u.DBValue(parms("approvalStepKey")))
        d.ExecNonQuery("sptApprovalStepDelete")
        ' Only a return of -1 records an error; other negative values pass through to setResponse
        ' with no error added.
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
                appendError(-1, "row")
            End If
        End If
        Return setResponse()
    End Function

End Class

End Namespace
