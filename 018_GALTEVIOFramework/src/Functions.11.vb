' Holds lookup and helper routines for the Functions class. Most validators turn an imported text
' name into a database key. Others normalise card transaction and task status words, trigger
' project rollups, build a mobile redirect, issue a user token and email task assignment notices.
' The key validators follow one pattern: a blank name returns the caller's override (default -1),
' an empty result or failed match returns 0, and a match returns the key, so callers can tell
' blank from unknown. Each database call first runs RemoveParameters on the same d member and then
' adds its own parameters, so the parameters must be set immediately before the call that uses
' them.
Imports System.Web.UI
Imports System.Web
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports nsoftware.InPay
Imports System.Web.HttpServerUtility
Imports System.Drawing.Image
Imports GALTEVIO.Framework.Entities
Imports System.Security.Principal
Imports Google.GData.Client
Imports Google.GData.Calendar
Imports System.Collections.Generic
Imports System.Linq
Imports Newtonsoft.Json
Imports Google.GData.AccessControl
Imports Google
Imports System.Web.Services.Protocols
Imports nsoftware.IPWorksSSL
Imports ChilkatDotNet45
Imports System.Net.Mail
Imports System.Web.Mail.MailFormat
Imports nsoftware.IPWorksWeb
Imports System.Data

