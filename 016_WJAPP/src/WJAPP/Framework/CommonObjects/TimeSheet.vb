' Changes a time sheet's approval status and records the side effects, and also computes lateness
' flags, loads time periods and searches time entries. changeTimesheetStatus resolves the sheet,
' reads its row before updating, calls sptTimeSheetUpdateStatus, and then branches on the new
' status to log an event, send email or notifications and call setTimeSheetTardiness. The
' tardiness routines share one rule: add the company's late-entry day count to a due date, set the
' company's cutoff time of day, and roll any weekend result forward to Monday. Every method runs
' its SQL through the shared data helper d, so each one clears d's parameters before it adds new
' ones.
Option Explicit On
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.DateUtil
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.EmailV2
Imports GALTEVIO.Framework.Alerts

Namespace WJAPP.Framework.CommonObjects
    Partial Public Class Time
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Returns the shared response object. Errors are added to it through appendError rather
        ''' than thrown. Status 1 means unsubmitted or unapproved, 2 submitted, 3 rejected and 4
        ''' approved; the action parameter only changes the wording used for status 1.
        ''' </summary>
        Public Function changeTimesheetStatus(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            Dim f As New GALTEVIO.Framework.Functions
            Dim dbs As New GALTEVIO.Framework.DBSession
            ' Loads the session for userKey. Its UserKey is sent as @Approver, and its Culture
            ' formats the dates in the event log text.
            dbs.Load("user", userKey, False)

            ' A blank or missing key becomes 0, which makes the method look the sheet up by date
            ' below.
            Dim timesheetKey As Long = u.OverrideBlank(parms("timesheetKey"), 0, "")
            Dim status As Short = u.OverrideBlank(parms("status"), 1, "")
            ' Comments are cut to 300 characters to match the VarChar(300) @ApprovalComments
            ' parameter. For example, a 450-character comment keeps only its first 300 characters.
            Dim comments As String = Left(u.OverrideBlank(parms("comments")), 300)
            Dim action As String = u.OverrideBlank(parms("action"), "unsubmit")
            ' Any action other than "unapprove", including the "unsubmit" default, produces the
            ' "unsubmitted" wording.
            Dim unSubmitType As String = If(action = "unapprove", "unapproved", "unsubmitted")

            ' Check Access
            If Not checkAccess("tTimesheet", timesheetKey, "", True, False, False, "") Then
                Return setResponseAccessDenied()
            End If

            Dim to_Email As String = ""
            Dim ApproverName As String = ""
            Dim approverKey As Long = 0
            Dim sheetUserKey As Long = 0
            Dim from_Email As String = ""
            Dim user_name As String = ""
            ' doProjectRollup defaults to 1 and is passed straight through to the update
            ' procedure.
            Dim doProjectRollup As Integer = u.OverrideBlank(parms("doProjectRollup"), 1, "")
            ' This value is provisional. It is replaced by the company preference below whenever
            ' the request does not contain the key at all.
            Dim emailTimeSubmittal As Boolean = CBool(u.OverrideBlank(parms("emailTimeSubmittal"), 0, ""))
            Dim sentOnBehalfOf As Boolean = False

            Dim e As GALTEVIO.Framework.EmailV2

            ' With no key supplied, the procedure finds the caller's sheet for workDate, or for
            ' today when workDate is blank, and returns the key through an output parameter. If no
            ' sheet is found, the request ends with error -400.
            If timesheetKey = 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@Date", SqlDbType.SmallDateTime, 16, u.OverrideBlank(parms("workDate"), Now.ToShortDateString), 0, 0)
                d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptTimeSheetGetByDate")
                timesheetKey = u.OverrideNull(d.GetParameterValue("@TimeSheetKey"), 0)
                If timesheetKey = 0 Then
                    appendError("-400", "row", "", "")
                    Return setResponse()
                End If
            End If

            ' An explicit emailTimeSubmittal parameter takes priority over the company's
            ' EmailTimeSubmittal preference.
            If Not parms.Contains("emailTimeSubmittal") Then
                Dim drPref As DataRow = f.GetPreferenceRow(companyKey)
                emailTimeSubmittal = u.DBBool(drPref.Item("EmailTimeSubmittal"))
            End If

            d.RemoveParameters(False)
            d.AddParameter("@TimeSheetKey", SqlDbType.Int, timesheetKey)

            ' The sheet is read before the status update, so the emails, names and approver key
            ' below reflect the sheet as it was before this change. If no row comes back, the
            ' request returns error -307 and makes no update.
            Dim dr As DataRow = d.ExecuteDataRow("sptTimeSheetGet")
            If dr Is Nothing Then
                appendError("-307", "row", "", "")
                Return response
            Else
                ' UserKey and UserEmail belong to the sheet's owner. ApproverEmail and
                ' ApproverName belong to the assigned approver, who is the recipient of submittal
                ' emails.
                sheetUserKey = CLng(dr.Item("UserKey"))
                from_Email = u.OverrideNull(dr("UserEmail"))
                user_name = u.OverrideNull(dr("UserName"))
                to_Email = u.OverrideNull(dr("ApproverEmail"))
                ApproverName = u.OverrideNull(dr("ApproverName"))
                approverKey = u.OverrideNull(dr("ApproverKey"), 0)

                ' The SubmittedBy fields identify who submitted the sheet, which may be someone
                ' other than the owner. A rejection email also goes to this person when they
                ' differ from the owner.
                Dim s_u_byKey As Long = u.OverrideNull(dr("SubmittedByKey"), 0)
                Dim s_u_byEmail As String = u.OverrideNull(dr("SubmittedByEmail"))
                Dim s_u_byName As String = u.OverrideNull(dr("SubmittedByName"))

                d.RemoveParameters(False)
                ' @Approver is the session user, while @SubmittedByKey is the request's userKey.
                ' Both are recorded on whatever status change the procedure makes.
                d.AddParameter("@Approver", dbs.UserKey, 0, 0)
                d.AddParameter("@TimeSheetKey", SqlDbType.Int, timesheetKey)
                d.AddParameter("@Status", status, 0, 0)
                d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, u.DBValue(comments), 0, 0)
                d.AddParameter("@DoProjectRollup", doProjectRollup, 0, 0)
                d.AddParameter("@SubmittedByKey", SqlDbType.Int, userKey)
                d.ExecNonQuery("sptTimeSheetUpdateStatus")
                ' A negative return value means the procedure refused the change. No logging,
                ' email or notification happens in that case, and the response carries only the
                ' mapped error.
                If d.ReturnValue < 0 Then
                    ' Procedure codes are translated into response codes: -411 and -410 pass
                    ' through unchanged, -10 becomes -408, -101 becomes -405, -2 becomes -404, -1
                    ' becomes -403, and any other negative value becomes -406.
                    Select Case d.ReturnValue
                        Case -411
                            appendError("-411", "row", "", "")
                        Case -410
                            appendError("-410", "row", "", "")
                        Case -10
                            appendError("-408", "row", "", "")
                        Case -101
                            appendError("-405", "row", "", "")
                        Case -2
                            appendError("-404", "row", "", "")
                        Case -1
                            appendError("-403", "row", "", "")
                        Case Else
                            appendError("-406", "row", "", "")

                    End Select
                    Return response
                End If

                ' The email object is created only after a successful update, for use by the
                ' status branches that send mail.
                e = New GALTEVIO.Framework.EmailV2(companyKey, userKey)

                Dim emailParms As New ASObject
                Dim textLine As String

                With e
                    ' Each branch builds the same kind of log text. A range message is used when
                    ' StartDate and EndDate differ, a daily message when they are equal, and a
                    ' generic message when either date is null.
                    Select Case status
                        Case 1 ' Unsubmitted or unapproved
                            If Not IsDBNull(dr.Item("StartDate")) Then
                                If Not IsDBNull(dr.Item("EndDate")) Then
                                    If CDate(u.OverrideBlank(dr("StartDate"))) <> CDate(u.OverrideBlank(dr("EndDate"))) Then
                                        textLine = "Timesheet starting " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " to " & u.FormatDate(u.OverrideBlank(dr("EndDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was " & unSubmitType & "."
                                    Else
                                        textLine = "Daily time sheet " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was " & unSubmitType & "."
                                    End If
                                Else
                                    textLine = "Time sheet for " & user_name & " was " & unSubmitType & "."
                                End If
                            Else
                                textLine = "Time sheet for " & user_name & " was " & unSubmitType & "."
                            End If
                            ' The logged event name follows the action, so an unapprove request
                            ' logs "Unapproved" even though the stored status is 1 in both cases.
                            f.LogEvent(dbs, "Time Sheet", timesheetKey, If(action = "unapprove", "Unapproved", "Unsubmitted"), 0, textLine, user_name, "", 0)

                        Case 2 ' Submitted
                            Dim emailSubject As String

                            If Not IsDBNull(dr.Item("StartDate")) Then
                                If Not IsDBNull(dr.Item("EndDate")) Then
                                    If CDate(u.OverrideBlank(dr("StartDate"))) <> CDate(u.OverrideBlank(dr("EndDate"))) Then
                                        textLine = "Timesheet starting " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " to " & u.FormatDate(u.OverrideBlank(dr("EndDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was submitted for approval."

                                        ' The subject is built from localized text around a
                                        ' start-end range. Unlike the log text, these dates use
                                        ' culture rather than dbs.Culture.
                                        emailSubject = .localizeSubject("|0|A time sheet for |", EmailType.None) & u.FormatDate(u.OverrideBlank(dr("StartDate")), culture, 0) & "-" & u.FormatDate(u.OverrideBlank(dr("EndDate")), culture, 0) & .localizeSubject("|0| has been submitted for your approval |", EmailType.None)
                                    Else
                                        textLine = "Daily time sheet " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was submitted for approval."

                                        emailSubject = .localizeSubject("|0|A time sheet for |", EmailType.None) & u.FormatDate(u.OverrideBlank(dr("StartDate")), culture, 0) & "-" & u.FormatDate(u.OverrideBlank(dr("EndDate")), culture, 0) & .localizeSubject("|0| has been submitted for your approval |", EmailType.None)
                                    End If
                                Else
                                    textLine = "Time sheet for " & user_name & " was submitted for approval."
                                    ' When only StartDate is present, the formatted date is
                                    ' embedded inside the string passed to localizeSubject,
                                    ' instead of being concatenated after the localized pieces.
                                    emailSubject = .localizeSubject("|0|A time sheet for |" & u.FormatDate(u.OverrideBlank(dr("StartDate")), culture, 0) & "|0| has been submitted for your approval |", EmailType.None)
                                End If
                            Else
                                textLine = "Time sheet for " & user_name & " was submitted for approval."
                                ' With no StartDate, the subject carries no date at all.
                                emailSubject = .localizeSubject("|0|A time sheet has been submitted for your approval |", EmailType.None)
                            End If

                            ' This call uses the default status of 2, so tardiness is computed
                            ' only when the sheet already has a DateSubmitted value.
                            setTimeSheetTardiness(timesheetKey)

                            f.LogEvent(dbs, "Time Sheet", timesheetKey, "Submitted", 0, textLine, user_name, "", 0)

                            'Notification
                            u.notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.TimesheetSubmittal, timesheetKey, approverKey, True, False)

                            ' The approver notification is published before any email, so it does
                            ' not depend on whether the email is sent.
                            u.publishAPINotification(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.TimesheetSubmittal, timesheetKey, approverKey)

                            ' The email goes out only when the approver address is valid, differs
                            ' from the owner's address, and submittal emails are enabled. For
                            ' example, a user who approves their own sheets gets no email.
                            If u.ValidateEMail(to_Email, "") And to_Email <> from_Email And emailTimeSubmittal Then
                                sentOnBehalfOf = True
                                ' These parameters drive processEmailPage for the approval-request
                                ' page. Action 2 selects the submittal content, and the page is
                                ' built for the sheet owner's key.
                                emailParms("userKey") = sheetUserKey
                                emailParms("timeSheetApprovalList") = sentOnBehalfOf
                                emailParms("action") = 2
                                ' The address, subject and sender are set only when
                                ' processEmailPage returns a positive value. The sender is the
                                ' owner's address.
                                If .processEmailPage(EmailType.TimeRequestForApproval, timesheetKey, emailParms, False, Nothing) > 0 Then
                                    .addTo(u.OverrideNull(to_Email), "")
                                    .subject = emailSubject
                                    .from = from_Email
                                    .sendMail("approvals", "", 0, "", 0, True, True)
                                End If
                            End If

                        Case 3 ' Rejected
                            If Not IsDBNull(dr.Item("StartDate")) Then
                                If Not IsDBNull(dr.Item("EndDate")) Then
                                    If CDate(u.OverrideBlank(dr("StartDate"))) <> CDate(u.OverrideBlank(dr("EndDate"))) Then
                                        textLine = "Time sheet starting " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " to " & u.FormatDate(u.OverrideBlank(dr("EndDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was rejected."
                                    Else
                                        textLine = "Daily time sheet " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was rejected."
                                    End If
                                Else
                                    textLine = "Time sheet for " & user_name & " was rejected."
                                End If
                            Else
                                textLine = "Time sheet for " & user_name & " was rejected."
                            End If
                            f.LogEvent(dbs, "Time Sheet", timesheetKey, "Rejected", 0, textLine, user_name, "", 0)

                            ' The rejection email goes to the sheet owner. Any exception while it
                            ' is built or sent is caught and ignored, so the status change that
                            ' already ran still returns normally.
                            Try
                                If u.ValidateEMail(from_Email, "") Then
                                    emailParms("action") = 3
                                    emailParms("userKey") = sheetUserKey
                                    If .processEmailPage(EmailType.TimeRequestForApproval, timesheetKey, emailParms, False, Nothing) > 0 Then
                                        .subject = .localizeSubject("|0|Your time sheet has been rejected|", EmailType.TimeRequestForApproval)
                                        ' When someone else submitted the sheet, both the owner
                                        ' and that submitter are addressed through a single
                                        ' comma-joined list.
                                        If sheetUserKey <> s_u_byKey Then
                                            .addMultipleTo(u.OverrideNull(from_Email) & "," & u.OverrideNull(s_u_byEmail))
                                        Else
                                            .addTo(u.OverrideNull(from_Email), "")
                                        End If
                                        ' The rejection email is sent from the approver's address,
                                        ' which reverses the sender and recipient used for a
                                        ' submittal.
                                        .from = to_Email
                                        .sendMail("approvals", "", 0, "", 0, True, True)
                                    Else
                                        ' Adding this error also stops the "rejected" approval
                                        ' notification from being sent below, because errorsExist
                                        ' becomes true.
                                        appendError("There was a problem sending the email", "row", "", "")
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                        Case 4 ' Approve

                            If Not IsDBNull(dr.Item("StartDate")) Then
                                If Not IsDBNull(dr.Item("EndDate")) Then
                                    If CDate(u.OverrideBlank(dr("StartDate"))) <> CDate(u.OverrideBlank(dr("EndDate"))) Then
                                        textLine = "Time sheet starting " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " to " & u.FormatDate(u.OverrideBlank(dr("EndDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was approved."
                                    Else
                                        textLine = "Daily time sheet " & u.FormatDate(u.OverrideBlank(dr("StartDate")), dbs.Culture, 0)
                                        textLine &= " for " & user_name & " was approved."
                                    End If
                                Else
                                    textLine = "Time sheet for " & user_name & " was approved."
                                End If
                            Else
                                textLine = "Time sheet for " & user_name & " was approved."
                            End If

                            f.LogEvent(dbs, "Time Sheet", timesheetKey, "Approved", 0, textLine, user_name, "", 0)

                            ' Passing status 4 lets a sheet that was never submitted be timed
                            ' using its DateApproved value in place of DateSubmitted.
                            setTimeSheetTardiness(timesheetKey, status)

                    End Select
                End With

                ' Approval status notifications are sent only for approve and reject, and only
                ' when no error was added while this method ran.
                If Not errorsExist Then
                    If status = 4 Then
                        u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.TimesheetSubmittal, timesheetKey, "approved", False)
                    ElseIf status = 3 Then
                        u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.TimesheetSubmittal, timesheetKey, "rejected", False)
                    End If
                End If


            End If
            ' setEndTime is reached only on the success path and after an email failure on
            ' rejection. The earlier returns skip it.
            setEndTime()
            Return response

        End Function

        ''' <summary>
        ''' Builds an HTML approval-request message with a link to the timesheet approval list keyed
        ''' by timesheetKey. The link appears once as an anchor and once as plain text for copy and
        ''' paste. The approverKey argument has no effect on the output.
        ''' </summary>
        Private Function FormatBody(ByVal approverKey As String, ByVal timesheetKey As Long)

            Dim description As String
            Dim body As String = ""
            description = "Time Sheet"

            Dim emailLink As String = ""
            Dim act As String = ""
            act = "approvals.timesheets.list"
            ' The link points the application URL at the approvals.timesheets.list action, with
            ' the sheet key passed as k.
            emailLink = u.BuildLink(u.AppUrl & "/", "aid=" & act & "&k=" & timesheetKey, False)
            body = "<html><head>"
            body &= "<STYLE>"
            body &= ".title{FONT: bold 15px Geneva, Arial, Helvetica, sans-serif; MARGIN: 0px; PADDING-LEFT: 5px }"
            body &= "</STYLE></head>"

            body &= "<body><p class='title'>This Time Sheet has been sent to you for approval.</p>"
            body &= "<table><tr><td colspan='2' nowrap><br />"
            body &= "<a href=""" & emailLink & """>Click here to approve this " & description & " on the approval list</a>"
            body &= "</td></tr>"

            body &= "<tr><td colspan='2' nowrap>Copy & paste this address into your browser if the above link does not work:<br />"
            body &= emailLink
            body &= "</td></tr>"

            body &= "</body></html>"
            Return body

        End Function

        ''' <summary>
        ''' Sets tTimeSheet.OnTime by comparing the local submit time with a cutoff. The cutoff is
        ''' EndDate plus LateEnteredDays at the company's cutoff hour and minute, moved past any
        ''' weekend. Worked example: EndDate is a Friday and LateEnteredDays is 1, which gives a
        ''' Saturday; the loop moves this to Monday at the cutoff time. A submission 30 minutes
        ''' before the cutoff gives a difference of +30, which stores OnTime = 1. A submission 30
        ''' minutes after gives -30, which stores 0. Any failure is caught and leaves OnTime
        ''' unchanged.
        ''' </summary>
        Private Sub setTimeSheetTardiness(ByVal timeSheetKey As Long, Optional status As Short = 2)
            Dim dateSubmitted As Date
            Dim dateDue As Date
            Dim dateStandard As Date
            Dim dayTypeLate As Boolean
            Dim timeZoneIndex As Long
            Dim lateEnteredDays As Long
            Dim lateEnteredHours As Date
            Dim sql As String
            Dim singleQuery As Boolean = False

            ' The options table is left-joined, so a company with no option row still gets a
            ' result. LateEnteredHours falls back to a fixed literal, and only its hour and minute
            ' are ever used.
            sql = "select ts.DateSubmitted, ts.DateApproved, ts.EndDate, u.TimeZoneIndex, opt.LateEnteredDays, isnull(opt.LateEnteredHours, '2017-09-20 08:30:00.000') as LateEnteredHours "
            sql &= " from tTimeSheet ts (nolock) "
            sql &= " inner join tUser u (nolock) on ts.UserKey = u.UserKey "
            sql &= " left outer join tTimeOption opt (nolock) on ts.CompanyKey = opt.CompanyKey "
            sql &= " where ts.TimeSheetKey = " & timeSheetKey
            ' Only sheets whose OnTime is still null are selected. Once a sheet has been rated,
            ' later calls find no row and exit, so the first rating is kept.
            sql &= " and ts.OnTime is null "

            Try
                d.RemoveParameters(False)
                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
                If d.Populated Then
                    ' A sheet without DateSubmitted is rated only during approval. In that case
                    ' DateApproved stands in as the submit time and is also written back as
                    ' DateSubmitted.
                    If u.OverrideNull(dr("DateSubmitted"), "").Length = 0 Then
                        If status = 4 Then
                            dr("DateSubmitted") = dr("DateApproved")
                            singleQuery = True
                        Else
                            Exit Sub
                        End If
                    End If
                    dateSubmitted = dr("DateSubmitted")
                    dateDue = dr("EndDate")
                    ' A user with no time zone falls back to index 35, and a company with no
                    ' LateEnteredDays value falls back to 1 day.
                    timeZoneIndex = u.OverrideNull(dr("TimeZoneIndex"), 35)
                    lateEnteredDays = u.OverrideNull(dr("LateEnteredDays"), 1)
                    lateEnteredHours = dr("LateEnteredHours")
                Else
                    Exit Sub
                End If

                ' The stored submit time is converted to the user's local time, so it is compared
                ' against a cutoff expressed in local clock time.
                dateSubmitted = u.ToLocalTime(dateSubmitted, timeZoneIndex, -1, #1/1/1900#, False)

                ' Only the day of the adjusted due date is kept. The cutoff's time of day replaces
                ' whatever time EndDate carried.
                dateDue = DateAdd(DateInterval.Day, lateEnteredDays, dateDue)
                dateStandard = New Date(dateDue.Year, dateDue.Month, dateDue.Day, lateEnteredHours.Hour, lateEnteredHours.Minute, 0, 0)

                ' Weekday uses Sunday as day 1, which matches the FirstDayOfWeek values, so
                ' Saturday (7) and Sunday (1) are each pushed forward until a weekday is reached.
                While Weekday(dateStandard) = FirstDayOfWeek.Saturday Or Weekday(dateStandard) = FirstDayOfWeek.Sunday
                    dateStandard = DateAdd(DateInterval.Day, 1, dateStandard)
                End While

                ' A result of zero or more means the submission came at or before the cutoff.
                ' Despite the variable's name, this case writes OnTime = 1.
                dayTypeLate = DateDiff(DateInterval.Minute, dateSubmitted, dateStandard) >= 0

                If dayTypeLate Then
                    sql = "update tTimeSheet set OnTime = 1"
                Else
                    sql = "update tTimeSheet set OnTime = 0"
                End If
                ' The DateApproved value is written in the yyyyMMdd HH:mm:ss invariant format, so
                ' the statement does not depend on the server's language settings.
                If singleQuery Then
                    sql += ", DateSubmitted = '" & CDate(dr("DateApproved")).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' where TimeSheetKey = " & timeSheetKey
                Else
                    sql &= " where TimeSheetKey = " & timeSheetKey
                End If

                d.ExecNonQuery(CommandType.Text, sql, True)

            Catch ex As Exception
                'Do not append a security error
            End Try
        End Sub

        ''' <summary>
        ''' Applies the same cutoff rule to a single time entry, using its DateAdded as the submit
        ''' time and its WorkDate as the due date. Only an entry added after the cutoff is given an
        ''' update, which sets OnTime to 0. Any failure is caught and ignored.
        ''' </summary>
        Private Sub setTimeEntryTardiness(ByVal timeKey As String)
            Dim dateSubmitted As Date
            Dim dateDue As Date
            Dim timeZoneIndex As Long
            Dim lateEnteredDays As Long
            Dim lateEnteredHours As Date
            Dim dateStandard As Date
            Dim dayTypeLate As Boolean
            Dim sql As String

            sql = "select t.UserKey, t.DateAdded, t.WorkDate, u.TimeZoneIndex  "
            sql &= " from tTime t (nolock) "
            sql &= " inner join tUser u (nolock) on t.UserKey = u.UserKey "
            ' Single quotes in timeKey are doubled before the key is placed in the SQL literal.
            ' Rows with a null DateAdded are excluded, so such entries are never rated.
            sql &= " where t.TimeKey = '" & Replace(timeKey, "'", "''") & "'"
            sql &= " and t.DateAdded is not null "

            Try
                d.RemoveParameters(False)
                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
                If d.Populated Then
                    dateSubmitted = dr("DateAdded")
                    dateDue = dr("WorkDate")
                    timeZoneIndex = u.OverrideNull(dr("TimeZoneIndex"), 35)

                    ' Unlike the timesheet routine, this one reads the options separately. A
                    ' company with no tTimeOption row therefore exits without rating the entry.
                    sql = "select LateEnteredDays, isnull(LateEnteredHours, '2017-09-20 08:30:00.000') as LateEnteredHours "
                    sql &= " from tTimeOption (nolock) where CompanyKey = " & companyKey
                    d.RemoveParameters(False)
                    dr = d.ExecuteDataRow(CommandType.Text, sql)
                    If d.Populated Then
                        lateEnteredDays = u.OverrideNull(dr("LateEnteredDays"), 1)
                        lateEnteredHours = dr("LateEnteredHours")
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

                dateSubmitted = u.ToLocalTime(dateSubmitted, timeZoneIndex, -1, #1/1/1900#, False)

                ' WorkDate plus LateEnteredDays gives the due day. For example, a Thursday with 2
                ' days gives Saturday, which the loop below moves to Monday at the cutoff time.
                dateDue = DateAdd(DateInterval.Day, lateEnteredDays, dateDue)
                dateStandard = New Date(dateDue.Year, dateDue.Month, dateDue.Day, lateEnteredHours.Hour, lateEnteredHours.Minute, 0, 0)

                While Weekday(dateStandard) = FirstDayOfWeek.Saturday Or Weekday(dateStandard) = FirstDayOfWeek.Sunday
                    dateStandard = DateAdd(DateInterval.Day, 1, dateStandard)
                End While

                dayTypeLate = DateDiff(DateInterval.Minute, dateSubmitted, dateStandard) >= 0

                ' Only the late case builds an update. A non-negative difference, meaning the
                ' entry was on time, leaves the stored OnTime value as it is.
                If Not dayTypeLate Then
                    sql = "update tTime set OnTime = 0 where TimeKey = '" & Replace(timeKey, "'", "''") & "'"
                End If

                d.ExecNonQuery(CommandType.Text, sql, True)

            Catch ex As Exception
                'Do not append a security error
            End Try
        End Sub

        ''' <summary>
        ''' Returns the time periods that spLoadTimePeriods produces for one user, after preparing
        ''' the #TimePeriods temporary table on the current connection.
        ''' </summary>
        Function getTimePeriods(ByVal UserKey As Long, ByVal CompanyKey As Long) As DataTable
            Dim sql As String

            ' Any leftover #TimePeriods table is dropped first, so the create statement below
            ' cannot fail when the connection is reused.
            sql = "if object_id('tempdb.dbo.#TimePeriods', 'U') is not null drop table #TimePeriods"
            d.RemoveParameters(False)
            ' The connection must stay open between these statements, because a temporary table
            ' exists only for the session that created it and the procedure depends on it.
            d.AutoCloseConnection = False
            d.ExecNonQuery(CommandType.Text, sql, True)

            sql = "create table #TimePeriods"
            sql &= " (BeginPeriod smalldatetime null,"
            sql &= " EndPeriod smalldatetime null,"
            sql &= " AlreadyCreated char(50) null)"
            d.ExecNonQuery(CommandType.Text, sql, True)

            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@UserKey", UserKey, 0, 0)

            ' The procedure runs on the same open connection, with the company and user parameters
            ' added after the two setup statements.
            Return d.ExecuteDataTable("spLoadTimePeriods")

        End Function

        ''' <summary>
        ''' Exposes the period list for the userKey request parameter within the caller's company. A
        ''' missing userKey is sent as 0.
        ''' </summary>
        Function getTimePeriods(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If initRequest(request, True, False) = False Then
                Return response
            End If

            Dim periodUserKey As Long = u.OverrideBlank(parms("userKey"), 0, "")
            Dim dt As DataTable

            dt = getTimePeriods(periodUserKey, companyKey)
            ' The timePeriods table is added to the response only when it has rows, so an empty
            ' result gives a response without that table.
            If dt.Rows.Count > 0 Then
                addTable(dt, "timePeriods", "")
            End If

            setEndTime()

            Return response

        End Function

        ''' <summary>
        ''' Returns the time entries in the caller's company, joined through their timesheets,
        ''' optionally bounded by work date. The result is a DataTable, or an Exception object when
        ''' the caller lacks the billingusetimesheet right.
        ''' </summary>
        Public Function search(ByVal variables As ASObject)

            Dim sql As String = ""

            If hasRight("billingusetimesheet", True) = False Then
                ' The Exception is returned as the result rather than thrown, so callers must
                ' check the type of what comes back.
                Return New Exception("Missing permisisons. Please contact your Administrator to given the proper perssions.")
            End If

            Dim workDateMin As String = u.OverrideBlank(variables("workDateMin"))
            Dim workDateMax As String = u.OverrideBlank(variables("workDateMax"))

            sql = "SELECT t.*"
            sql &= " FROM tTime t (NOLOCK) INNER JOIN tTimeSheet ts (NOLOCK) ON t.TimeSheetKey = ts.TimeSheetKey"
            sql &= " WHERE ts.CompanyKey = " & companyKey

            ' Without the billingviewalltime right, the results are limited to the caller's own
            ' entries.
            If hasRight("billingviewalltime", True) = False Then
                sql &= " AND t.UserKey = " & userKey
            End If

            If workDateMin.Length > 0 Then
                ' The date bounds are parsed with CDate and written in the yyyyMMdd HH:mm:ss
                ' invariant format. For example, a minimum of midnight on a given day includes
                ' every entry from that day onward.
                sql &= " AND WorkDate >= '" & CDate(workDateMin).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"

            End If

            If workDateMax.Length > 0 Then
                sql &= " AND WorkDate <= '" & CDate(workDateMax).ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'"

            End If

            d.RemoveParameters(False)
            Return d.ExecuteDataTable(CommandType.Text, sql)


        End Function
    End Class
End Namespace