Partial Public Class Functions


    ''' <summary>
    ''' Resolves a purchase order type name to its key by loading every type for the company and
    ''' filtering in memory. For example, "Standard" with a matching row returns that row's
    ''' PurchaseOrderTypeKey, an unmatched name returns 0, and "" returns overrideIfBlank. A Nothing
    ''' name fails on .Length rather than counting as blank.
    ''' </summary>
    Public Function validPurchaseOrderType(ByVal companyKey As Long, ByVal purchaseOrderTypeName As String, Optional ByVal overrideIfBlank As Long = -1) _
            As Long

        If purchaseOrderTypeName.Length = 0 Then
            Return overrideIfBlank
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim dv As DataView = d.ExecuteDataView("sptPurchaseOrderTypeGetList")

            If d.Populated Then

                ' Single quotes are doubled so the name stays one RowFilter string literal, for
                ' example O'Brien becomes 'O''Brien'.
                dv.RowFilter = "PurchaseOrderTypeName = '" & purchaseOrderTypeName.Replace("'", "''") & "'"

                If dv.Count > 0 Then
                    ' When several rows match, the first row in the view's order wins.
                    Return CLng(dv(0)("PurchaseOrderTypeKey"))
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Line types are field sets that belong to the PO_Detail entity. "General" is treated like a
    ''' blank name and returns the override instead of being looked up.
    ''' </summary>
    Public Function validPurchaseOrderLineType(ByVal companyKey As Long, ByVal lineTypeName As String, Optional ByVal overrideIfBlank As Long = -1) _
            As Long

        If lineTypeName.Length = 0 Or lineTypeName = "General" Then
            Return overrideIfBlank
        Else
            d.RemoveParameters()
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", "PO_Detail")
            ' The field set list is filtered by owner and associated entity before the name filter
            ' narrows it.
            Dim dv As DataView = d.ExecuteDataView("spCF_tFieldSetGetList")

            If d.Populated Then

                dv.RowFilter = "FieldSetName = '" & lineTypeName.Replace("'", "''") & "'"

                If dv.Count > 0 Then
                    Return CLng(dv(0)("FieldSetKey"))
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Works like the other validators but keeps a running key that starts at 0. Both a failed load
    ''' and a missing name fall through to the single return of 0.
    ''' </summary>
    Public Function validCheckMethod(ByVal companyKey As Long, ByVal checkMethod As String, Optional ByVal overrideIfBlank As Long = -1) _
            As Long

        If checkMethod.Length = 0 Then
            Return overrideIfBlank
        Else
            Dim lKey As Long = 0
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim dv As DataView = d.ExecuteDataView("sptCheckMethodGetList")

            If d.Populated Then

                dv.RowFilter = "CheckMethod = '" & checkMethod.Replace("'", "''") & "'"

                If dv.Count > 0 Then
                    ' Assigns the column value straight to a Long without CLng, relying on
                    ' implicit conversion.
                    lKey = dv(0)("CheckMethodKey")
                End If

            End If
            Return lKey
        End If
    End Function

    ''' <summary>
    ''' Matches standard text by its TextName column and returns StandardTextKey, with the same
    ''' blank, override and 0 rules as the other validators.
    ''' </summary>
    Public Function validStandardText(ByVal companyKey As Long, ByVal standardTextName As String, Optional ByVal overrideIfBlank As Long = -1) As Long

        If standardTextName.Length = 0 Then
            Return overrideIfBlank
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim dv As DataView = d.ExecuteDataView("sptStandardTextGetList")

            If d.Populated Then

                dv.RowFilter = "TextName = '" & standardTextName.Replace("'", "''") & "'"

                If dv.Count > 0 Then
                    Return CLng(dv(0)("StandardTextKey"))
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Normalises imported card transaction type words without regard to case. For example, "pmt",
    ''' "PYMT" and "payment" all give "Payment". Any unrecognised value gives an empty string for
    ''' the caller to reject.
    ''' </summary>
    Public Function validCCTransType(ByVal value As String) As String

        Select Case value.ToUpper
            Case "DEBIT", "DR"
                Return "Debit"
            Case "CREDIT", "CR"
                Return "Credit"
            Case "PAYMENT", "PMT", "PYMT"
                Return "Payment"
            Case "FI FEE"
                Return "FI Fee"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Unlike the .Length checks above, Len treats Nothing as length 0, so a Nothing name returns
    ''' the override. A whitespace-only name is not blank here and is looked up as an empty name
    ''' after Trim.
    ''' </summary>
    Public Function validDeliverableType(ByVal CompanyKey As Long, ByVal DeliverableType As String, Optional ByVal OverrideIfBlank As Long = -1) As Long

        If Len(DeliverableType) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", CompanyKey)
            ' The name is trimmed, then cut to its first 100 characters, before being sent to the
            ' procedure.
            d.AddParameter("@TypeName", Left(DeliverableType.Trim, 100))
            ' The match is done by the procedure rather than by a RowFilter, so no quote doubling
            ' is needed.
            Dim dr As DataRow = d.ExecuteDataRow("sptDeliverableTypeGetByTypeName")

            If d.Populated Then
                Return CLng(dr("DeliverableTypeKey"))

            Else
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Same flow as validDeliverableType, but it resolves a status name through its own procedure
    ''' and returns DeliverableStatusKey.
    ''' </summary>
    Public Function validDeliverableStatus(ByVal CompanyKey As Long, ByVal DeliverableStatus As String, Optional ByVal OverrideIfBlank As Long = -1) As Long

        If Len(DeliverableStatus) = 0 Then
            Return OverrideIfBlank
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", CompanyKey)
            d.AddParameter("@StatusName", Left(DeliverableStatus.Trim, 100))
            Dim dr As DataRow = d.ExecuteDataRow("sptDeliverableStatusGetByStatusName")

            If d.Populated Then
                Return CLng(dr("DeliverableStatusKey"))

            Else
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Maps colour words to eTaskStatus values without regard to case, and also accepts the
    ''' misspelling "YELLO". Anything else returns -1, which the caller can test as invalid.
    ''' </summary>
    Public Function validTaskStatus(ByVal value As String) As Integer

        Select Case value.ToUpper
            Case "GREEN"
                Return CInt(Entities.eTaskStatus.Green)
            Case "YELLOW", "YELLO"
                Return CInt(Entities.eTaskStatus.Yellow)
            Case "RED"
                Return CInt(Entities.eTaskStatus.Red)

            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Triggers rollups either per project or per company. With a pipe-separated key list, each
    ''' entry runs sptProjectRollupUpdate: "12||abc|7" runs for 12 and 7 and skips the empty and
    ''' non-numeric parts. With an empty list, a positive company key rolls up that company, -1
    ''' rolls up all companies, and 0 or other negatives do nothing. The iBaseRollup, iApproved,
    ''' iUnbilled and iWriteOff flags apply only to the per-project path. The iCompanyActiveOnly and
    ''' iCompanyPurchasingOnly flags apply only to the company path.
    ''' </summary>
    Public Sub ProjectRollup(lCompanyKey As Long, sProjectKeys As String, Optional TranType As ProjectRollupTranType = ProjectRollupTranType.All, Optional iBaseRollup As Integer = 1, Optional iApproved As Integer = 1, Optional iUnbilled As Integer = 1, Optional iWriteOff As Integer = 1, Optional iCompanyActiveOnly As Integer = 1, Optional iCompanyPurchasingOnly As Integer = 0)

        Dim sArray() As String = Split(sProjectKeys, "|")
        Dim sKey As String
        Dim lKey As Long
        Dim lIndex As Long

        ' Split always yields at least one element, so the list is checked for length first to
        ' choose the company path when it is empty.
        If Len(sProjectKeys) > 0 Then
            For lIndex = 0 To sArray.Length - 1
                sKey = sArray(lIndex)

                If Len(sKey) > 0 Then

                    If IsNumeric(sKey) Then

                        lKey = CLng(sKey)
                        ' The 600 timeout is set before every call because these procedures can
                        ' run long.
                        d.CommandTimeOut = 600I

                        d.RemoveParameters()
                        d.AddParameter("@ProjectKey", lKey)
                        d.AddParameter("@TranType", TranType)
                        d.AddParameter("@BaseRollup", iBaseRollup)
                        d.AddParameter("@Approved", iApproved)
                        d.AddParameter("@Unbilled", iUnbilled)
                        d.AddParameter("@WriteOff", iWriteOff)
                        d.ExecNonQuery("sptProjectRollupUpdate")

                    End If
                End If
            Next
        Else
            If lCompanyKey > 0 Then
                d.CommandTimeOut = 600I
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", lCompanyKey)
                d.AddParameter("@ActiveOnly", iCompanyActiveOnly)
                d.AddParameter("@PurchasingOnly", iCompanyPurchasingOnly)
                d.ExecNonQuery("sptProjectRollupUpdateCompany")
            End If

            If lCompanyKey = -1 Then
                ' it is for the entire master company, update for all
                d.CommandTimeOut = 600I
                d.RemoveParameters()
                ' DBNull as the company key asks the company procedure to cover every company
                ' instead of one.
                d.AddParameter("@CompanyKey", DBNull.Value)
                d.AddParameter("@ActiveOnly", iCompanyActiveOnly)
                d.AddParameter("@PurchasingOnly", iCompanyPurchasingOnly)
                d.ExecNonQuery("sptProjectRollupUpdateCompany")
            End If

        End If

    End Sub

    ''' <summary>
    ''' An empty colour is accepted. Black and white are rejected whatever their case, so "#ffffff"
    ''' returns False. Any other string, even one that is not a colour code, returns True.
    ''' </summary>
    Public Function IsValidColor(ByRef CompanyKey As Long, ByVal ProjectColor As String) As Boolean

        If ProjectColor = "" Then Return True
        Select Case UCase(ProjectColor)
            Case "#000000", "#FFFFFF"  'black or white
                Return False
            Case Else
                Return True
        End Select

    End Function

    ''' <summary>
    ''' Returns the company's ParentCompanyKey, with null mapped to 0, and returns 0 when no company
    ''' row is found. For a top-level company with IncludeSelf set, it returns the company's own key
    ''' only if sptCompanyGetChildren returns rows, so a parent with no children still gives 0.
    ''' </summary>
    Public Function GetParentCompanyKey(ByVal CompanyKey As Long, Optional ByVal IncludeSelf As Boolean = False) As Long

        Dim dr As DataRow = GetCompanyRow(CompanyKey)

        If Not IsNothing(dr) Then
            GetParentCompanyKey = u.OverrideNull(dr("ParentCompanyKey"), 0&)

            If GetParentCompanyKey = 0 And IncludeSelf Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", CompanyKey)
                Dim dv As DataView = d.ExecuteDataView("sptCompanyGetChildren")
                If d.Populated Then
                    GetParentCompanyKey = CompanyKey
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' The answer comes from the procedure's return value, not a result set, so no rows are read.
    ''' </summary>
    Public Function validCurrency(ByVal companyKey As Long, ByVal currencyID As String) As Long
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@CurrencyID", currencyID)
        d.ExecNonQuery("sptCurrencyValid")
        Return d.ReturnValue
    End Function

    Public Function multiCurrencyEnabled(ByVal companyKey As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery("spMultiCurrencyEnabled")
        ' CBool turns any non-zero procedure return value into True and 0 into False.
        Return CBool(d.ReturnValue)
    End Function

    ''' <summary>
    ''' Sends the response to the app folder with an aid route and optional k key and io parameters.
    ''' For Task, key 42 and "a=1", it redirects to the folder followed by
    ''' ?aid=projects.production.assignment&amp;k=42&amp;io=%7Ba%3A1%7D. When the needed lab flags
    ''' are off it returns without redirecting, so the caller's page continues.
    ''' </summary>
    Public Sub platinumRedirect(ByVal companyKey As Long, _
                                ByRef moduleResponse As HttpResponse, _
                                Optional ByVal entity As redirectEntity = redirectEntity.Generic, _
                                Optional ByVal entityKey As Long = 0, _
                                Optional ByVal approvalPage As Boolean = False, _
                                Optional ByVal optionalParms As String = "")

        Dim workingFolder As String = "../" & u.AppFolder()
        Dim entityKeyString As String = ""
        Dim aidString As String = ""
        Dim optionalParmsString As String = ""

        Dim platinumForMobileEnabled As Boolean = hasLab(companyKey, "platRedirectMobile")

        If entity = redirectEntity.ProjectRequest Then
            ' A project request may redirect when either lab flag is on. Every other entity
            ' requires platRedirectMobile.
            If Not hasLab(companyKey, "platRedirectMobile") And Not hasLab(companyKey, "platProjectRequest") Then
                Exit Sub
            End If
        Else
            If Not hasLab(companyKey, "platRedirectMobile") Then
                Exit Sub
            End If
        End If

        ' In a development install, the folder is replaced by a fixed relative path.
        If u.GetAppSetting("InstallLocation").ToLower = "development" Then
            workingFolder = "../../WJApp/"
        End If
        If entityKey > 0 Then
            entityKeyString = "k=" & entityKey.ToString
        End If
        If entity <> redirectEntity.Generic Then
            aidString = "aid="
        End If

        ' Both "=" and ":" become %3A and "," becomes %2C, and the result is wrapped in
        ' URL-encoded braces.
        optionalParms = optionalParms.Replace("=", "%3A").Replace(":", "%3A").Replace(",", "%2C")
        If optionalParms.Length <> 0 Then
            optionalParms = "io=%7B" & optionalParms & "%7D"
            ' The io parameter is only attached after a k key, so optional parameters are dropped
            ' when entityKey is 0.
            If entityKeyString.Length <> 0 Then
                entityKeyString += "&" & optionalParms
            End If
        End If

        ' Generic has no case, so it keeps an empty aidString and the redirect goes to the bare
        ' folder.
        Select Case entity
            Case redirectEntity.Activity
                aidString &= "cm.activities.edit"

            Case redirectEntity.Expense
                aidString &= "user.expenses.edit"

            Case redirectEntity.Estimate
                aidString &= "projects.estimates.edit"

            Case redirectEntity.Task
                aidString &= "projects.production.assignment"

            Case redirectEntity.Meeting
                aidString &= "user.meeting"

            Case redirectEntity.Time
                aidString &= "approvals.timesheets.edit"

            Case redirectEntity.PurchaseOrder
                aidString &= "approvals.purchaseorders.list"

            Case redirectEntity.ProjectRequest
                aidString &= "projects.request.edit"
        End Select

        If aidString.Length > 0 Or entityKeyString.Length > 0 Then
            workingFolder &= "?" ' because we have parameters to pass in the case this is not the generic app workingFolder
        End If

        Dim ampString As String = ""
        ' An ampersand is only needed when both aid and k are present.
        If aidString.Length > 0 And entityKeyString.Length > 0 Then
            ampString = "&" ' because there are two query string items to add seperated by an ampersand
        End If

        moduleResponse.Redirect(workingFolder & aidString & ampString & entityKeyString)

    End Sub

    ''' <summary>
    ''' Builds a private token by encrypting the current ticks with the user and company keys, then
    ''' hashes it into the public token. Both are stored for the user, and only the hash is
    ''' returned. The ticks make each call produce a different token for the same user.
    ''' </summary>
    Public Function CreateUserToken(ByVal UserKey As Long, ByVal CompanyKey As Long) As String

        Dim s As String
        s = u.Encrypt(Now.Ticks & "|" & UserKey & "|" & CompanyKey, True, True)

        Dim hashString As String = u.ComputeHash(s)

        d.RemoveParameters()
        d.AddParameter("UserKey", UserKey)
        d.AddParameter("PrivateUserToken", s)
        d.AddParameter("PublicUserToken", hashString)
        d.ExecNonQuery("sptUserPreferenceUpdateToken")

        Return hashString

    End Function

    ''' <summary>
    ''' Emails each assigned user one message that lists their tasks on the project, optionally as
    ''' HTML with assignment links, then optionally logs each send. With lToUserKey above 0 only
    ''' that user is mailed. A non-empty taskKeys limits the tasks. With servicesOnly set, the
    ''' service procedure is used and service lines replace the assignee list. The method exits
    ''' quietly when nothing is loaded or nothing passes the filter.
    ''' </summary>
    Public Sub SendAssignmentNotification(ByVal lProjectKey As Long, ByVal lToUserKey As Long, ByVal sSubject As String, ByVal sMessage As String, ByVal lLoggedUserKey As Long, ByVal sLoggedUserEmail As String, ByVal iCulture As Integer, ByVal companyKey As Long, _
                                          Optional ByVal taskKeys As Array = Nothing, Optional ByVal sendPlatinumAssignmentEmail As Boolean = False, _
                                          Optional ByVal logAssignmentInDailyFeed As Boolean = True, Optional ByVal servicesOnly As Boolean = False)


        Dim s As SMTP
        Dim bodyString As String
        Dim dv As DataView
        Dim drv As DataRowView

        Dim sFilter As String = ""
        Dim sValue As String
        Dim oUsers As New Collection
        Dim oEmails As New Collection
        Dim lUserKey As Long
        Dim oUsersDV As DataView
        Dim lTaskKey As Long
        Dim strAssignmentMsg As String = ""
        Dim lUserAssignedKey As Long
        Dim sAssignmentView As String
        Dim sAssignmentID As String
        Dim sProjectNumber As String = ""
        Dim sFilter2 As String
        Dim SQL As String
        Dim dCurrentHours As Double
        Dim iUserKey As Long
        Dim sDescription As String

        sDescription = ""

        If Not servicesOnly Then
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
            dv = d.ExecuteDataView("sptTaskGetNotificationList")
        Else
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
            dv = d.ExecuteDataView("sptTaskGetNotificationListServiceOnly")
            ' Only the exact text "You have" in the subject is reworded for service notices.
            sSubject = sSubject.Replace("You have", "Your service has")
        End If

        If Not d.Populated Then
            Exit Sub
        End If

        ' The unfiltered copy lets each task list all of its assignees even while dv is filtered
        ' to a single user.
        oUsersDV = dv.Table.Copy.DefaultView

        ' Filter results
        If lToUserKey > 0 Then
            sFilter = "UserKey = " & lToUserKey
        End If

        If Not taskKeys Is Nothing Then
            If taskKeys.Length > 0 Then
                If sFilter.Length > 0 Then

                    ' Task keys are joined into an IN list, for example keys 3 and 9 give "TaskKey
                    ' IN (3,9)".
                    sFilter &= " and TaskKey IN ("
                Else
                    sFilter &= "TaskKey IN ("
                End If
                For i As Integer = 0 To taskKeys.Length - 1
                    sFilter &= taskKeys(i)
                    If i < taskKeys.Length - 1 Then
                        sFilter &= ","
                    End If
                Next
                sFilter &= ")"
            End If
        End If

        dv.RowFilter = sFilter

        If dv.Count = 0 Then Exit Sub

        ' Sorting by UserKey keeps each user's rows together, so each key is added to the two
        ' collections once. A repeated key would make Collection.Add throw.
        dv.Sort = "UserKey, PlanStart"

        ' Get all users
        lUserKey = -1
        For Each drv In dv
            If lUserKey <> CDbl(u.OverrideNull(drv("UserKey"))) Then
                lUserKey = CLng(u.OverrideNull(drv("UserKey")))
                oUsers.Add(lUserKey, lUserKey)
                ' Emails are keyed by the user key as a string so they can be fetched per user in
                ' the send loop.
                oEmails.Add(u.OverrideNull(drv("Email"), ""), CStr(lUserKey))
            End If
        Next

        Dim fromEmail As String

        fromEmail = u.OverrideBlank(sLoggedUserEmail, "")
        ' Without a valid logged user address, a fixed system sender is used so the message still
        ' has a From.
        If Not u.ValidateEMail(fromEmail, "") Then fromEmail = "system@notifications.example"

        ' Create the email for each user
        For Each lUserKey In oUsers
            ' The filter is rebuilt per user so dv yields only that user's rows, still limited to
            ' the requested tasks.
            sFilter = "UserKey = " & lUserKey

            If Not taskKeys Is Nothing Then
                If taskKeys.Length > 0 Then
                    If sFilter.Length > 0 Then
                        sFilter &= " and TaskKey IN ("

                    End If
                    For i As Integer = 0 To taskKeys.Length - 1
                        sFilter &= taskKeys(i)
                        If i < taskKeys.Length - 1 Then
                            sFilter &= ","
                        End If
                    Next
                    sFilter &= ")"
                End If
            End If

            dv.RowFilter = sFilter

            sValue = CStr(oEmails(lUserKey.ToString))
            ' Users without a valid email are skipped, with no message and no log entry.
            If u.ValidateEMail(sValue, "") Then
                s = New SMTP(companyKey)

                s.AddTo(sValue, "")

                s.Subject = sSubject
                s.From = fromEmail

                bodyString = ""

                For Each drv In dv

                    Dim firstName As String = u.OverrideNull(drv("FirstName"), "")
                    Dim lastName As String = u.OverrideNull(drv("LastName"), "")
                    Dim taskIdAndName As String = ""
                    If Len(u.OverrideNull(drv("TaskID"), "")) > 0 Then
                        taskIdAndName = u.OverrideNull(drv("TaskID")).Trim & " - " & u.OverrideNull(drv("TaskName")).Trim
                    Else
                        taskIdAndName = u.OverrideNull(drv("TaskName")).Trim
                    End If

                    If Not servicesOnly Then
                        sDescription = "Notified " & firstName & " " & lastName & " of Task " & taskIdAndName

                    Else
                        sDescription = "Notified " & firstName & " " & lastName & " of " & u.OverrideNull(drv("ServiceDescription"), "") & " Task " & taskIdAndName
                    End If

                    ' The last row's project number and description are the ones passed to
                    ' LogEvent after sending.
                    lTaskKey = CLng(drv("TaskKey"))
                    sProjectNumber = CStr(drv("ProjectNumber"))

                    sFilter2 = "TaskKey = " & CStr(lTaskKey)
                    ' This selects every assignee of the current task from the unfiltered copy,
                    ' sorted by first name.
                    oUsersDV.RowFilter = sFilter2
                    sAssignmentView = ""
                    strAssignmentMsg = ""
                    oUsersDV.Sort = "FirstName"

                    If oUsersDV.Count > 0 And Not servicesOnly Then

                        For Each drv1 As DataRowView In oUsersDV
                            iUserKey = CLng(drv1("UserKey"))
                            lUserAssignedKey = CLng(drv1("TaskUserKey"))
                            SQL = "select Hours from tTaskUser where TaskKey = " & lTaskKey & " and UserKey = " & iUserKey & " and TaskUserKey = " & lUserAssignedKey

                            ' Hours come from a separate query for each assignee, and a null
                            ' result becomes 0.
                            dCurrentHours = u.OverrideNull(d.ExecScalar(CommandType.Text, SQL), 0R, DAL.DbType.DBNumber)

                            sAssignmentID = u.OverrideNull(drv1("FirstName"), "") & " " & u.OverrideNull(drv1("LastName"), "") & " - " & "Hours Allocated: " & CStr(dCurrentHours)
                            strAssignmentMsg &= "   " & sAssignmentID & vbNewLine

                            If sAssignmentView.Length > 0 Then
                                sAssignmentView &= ", "
                            End If
                            sAssignmentView &= sAssignmentID

                            If sendPlatinumAssignmentEmail Then
                                ' The link carries the encrypted assignment route and TaskUserKey
                                ' in a QS query value.
                                Dim ident As String = u.Encrypt("aid=projects.production.assignment&k=" & CStr(u.OverrideNull(drv1("TaskUserKey"), 0&)), True)
                                Dim assignLink As String = u.AppUrl & "?QS=" & ident

                                strAssignmentMsg &= "<a href='" & assignLink & "'>Click here to view your assignment</a><br><br>"
                            End If

                        Next
                    End If

                    If servicesOnly Then
                        ' In service mode the row's own hours and service description replace the
                        ' assignee list built above.
                        dCurrentHours = u.OverrideNull(drv("Hours"))

                        strAssignmentMsg = u.OverrideNull(drv("ServiceDescription")) & " - " & "Hours Allocated: " & CStr(dCurrentHours)

                        If sendPlatinumAssignmentEmail Then
                            Dim ident As String = u.Encrypt("aid=projects.production.assignment&k=" & CStr(u.OverrideNull(drv("TaskUserKey"), 0&)), True)
                            Dim assignLink As String = u.AppUrl & "?QS=" & ident

                            strAssignmentMsg &= "<br><a href='" & assignLink & "'>Click here to view the assignment</a><br><br>"
                        End If
                    End If
                    ' The project header is written once, before the first task of each message.
                    If bodyString.Length = 0 Then
                        bodyString = sMessage & vbNewLine & vbNewLine
                        bodyString &= u.OverrideNull(drv("ProjectNumber")).Trim & " - " & u.OverrideNull(drv("ProjectName")).Trim & vbNewLine
                    End If

                    If Len(u.OverrideNull(drv("SummaryTaskName"), "")) > 0 Then
                        bodyString &= vbNewLine & EncodeForBody(u.OverrideNull(drv("SummaryTaskName")).Trim, sendPlatinumAssignmentEmail)
                    End If
                    If Len(u.OverrideNull(drv("TaskID"), "")) > 0 Then
                        bodyString &= vbNewLine & EncodeForBody(u.OverrideNull(drv("TaskID")).Trim & " - " & u.OverrideNull(drv("TaskName")).Trim, sendPlatinumAssignmentEmail) & vbNewLine
                    Else
                        bodyString &= vbNewLine & EncodeForBody(u.OverrideNull(drv("TaskName")).Trim, sendPlatinumAssignmentEmail) & vbNewLine
                    End If

                    bodyString &= "Due : " & u.ToLocalDate(u.OverrideNull(drv("PlanComplete"), ""), iCulture) & "   " & u.OverrideNull(drv("DueBy")) & vbNewLine
                    If Len(u.OverrideNull(drv("Description"), "")) > 0 Then
                        ' Description line breaks are normalised to vbNewLine so the later HTML
                        ' conversion turns each one into <br>.
                        bodyString &= vbNewLine & EncodeForBody(u.OverrideNull(drv("Description"), "").Replace(vbCrLf, vbLf).Replace(vbLf, vbNewLine), sendPlatinumAssignmentEmail) & vbNewLine & vbNewLine
                    End If
                    bodyString &= "Assigned To" & vbNewLine & strAssignmentMsg

                Next

                If sendPlatinumAssignmentEmail Then
                    ' Newlines are swapped for <br> only after the text parts are encoded, so the
                    ' tags added here stay live markup.
                    bodyString = bodyString.Replace(vbNewLine, "<br>")
                    s.SetHTMLBody(bodyString)
                Else
                    s.Body = bodyString
                End If

                s.SendMail()

                If logAssignmentInDailyFeed Then
                    ' Logging happens once per recipient, after that recipient's message is sent.
                    LogEvent(lLoggedUserKey, "Project", lProjectKey, "Sent Notification", lProjectKey, sDescription, sProjectNumber)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Encodes text only for HTML bodies, so characters such as &lt; and &amp; in task text show
    ''' literally instead of acting as markup. Plain text bodies are returned unchanged.
    ''' </summary>
    Private Function EncodeForBody(ByVal text As String, ByVal html As Boolean) As String
        If html Then Return HttpUtility.HtmlEncode(text)
        Return text
    End Function

End Class
