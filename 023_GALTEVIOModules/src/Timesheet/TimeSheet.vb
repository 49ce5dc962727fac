' Serves remote requests for timesheets and time entries, and supplies the import validation rules
' for time data. Each request handler starts with initRequest, reads its inputs from parms, runs
' stored procedures or SQL text, adds result tables to response and calls setEndTime on its normal
' path. Timesheet status moves between codes 1 to 4 in changeStatus, which logs them as
' unapproved, submitted, rejected and approved, and getEditStatus turns status and rights into
' view and edit permission. importTimeEntry drives updateTimeEntry, changeStatus and
' deleteTimeEntry on this same instance, so those calls share its parms, response and error state.
' copyTimesheet and getTimePeriods stage rows in SQL Server temporary tables that later steps read
' on the same session.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Timesheet
''' <summary>
''' Implementing IValidation supplies prepImport and validateData, both of which branch on
''' fieldScope: fSimple holds header values such as UserKey and Approved, and any other scope
''' handles the time fields of each detail row.
''' </summary>
Public Class Timesheet
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "Timesheet"

    ''' <summary>
    ''' Returns the single time entry named by parms("timeKey") as table tTime; the value is cast to
    ''' Guid with CType, not parsed from text.
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response it prepared is returned unchanged; every request
        ' handler in this class opens with this guard.
        If Not initRequest(request, True) Then Return response

        Dim timeKey As Guid
        Dim dt As DataTable

        timeKey = CType(parms("timeKey"), Guid)

        d.RemoveParameters()
        d.AddParameter("@TimeKey", timeKey)
        dt = d.ExecuteDataTable("sptTimeGet")
        addTable(dt, "tTime")

        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Resolves imported codes to entity keys and checks formats and ranges, adding row errors
    ''' instead of stopping at the first problem. In the header scope it finds the user and copies
    ''' UserKey and Approved onto every detail row; the detail branch then reads those copies for
    ''' the project lookup and for the billed-on-approved rule. Returns False when any row error has
    ''' been recorded.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport
        Dim f As New Functions

        With validation
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.fSimple Then
                Dim userKey As Long
                ' UserKey is matched by user ID first; when that yields 0, validUser retries with
                ' more arguments. The resolved key, even 0, is stored and pushed to every detail
                ' row.
                userKey = f.validUserID(.companyKey, .getFieldValue("UserKey"), -1)
                If userKey = 0 Then userKey = f.validUser(.companyKey, .getFieldValue("UserKey"), -1, -1, 0)
                .setEntityKey("UserKey", userKey)
                .setValueOnEveryDetailRow("UserKey", userKey)

                ' Approved is copied down only when it passes validBoolean, so an invalid header
                ' value leaves the detail rows without it for the DateBilled check below.
                If .validBoolean("Approved", 1) Then
                    .setValueOnEveryDetailRow("Approved", .getFieldValue("Approved", 1))
                End If

            Else
                '   No required fields. 
                .validDate("WorkDate")
                .validNumber("ActualRate")
                ' Zero hours are allowed only with a comment: ActualHours 0 with empty Comments
                ' gives a row error, while 0 hours with any comment passes. The check only runs
                ' when ActualHours is a valid number.
                If .validNumber("ActualHours") Then
                    Dim hours As Double = .getFieldValue("ActualHours", 0.0#)
                    If hours = 0.0# And .getFieldValue("Comments").Length = 0 Then
                        .addRowError("Comments are required when the Actual Hours are 0")
                    End If
                End If
                .validDateTime("StartTime")
                .validDateTime("EndTime")

                Dim projectKey As Long
                ' The project lookup gets the row's UserKey, which the header branch copied down,
                ' with 0 when absent; the resolved projectKey is then passed to the task lookup.
                projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .getFieldValue("UserKey", 0), 0, -1, 1, 0)
                .setEntityKey("ProjectKey", projectKey)
                .setEntityKey("TaskKey", f.ValidTask(projectKey, .getFieldValue("TaskKey"), 2, -1))
                .setEntityKey("ServiceKey", f.validService(.companyKey, .getFieldValue("ServiceKey"), -1))

                .validLength("Comments", 2000)

                ' RateLevel is range-checked only when the column exists and holds a valid number;
                ' for example 0 or 6 adds the error, while 1 through 5 pass.
                If .validNumber("RateLevel", 0) And .columnExists("RateLevel") Then
                    Dim levelValue As Integer = .getFieldValue("RateLevel")
                    If levelValue < 1 Or levelValue > 5 Then
                        .addRowError("Rate Level must be between 1 and 5")
                    End If
                End If

                .validDate("DateBilled")
                ' A billed row, meaning non-blank DateBilled, needs a non-zero Approved value; a
                ' blank Approved becomes 0 through OverrideBlank and raises the error.
                If .columnExists("DateBilled") AndAlso OverrideBlank(.getFieldValue("DateBilled")).Length > 0 And OverrideBlank(.getFieldValue("Approved"), 0, "") = 0 Then
                    .addRowError("Time entries marked as billed may only be on approved Timesheets")
                End If

                .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1))
                .setEntityKey("TitleKey", f.validTitle(.companyKey, .getFieldValue("TitleKey"), -1))

            End If

            ' Every check above runs before this point, so one row can collect several errors; any
            ' of them makes the result False.
            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Applies required-field rules. The header scope needs only UserKey. Detail rows take their
    ''' required fields from the preference row for the company and the row's user, fall back to a
    ''' fixed set when no row is found, and always need WorkDate.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData

        With validation
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.fSimple Then
                .required("UserKey")
            Else
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", .companyKey)
                ' Preferences are looked up per row with the row's UserKey, so rows for different
                ' users can have different required fields.
                d.AddParameter("@UserKey", .getFieldValue("UserKey"))
                Dim dr As DataRow
                dr = d.ExecuteDataRow("sptPreferenceGetWJ")

                ' When a preference row came back, each flag is read through OverrideBlank, so a
                ' null flag counts as 0 and requires nothing.
                If Not CInt(d.Populated) = 0 Then
                    If OverrideBlank(dr("RequireCommentsOnTime"), 0, "") = 1 Then
                        .required("Comments")
                    End If

                    If OverrideBlank(dr("RequireUserTimeDetails"), 0, "") = 1 Then
                        .required("StartTime")
                        .required("EndTime")
                    End If

                    If OverrideBlank(dr("ReqProjectOnTime"), 0, "") = 1 Then
                        .required("ProjectKey")
                        .required("TaskKey")
                    End If

                    If OverrideBlank(dr("ReqServiceOnTime"), 0, "") = 1 Then
                        .required("ServiceKey")
                    End If

                Else
                    ' Without a preference row, Comments, ProjectKey, TaskKey and ServiceKey are
                    ' all required, but StartTime and EndTime are not.
                    .required("Comments")
                    .required("ProjectKey")
                    .required("TaskKey")
                    .required("ServiceKey")

                End If

                ' WorkDate is required in both cases; updateTimeEntry uses the work date to find
                ' the timesheet when no timesheet key is given.
                .required("WorkDate")

            End If

            Return Not .rowErrorsExist

        End With
    End Function

#End Region
#Region "Time Periods"

    ''' <summary>
    ''' Returns the timesheet periods for a user from spLoadTimePeriods, after dropping and creating
    ''' the #TimePeriods table with BeginPeriod, EndPeriod and AlreadyCreated columns. The
    ''' procedure's result table is returned as it comes, and AutoCloseConnection is left False when
    ''' this method ends.
    ''' </summary>
    Public Function getTimePeriods(ByVal UserKey As Long, ByVal CompanyKey As Long) As DataTable

        Dim createSql As String

        createSql = "if exists (select * from sysobjects where name = '#TimePeriods') drop table #TimePeriods"
        d.RemoveParameters()
        ' A # table is a SQL Server local temporary table that exists only on the session that
        ' created it, so the create statement and spLoadTimePeriods must run on the same session.
        d.AutoCloseConnection = False
        d.ExecNonQuery(CommandType.Text, createSql)

        createSql = "create table #TimePeriods"
        createSql &= " (BeginPeriod smalldatetime null,"
        createSql &= " EndPeriod smalldatetime null,"
        createSql &= " AlreadyCreated char(50) null)"
        d.ExecNonQuery(CommandType.Text, createSql)

        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@UserKey", UserKey)

        getTimePeriods = d.ExecuteDataTable("spLoadTimePeriods")

    End Function

    ''' <summary>
    ''' Takes userKey from parms, 0 when blank, and the session's companyKey; the timePeriods table
    ''' is added only when at least one period came back, so the client must allow it to be absent.
    ''' </summary>
    Public Function getTimePeriods(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim userKey As Long
        userKey = OverrideBlank(parms("userKey"), 0)

        Dim dt As DataTable
        dt = Me.getTimePeriods(userKey, Me.companyKey)
        If dt.Rows.Count > 0 Then Me.addTable(dt, "timePeriods")
        Me.setEndTime()

        Return response
    End Function

#End Region
#Region "TimeSheet Table"

    Public Function getUnapprovedTimeSheet(ByVal WorkDate As DateTime, ByVal UserKey As Long, ByVal CompanyKey As Long) As Long

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@UserKey", UserKey)
        d.AddParameter("@Date", WorkDate)
        d.AddIdentity("@TimeSheetKey")
        d.ExecNonQuery("sptTimeSheetGetByDate")

        getUnapprovedTimeSheet = CLng(d.GetIdentity("@TimeSheetKey"))

        If d.ReturnValue < 0 Then
            getUnapprovedTimeSheet = d.ReturnValue
            Return getUnapprovedTimeSheet
        End If
    End Function

    ''' <summary>
    ''' Returns the timesheet header from sptTimeSheetGet; callers read its first row for UserKey,
    ''' Status and the Billed, WipPost, RegisteredUser and Paid flags.
    ''' </summary>
    Public Function getTimesheet(ByVal TimeSheetKey As Long) As DataTable

        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", TimeSheetKey)
        getTimesheet = d.ExecuteDataTable("sptTimeSheetGet")

    End Function

    ''' <summary>
    ''' Loads a timesheet header, its time entries and the services usable for it. When no header
    ''' row is found the handler returns at once, without entries, services or setEndTime. tTime and
    ''' tService are added only when they hold rows.
    ''' </summary>
    Public Function getTimesheet(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim timesheetKey As Long

        timesheetKey = OverrideBlank(parms("timesheetKey"), 0)

        Dim dt As DataTable
        Dim dtd As DataTable

        dt = getTimesheet(timesheetKey)
        If dt.Rows.Count > 0 Then
            Me.addTable(dt, "tTimeSheet")
        Else
            Return response
        End If

        dtd = getTimesheetEntries(timesheetKey)
        If dtd.Rows.Count > 0 Then Me.addTable(dtd, "tTime")

        d.RemoveParameters()
        ' The service list depends on the timesheet owner's right, not the caller's: a return of 1
        ' from sptUserGetRight for timeallservices gives every company service, and any other
        ' value limits the list to spGetServiceForUserTime.
        d.AddParameter("@UserKey", dt.Rows(0)("UserKey"))
        d.AddParameter("@RightID", "timeallservices")
        d.ExecNonQuery("sptUserGetRight")

        If d.ReturnValue = 1 Then
            dtd = getServiceForCompany(companyKey)

        Else
            dtd = getServiceForUserTime(companyKey, dt.Rows(0)("UserKey"))
        End If

        If dtd.Rows.Count > 0 Then Me.addTable(dtd, "tService")

        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Runs the same procedure as getData, but takes the key as a string and returns the table
    ''' instead of adding it to a response.
    ''' </summary>
    Public Function getTime(ByVal TimeKey As String) As DataTable

        d.RemoveParameters()
        d.AddParameter("@TimeKey", TimeKey)
        getTime = d.ExecuteDataTable("sptTimeGet")

    End Function

    ''' <summary>
    ''' Returns all time entries of one timesheet through sptTimeGetList; copyTimesheet reads the
    ''' same procedure as a view.
    ''' </summary>
    Public Function getTimesheetEntries(ByVal TimeSheetKey As Long) As DataTable

        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", TimeSheetKey)
        getTimesheetEntries = d.ExecuteDataTable("sptTimeGetList")
    End Function

    ''' <summary>
    ''' Returns the full service list of the company; getTimesheet uses it when the owner holds
    ''' timeallservices.
    ''' </summary>
    Public Function getServiceForCompany(ByVal CompanyKey As Long) As DataTable
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", CompanyKey)
        getServiceForCompany = d.ExecuteDataTable("spGetServiceForCompany")
    End Function

    ''' <summary>
    ''' Returns the services available to one user's time entries; getTimesheet uses it when the
    ''' owner lacks timeallservices.
    ''' </summary>
    Public Function getServiceForUserTime(ByVal CompanyKey As Long, ByVal UserKey As Long) As DataTable

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@UserKey", UserKey)
        getServiceForUserTime = d.ExecuteDataTable("spGetServiceForUserTime")

    End Function

    ''' <summary>
    ''' Fetches the timesheet header and delegates to the DataRow overload; when no row exists it
    ''' returns a status that forbids both viewing and editing, with reason "Timesheet Not Found".
    ''' </summary>
    Public Function getEditStatus(ByVal TimeSheetKey As Long, ByVal s As DBSession) As ASObject
        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", TimeSheetKey)
        Dim dr As DataRow

        dr = d.ExecuteDataRow("sptTimeSheetGet")
        If d.Populated Then
            Return getEditStatus(dr, s)
        Else
            Dim es As New ASObject
            es("Reason") = "Timesheet Not Found"
            es("CanView") = False
            es("CanEdit") = False
            Return es
        End If

    End Function

    ''' <summary>
    ''' Decides CanView, CanEdit and Reason from the header row and the session's rights. Checks run
    ''' in a fixed order and the first match wins: unregistered owner, another company, another
    ''' person's sheet without billingviewalltime, then billed, posted to WIP and on a billing
    ''' worksheet. Only a sheet that passes all of these reaches the matrix of status and rights.
    ''' </summary>
    Public Function getEditStatus(ByVal timesheet As DataRow, ByVal uSession As DBSession) As ASObject
        Dim result As Boolean = False

        Dim timeSheetUserKey As Long
        ' Null Status and ApprovedByKey read as 0; the status codes are those written by
        ' changeStatus, 1 unapproved, 2 submitted, 3 rejected and 4 approved.
        Dim timeSheetStatus As Short = CShort(OverrideNull(timesheet("Status"), 0))
        Dim timeSheetApprovedByKey As Long = OverrideNull(timesheet("ApprovedByKey"), 0)
        Dim rs As New ASObject

        ' A null RegisteredUser counts as not registered, so the sheet stays viewable but
        ' read-only.
        If OverrideNull(timesheet("RegisteredUser"), 0) <> 1 Then
            rs("Reason") = "The person for this timesheet is not a registered user"
            rs("CanView") = True
            rs("CanEdit") = False
        ElseIf timesheet("CompanyKey") <> uSession.CompanyKey Then
            rs("Reason") = "This timesheet is for a person in a different company"
            rs("CanView") = True
            rs("CanEdit") = False
        Else
            timeSheetUserKey = OverrideNull(timesheet("UserKey"), 0)
            ' Owners always pass this check, and others need billingviewalltime; failing it is the
            ' only branch of this overload that sets CanView to False.
            If timeSheetUserKey <> uSession.UserKey And Not uSession.Right("billingviewalltime") Then
                rs("Reason") = "This timesheet is for another person and you do not have the right to see other peoples timesheets"
                rs("CanView") = False
                rs("CanEdit") = False
            Else
                ' Billed, WipPost and BillingDetail each block editing but keep the sheet
                ' viewable; when several are set, the first in this order supplies the Reason.
                If OverrideNull(timesheet("Billed"), 0) = 1 Then
                    rs("Reason") = "Time Entries on this Time Sheet have been billed"
                    rs("CanView") = True
                    rs("CanEdit") = False
                ElseIf OverrideNull(timesheet("WipPost"), 0) = 1 Then
                    rs("Reason") = "Time Entries on this Time Sheet have been posted to WIP"
                    rs("CanView") = True
                    rs("CanEdit") = False
                ElseIf timesheet("BillingDetail") = 1 Then
                    rs("Reason") = "Time Entries on this Time Sheet have been put on a pending billing worksheet"
                    rs("CanView") = True
                    rs("CanEdit") = False
                Else
                    ' From here CanEdit starts True, and each branch of rights either keeps it or
                    ' clears it with a reason.
                    rs("CanView") = True
                    rs("CanEdit") = True
                    ' With billingeditanyone, accteditanytime allows any status; otherwise
                    ' statuses 1, 2 and 3 are editable, and an approved sheet only by the user
                    ' recorded as its approver. Example: status 4, ApprovedByKey 17 and session
                    ' user 17 stays editable, while session user 18 gets the approved message.
                    If uSession.Right("billingeditanyone") Then
                        If uSession.Right("accteditanytime") Then
                            result = True
                        ElseIf timeSheetStatus = 1 Or timeSheetStatus = 3 Or timeSheetStatus = 2 Or timeSheetApprovedByKey = uSession.UserKey Then
                            result = True
                        Else
                            rs("CanEdit") = False
                            rs("Reason") = "This timesheet is approved and you do not have the right to edit it"
                        End If
                    Else
                        ' Without billingeditanyone but with accteditanytime, a sheet of any
                        ' status is editable, but only the user's own.
                        If uSession.Right("accteditanytime") Then
                            If timeSheetUserKey = uSession.UserKey Then
                                result = True
                            Else
                                rs("CanEdit") = False
                                rs("Reason") = "You are only allowed to edit your own timesheets"
                            End If
                        Else
                            ' With neither right, a user may edit only their own sheet in status 1
                            ' or 3. A reason is set only for status 2 or 4, so for example another
                            ' user's status 1 sheet, visible through billingviewalltime, comes
                            ' back with CanEdit False and no Reason key.
                            If timeSheetUserKey = uSession.UserKey And (timeSheetStatus = 1 Or timeSheetStatus = 3) Then
                                result = True
                            Else
                                rs("CanEdit") = False
                                If timeSheetStatus = 2 Then
                                    rs("Reason") = "This timesheet has been sent for approval"
                                ElseIf timeSheetStatus = 4 Then
                                    rs("Reason") = "This timesheet is approved and you do not have the right to edit it"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return rs
    End Function

    ''' <summary>
    ''' Sets a timesheet to the status in parms, 1 when blank, through sptTimeSheetUpdateStatus,
    ''' then logs the change and sends mail for submit and reject. Without a timesheet key it
    ''' resolves the caller's sheet for workDate. The header is read before the update, so names and
    ''' emails are those on record at that moment. A negative procedure code adds an error and
    ''' returns before any log or mail, and importTimeEntry calls this with status 4 to approve
    ''' imported sheets.
    ''' </summary>
    Public Function changeStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim helpers As New Functions
        Dim session As New DBSession
        ' The session is loaded for the caller; its UserKey is sent as @Approver and its Culture
        ' formats the dates in the log messages.
        session.Load("user", Me.userKey)

        Dim timesheetKey As Long = OverrideBlank(parms("timesheetKey"), 0)
        Dim status As Short = OverrideBlank(parms("status"), 1)
        ' Comments are cut to 300 characters to match @ApprovalComments, declared VarChar 300
        ' below.
        Dim comments As String = Left(OverrideNull(parms("comments")), 300)
        Dim approverEmail As String = ""
        Dim approverName As String = ""
        Dim approverKey As Long = 0
        Dim userEmail As String = ""
        Dim userName As String = ""
        Dim userKey As Long = 0
        Dim projectRollup As Integer = OverrideBlank(parms("doProjectRollup"), 1)
        ' An explicit emailTimeSubmittal parameter decides whether mail is sent; when the key is
        ' missing, the company preference decides.
        Dim emailTimeSubmittal As Boolean = (OverrideBlank(parms("emailTimeSubmittal"), 0) <> 0)
        Dim message As String = ""

        If timesheetKey = 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", Me.userKey)
            ' Without a key, the caller's own sheet for workDate is looked up, using today's date
            ' as a short date string when workDate is blank; a result of 0 ends the request with
            ' an error.
            d.AddParameter("@Date", SqlDbType.SmallDateTime, 16, OverrideBlank(parms("workDate"), Now.ToShortDateString))
            d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptTimeSheetGetByDate")

            timesheetKey = OverrideNull(d.GetParameterValue("@TimeSheetKey"), 0)
            If timesheetKey = 0 Then
                Me.appendError("The correct timesheet could not be found or created")
                Return setResponse()
            End If
        End If

        ' Contains tests for the key, not its value, so a client that sends emailTimeSubmittal 0
        ' turns off mail even when the preference turns it on.
        If Not parms.Contains("emailTimeSubmittal") Then
            Dim pref As DataRow = helpers.GetPreferenceRow(Me.companyKey)
            emailTimeSubmittal = DBBool(pref.Item("EmailTimeSubmittal"))
        End If

        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, timesheetKey)
        ' userKey, the names and both email addresses below come from this row, read before the
        ' status is changed.
        Dim dataTimeSheet As DataRow = d.ExecuteDataRow("sptTimeSheetGet")

        userKey = dataTimeSheet.Item("UserKey")
        userEmail = OverrideNull(dataTimeSheet.Item("UserEmail"))
        userName = OverrideNull(dataTimeSheet.Item("UserName"))
        approverEmail = OverrideNull(dataTimeSheet.Item("ApproverEmail"))
        approverName = OverrideNull(dataTimeSheet.Item("ApproverName"))
        approverKey = OverrideNull(dataTimeSheet.Item("ApproverKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@Approver", session.UserKey)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, timesheetKey)
        d.AddParameter("@Status", status)
        d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBValue(comments))
        d.AddParameter("@DoProjectRollup", projectRollup)
        d.ExecNonQuery("sptTimeSheetUpdateStatus")

        ' Negative codes are mapped to messages: -1 means unverified time is blocked by
        ' preference, -2 means unverified time could not be marked verified, -101 means minimum
        ' daily hours were not met, and any other negative code gets the generic message. This
        ' path returns response without calling setEndTime.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    Me.appendError("Unverified time entries exist on this timesheet, and your company preference prevents approval with unverified time")
                Case -2
                    Me.appendError("Unverified time entries on this timesheet could not be marked as verified because they were missing either time detail or comments")
                Case -101
                    Me.appendError("The minimum number of hours have not been entered on one or more days")
                Case Else
                    Me.appendError("The status was not changed")
            End Select

            Return response
        End If

        ' Only statuses 1 to 4 have follow-up actions; any other value is stored with no log entry
        ' or mail.
        Select Case status
            Case 1
                helpers.LogEvent(session, "Time Sheet", timesheetKey, "Unapproved", 0, "Timesheet for " & userName & " was unapproved.", userName)
            Case 2
                ' The log text depends on the header dates: two present and different dates give a
                ' range, equal dates give the form "Daily time sheet <date> for <name> was
                ' submitted for approval.", and a missing date gives the plain form.
                If Not IsDBNull(dataTimeSheet.Item("StartDate")) Then
                    If Not IsDBNull(dataTimeSheet.Item("EndDate")) Then
                        If Not DateTime.Equals(CDate(OverrideBlank(dataTimeSheet.Item("StartDate"))), CDate(OverrideBlank(dataTimeSheet.Item("EndDate")))) Then
                            message = "Time sheet starting " & FormatDate(OverrideBlank(dataTimeSheet.Item("StartDate")), session.Culture) & " to " & FormatDate(OverrideBlank(dataTimeSheet.Item("EndDate")), session.Culture) & " for " & userName & " was submitted for approval."
                        Else
                            message = "Daily time sheet " & FormatDate(OverrideBlank(dataTimeSheet.Item("StartDate")), session.Culture) & " for " & userName & " was submitted for approval."
                        End If
                    Else
                        message = "Time sheet for " & userName & " was submitted for approval."
                    End If
                Else
                    message = "Time sheet for " & userName & " was submitted for approval."
                End If

                'Opt in Tardiness tracking
                setTimeSheetTardiness(timesheetKey)

                ' Tardiness is recorded before this log entry. setTimeSheetTardiness only fills
                ' OnTime while it is still null, so submitting a rejected sheet again keeps the
                ' first result.
                helpers.LogEvent(session, "Time Sheet", timesheetKey, "Submitted", 0, message, userName)

                ' The approver is mailed only when their address passes ValidateEMail, differs
                ' from the submitter's, and emailTimeSubmittal is on; the mail goes out from the
                ' submitter's address.
                If ValidateEMail(approverEmail) And approverEmail <> userEmail And emailTimeSubmittal = True Then
                    Dim s As SMTP = New SMTP(Me.companyKey)
                    With s
                        .Body = "A time sheet has been submitted for your approval by " & userName
                        .From = userEmail
                        .Subject = "A time sheet has been submitted for your approval"
                        .AddTo(approverEmail)
                        .SendMail()
                    End With
                End If

            Case 3
                If Not IsDBNull(dataTimeSheet.Item("StartDate")) Then
                    If Not IsDBNull(dataTimeSheet.Item("EndDate")) Then
                        If Not DateTime.Equals(CDate(OverrideBlank(dataTimeSheet.Item("StartDate"))), CDate(OverrideBlank(dataTimeSheet.Item("EndDate")))) Then
                            message = "Time sheet starting " & FormatDate(OverrideBlank(dataTimeSheet.Item("StartDate")), session.Culture) & " to " & FormatDate(OverrideBlank(dataTimeSheet.Item("EndDate")), session.Culture) & " for " & userName & " was rejected."
                        Else
                            message = "Daily time sheet " & FormatDate(OverrideBlank(dataTimeSheet.Item("StartDate")), session.Culture) & " for " & userName & " was rejected."
                        End If
                    Else
                        message = "Time sheet for " & userName & " was rejected."
                    End If
                Else
                    message = "Time sheet for " & userName & " was rejected."
                End If

                helpers.LogEvent(session, "Time Sheet", timesheetKey, "Rejected", 0, message, userName)

                ' Rejection mail goes to the timesheet owner from the approver's address, with a
                ' body built from emailtimesheet.aspx for Action=3. A False from GetBodyFromPage
                ' adds an error, and any exception is discarded; either way the rejection already
                ' stored stands.
                Try
                    If ValidateEMail(userEmail) Then
                        Dim s As SMTP = New SMTP(Me.companyKey)
                        With s
                            If .GetBodyFromPage(Me.companyKey, "time", BuildLink("emailtimesheet.aspx", "Action=3&CompanyKey=" & Me.companyKey & "&UserKey=" & userKey & "&TimeSheetKey=" & timesheetKey)) Then
                                .From = approverEmail
                                .Subject = "Your timesheet has been rejected"
                                .AddTo(userEmail)
                                .SendMail()
                            Else
                                appendError("There was a problem sending the email")
                            End If
                        End With
                    End If
                Catch ex As Exception
                End Try
            ' Approval only writes the log entry; no mail is sent.
            Case 4
                If Not IsDBNull(dataTimeSheet.Item("StartDate")) Then
                    If Not IsDBNull(dataTimeSheet.Item("EndDate")) Then
                        If Not DateTime.Equals(CDate(OverrideBlank(dataTimeSheet.Item("StartDate"))), CDate(OverrideBlank(dataTimeSheet.Item("EndDate")))) Then
                            message = "Time sheet starting " & FormatDate(OverrideBlank(dataTimeSheet.Item("StartDate")), session.Culture) & " to " & FormatDate(OverrideBlank(dataTimeSheet.Item("EndDate")), session.Culture) & " for " & userName & " was approved."
                        Else
                            message = "Daily time sheet " & FormatDate(OverrideBlank(dataTimeSheet.Item("StartDate")), session.Culture) & " for " & userName & " was approved."
                        End If
                    Else
                        message = "Time sheet for " & userName & " was approved."
                    End If
                Else
                    message = "Time sheet for " & userName & " was approved."
                End If

                helpers.LogEvent(session, "Time Sheet", timesheetKey, "Approved", 0, message, userName)
        End Select

        ' Every status that passed the update reaches this point, including values with no
        ' follow-up action.
        setEndTime()

        Return response
    End Function

    'Sets the OnTime column
    Private Sub setTimeSheetTardiness(ByVal timeSheetKey As Long)
        ' Works out whether a submitted timesheet was on time and stores OnTime as 1 or 0. The
        ' deadline is EndDate plus LateEnteredDays, 1 when unset, at the time of day in
        ' LateEnteredHours, moved forward past Saturday and Sunday. The submission time is
        ' converted to the user's local time before the comparison.
        Dim submitted As DateTime, lateBy As DateTime, lateByHours As DateTime
        Dim timeOffset As Long, lateEnteredDays As Long, maxHours As DateTime

        ' The WHERE clause limits the work to sheets whose OnTime is still null and whose
        ' DateSubmitted is set, so the value is computed once. Because of the left join, a company
        ' without a tTimeOption row still gets a row, with the isnull fallback for the time of
        ' day.
        Dim sql As String = "select ts.DateSubmitted, ts.EndDate, u.TimeZoneIndex, opt.LateEnteredDays, isnull(opt.LateEnteredHours, '2017-09-20 08:30:00.000') as LateEnteredHours "
        sql &= " from tTimeSheet ts (nolock) "
        sql &= " inner join tUser u (nolock) on ts.UserKey = u.UserKey "
        sql &= " left outer join tTimeOption opt (nolock) on ts.CompanyKey = opt.CompanyKey "
        sql &= " where ts.TimeSheetKey = " & timeSheetKey
        sql &= " and ts.OnTime is null "
        sql &= " and ts.DateSubmitted is not null "

        Try
            d.RemoveParameters()
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

            If d.Populated Then
                ' No row, or a DateSubmitted that reads as empty, leaves OnTime untouched.
                If OverrideNull(dr("DateSubmitted"), "").Length = 0 Then Exit Sub
                submitted = dr("DateSubmitted")
                lateBy = dr("EndDate")
                ' A null TimeZoneIndex falls back to a fixed default index, which is passed to
                ' ToLocalTime below.
                timeOffset = OverrideNull(dr("TimeZoneIndex"), 35)
                lateEnteredDays = OverrideNull(dr("LateEnteredDays"), 1)
                lateByHours = dr("LateEnteredHours")
            Else
                Exit Sub
            End If

            submitted = ToLocalTime(submitted, timeOffset)
            lateBy = DateAdd(DateInterval.Day, lateEnteredDays, lateBy)
            ' Only the hour and minute of LateEnteredHours are used, and its date part is dropped.
            ' Example: EndDate on a Friday, LateEnteredDays 1 and a time of 17:00 give Saturday
            ' 17:00, which the loop below moves to Monday 17:00.
            maxHours = New DateTime(lateBy.Year, lateBy.Month, lateBy.Day, lateByHours.Hour, lateByHours.Minute, 0, 0)

            ' Weekday counts Sunday as day 1 by default, so 7 is Saturday and 1 is Sunday; the
            ' loop adds whole days until a weekday is reached and keeps the time of day.
            If Weekday(maxHours) = 7 Or Weekday(maxHours) = 1 Then
                Do Until Weekday(maxHours) <> 7 And Weekday(maxHours) <> 1
                    maxHours = DateAdd(DateInterval.Day, 1, maxHours)
                Loop

            End If

            ' DateDiff in minutes from submission to deadline is negative when the sheet came in
            ' after the deadline, giving OnTime 0; a submission in the deadline minute itself
            ' counts as on time.
            If DateDiff(DateInterval.Minute, submitted, maxHours) < 0 Then
                sql = "update tTimeSheet set OnTime = 0 where TimeSheetKey = " & timeSheetKey

            Else
                sql = "update tTimeSheet set OnTime = 1 where TimeSheetKey = " & timeSheetKey

            End If

            ' Any exception in this method is caught and ignored, which leaves OnTime null, so the
            ' next submission tries again; changeStatus carries on either way.
            d.ExecNonQuery(CommandType.Text, sql)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Imports a header and its inserted time lines in one pass. Each line is saved through
    ''' updateTimeEntry, and extra columns are then written with a direct UPDATE. The timesheets
    ''' touched are approved when the header says so, and the projects touched are rolled up. An
    ''' error on any line skips both the approval and the rollup and deletes the entries created in
    ''' this call; one RemoteObjectRequest is reused, with its params cleared before each nested
    ''' call.
    ''' </summary>
    Public Function importTimeEntry(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim requestFunction As RemoteObjectRequest
        Dim responseFunction As ASObject
        ' The header's Approved flag applies to every timesheet the import touches.
        Dim timesheetIsApproved As Boolean = CBool(parms("header")("Approved"))
        ' timesheets maps each timesheet key to the approval flag, newKeys maps each saved entry
        ' key to its timesheet key for rollback, and projects collects distinct project keys for
        ' the rollup.
        Dim timesheets As New Hashtable
        Dim newKeys As New Hashtable
        Dim projects As New Hashtable
        Dim errors As New ArrayList
        Dim titleKey As Long = 0
        Dim departmentKey As Long = 0

        Dim userRow As DataRow
        Dim optionalUpdate As String = ""

        requestFunction = New RemoteObjectRequest(Me.companyKey, Me.userKey)

        For Each entry As ASObject In parms("lines")("insertedItems")
            requestFunction.clearParams()
            requestFunction.addParam("timeEntry", entry)
            ' Only timeEntry is passed, so updateTimeEntry finds the timesheet from the entry's
            ' WorkDate and UserKey and runs its timesheet checks again for every line.
            responseFunction = updateTimeEntry(requestFunction)

            Dim timesheetKey As Long = OverrideBlank(responseFunction("timesheetKey"), 0)
            ' The key is the new Guid string when an entry was created, and otherwise the line's
            ' own TimeKey; Hashtable.Add throws ArgumentException when a key repeats.
            newKeys.Add(OverrideBlank(responseFunction("newKey"), entry("TimeKey").ToString), timesheetKey)

            Dim projectKey As Long = OverrideBlank(entry("ProjectKey"), 0)
            optionalUpdate = ""


            ' Errors are read right after the nested call on this instance; each one is tagged
            ' with the line's TimeKey and the entity tTime so the client can place it.
            If Me.errorsExist Then
                For Each ex As ASObject In responseFunction("errors")
                    ex("rowIndex") = entry("TimeKey")
                    ex("entity") = "tTime"
                    errors.Add(ex)
                Next
            Else

                ' optionalUpdate collects SET clauses for values that sptTimeInsert does not
                ' receive. A billed line copies ActualHours to BilledHours, clears InvoiceLineKey
                ' and stamps @DateBilled, and with no explicit rate BilledRate follows the stored
                ' ActualRate. Example: DateBilled set, ActualRate blank, TitleKey 5 and a user row
                ' with DepartmentKey 0 give "BilledHours = ActualHours, InvoiceLineKey = 0,
                ' DateBilled = @DateBilled, BilledRate = ActualRate, TitleKey = 5".
                If OverrideBlank(entry("DateBilled")).Length > 0 Then
                    optionalUpdate &= "BilledHours = ActualHours, InvoiceLineKey = 0, DateBilled = @DateBilled"

                    If OverrideBlank(entry("ActualRate")).Length = 0 Then
                        optionalUpdate &= ", BilledRate = ActualRate"

                    End If
                End If

                ' An explicit rate overrides the stored one and, on billed lines, also sets
                ' BilledRate to the same number; a comma goes before each new clause only when
                ' text is already present.
                If OverrideBlank(entry("ActualRate")).Length > 0 Then
                    If optionalUpdate.Length > 0 Then optionalUpdate &= ", "
                    optionalUpdate &= "ActualRate = " & OverrideBlank(entry("ActualRate"), 0.0#, "", 2).ToString

                    If OverrideBlank(entry("DateBilled")).Length > 0 Then
                        optionalUpdate &= ", BilledRate = " & OverrideBlank(entry("ActualRate"), 0.0#, "", 2).ToString

                    End If
                End If


                ' TitleKey and DepartmentKey come from the line when positive, and otherwise from
                ' the user row. userRow is fetched once, with the UserKey of the first line that
                ' needs it, and reused for every later line.
                If OverrideBlank(entry("TitleKey"), 0) > 0 Then
                    titleKey = OverrideBlank(entry("TitleKey"), 0)
                Else
                    If userRow Is Nothing Then
                        userRow = f.GetUserRow(entry("UserKey"))
                    End If

                    titleKey = OverrideBlank(userRow("TitleKey"), 0)

                End If

                ' When neither source gives a positive key, no clause is added and the column
                ' keeps the value sptTimeInsert gave it.
                If titleKey > 0 Then
                    If optionalUpdate.Length > 0 Then optionalUpdate &= ", "
                    optionalUpdate &= "TitleKey = " & titleKey.ToString

                End If

                If OverrideBlank(entry("DepartmentKey"), 0) > 0 Then
                    departmentKey = OverrideBlank(entry("DepartmentKey"), 0)
                Else
                    If userRow Is Nothing Then
                        userRow = f.GetUserRow(entry("UserKey"))
                    End If

                    departmentKey = OverrideBlank(userRow("DepartmentKey"), 0)

                End If

                If departmentKey > 0 Then
                    If optionalUpdate.Length > 0 Then optionalUpdate &= ", "
                    optionalUpdate &= "DepartmentKey = " & departmentKey.ToString

                End If


                ' The UPDATE targets responseFunction("newKey"), the entry just saved; @DateBilled
                ' is added only when a clause refers to it.
                If optionalUpdate.Length > 0 Then
                    d.RemoveParameters()
                    If OverrideBlank(entry("DateBilled")).Length > 0 Then
                        d.AddParameter("@DateBilled", OverrideBlank(entry("DateBilled"), Me.Today.ToShortDateString))
                    End If

                    d.AddParameter("@TimeKey", OverrideBlank(responseFunction("newKey")))

                    d.ExecNonQuery(CommandType.Text, ("UPDATE tTime SET " & optionalUpdate & " WHERE TimeKey = @TimeKey"), True)

                End If

                ' The first flag stored for a timesheet is kept, and every line carries the same
                ' header flag.
                If Not timesheets.ContainsKey(timesheetKey) Then
                    timesheets.Add(timesheetKey, timesheetIsApproved)
                End If

                If projectKey > 0 Then
                    If Not projects.ContainsKey(projectKey) Then
                        projects.Add(projectKey, 0)
                    End If
                End If
            End If
        Next

        ' Approval runs only when no line failed: each timesheet flagged as approved goes through
        ' changeStatus with status 4, and any errors it reports join the list.
        If errors.Count = 0 Then

            For Each sheet As DictionaryEntry In timesheets
                If OverrideBlank(sheet.Value, True, "") Then
                    requestFunction.clearParams()
                    requestFunction.addParam("timesheetKey", sheet.Key)
                    requestFunction.addParam("status", 4)
                    responseFunction = changeStatus(requestFunction)

                    If Me.errorsExist Then
                        For Each ex As ASObject In responseFunction("errors")
                            errors.Add(ex)
                        Next
                    End If
                End If
            Next

        End If

        ' Project keys are joined with "|", so keys 12 and 40 give "12|40" in Hashtable
        ' enumeration order, and the list is passed to ProjectManager.rollupProjects with tranType
        ' 1. The call is made even when no project was touched, with an empty list.
        If errors.Count = 0 Then
            Dim projectQuery As String = ""
            Dim manager As New ProjectManager

            For Each project As DictionaryEntry In projects
                If projectQuery.Length > 0 Then
                    projectQuery &= "|"
                End If

                projectQuery &= project.Key.ToString
            Next

            requestFunction.clearParams()
            requestFunction.addParam("projectKeys", projectQuery)
            requestFunction.addParam("tranType", 1)
            responseFunction = manager.rollupProjects(requestFunction)
        End If

        ' On any error, the entries created in this call are deleted. Only keys that are not
        ' numeric and have a positive timesheet key qualify: a new Guid string does, while a
        ' line's own key such as "-1", kept when no entry was created, is numeric and skipped.
        If errors.Count > 0 Then
            For Each newKey As DictionaryEntry In newKeys
                If newKey.Value > 0 And Not IsNumeric(newKey.Key.ToString) Then
                    requestFunction.clearParams()
                    requestFunction.addParam("timesheetKey", newKey.Value)
                    requestFunction.addParam("timeKey", newKey.Key)
                    responseFunction = deleteTimeEntry(requestFunction)
                End If
            Next
            response("errors") = errors
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves one time entry. It finds or checks the timesheet, then inserts a new entry through
    ''' sptTimeInsert or updates an existing one through sptTimeUpdateGrid. Per-row fields carry the
    ''' updateColumn suffix, so one entry object can hold several sets of values; updateColumn "3"
    ''' reads WorkDate3, ActualHours3 and TimeKey3. The response carries timesheetKey, newKey after
    ''' an insert, and timesheetError when the timesheet itself blocks the change.
    ''' </summary>
    Public Function updateTimeEntry(ByVal request As ASObject) As ASObject
        Dim firstUpdate, getKey As Boolean
        Dim timesheetKey, userKey As Long
        Dim updateColumn As String
        Dim timeEntry As ASObject
        Dim projectKey, projectNumber, projectName, taskKey, taskID, taskName As String
        Dim timeKey As String
        Dim actualHours As Double
        Dim comments, errorList As String
        Dim serviceKey As Long

        If Not initRequest(request, True) Then Return response

        ' firstUpdate defaults to True and turns on the timesheet checks; getKey forces a lookup
        ' by work date even when a key was sent, and later sets @MobileUpdate to 1.
        firstUpdate = OverrideBlank(parms("firstUpdate"), True)
        getKey = OverrideBlank(parms("getKey"), False)
        timesheetKey = OverrideBlank(parms("timesheetKey"), 0)
        userKey = OverrideBlank(parms("userKey"), 0)
        updateColumn = OverrideBlank(parms("updateColumn"), "")
        timeEntry = parms("timeEntry")

        ' The user comes from parms, or else from the entry; the firstUpdate branch replaces it
        ' with the timesheet's owner.
        If userKey = 0 Then userKey = OverrideBlank(timeEntry("UserKey"), 0)

        'Check for existing timesheet for this person on this date
        If timesheetKey = 0 Or getKey Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", userKey)
            ' The lookup uses the suffixed WorkDate, so each value set can land on its own
            ' timesheet.
            d.AddParameter("@Date", SqlDbType.SmallDateTime, 16, DBDateValue(timeEntry("WorkDate" & updateColumn), False))
            d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptTimeSheetGetByDate")

            timesheetKey = OverrideNull(d.GetParameterValue("@TimeSheetKey"), 0)
            If timesheetKey = 0 Then
                Me.appendError("The correct timesheet could not be found or created")
                Return setResponse()
            End If
        End If

        ' timesheetKey is put on the response before any check, so callers get it even when an
        ' error follows.
        response("timesheetKey") = timesheetKey

        If firstUpdate Then
            d.RemoveParameters()
            d.AddParameter("@TimeSheetKey", timesheetKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptTimeSheetGet")
            ' The entry is saved for the timesheet's owner, whichever user was sent.
            userKey = dr("UserKey")

            ' These checks accumulate, so every reason that applies is reported, and
            ' timesheetError tells the caller that the sheet, not the entry, is the problem. An
            ' approved sheet, status 4, stays writable only when the caller holds accteditanytime.
            If OverrideNull(dr("Billed"), 0) = 1 Then
                Me.appendError("The timesheet can not be updated because it has been billed")
            End If

            If OverrideNull(dr("WipPost"), 0) = 1 Then
                Me.appendError("The timesheet can not be updated because it has been posted to WIP")
            End If

            If dr("RegisteredUser") = 0 Then
                Me.appendError("The timesheet can not be updated because either the user is not active, does not have a user id and/or has a client/vendor login")
            End If

            If dr("Paid") = 1 Then
                Me.appendError("The timesheet can not be updated because time entries are on a vendor invoice")
            End If

            If dr("Status") = 4 Then
                Dim f As New Functions
                If Not f.GetUserRight(Me.userKey, "accteditanytime") Then
                    Me.appendError("This timesheet has been approved and may not be updated")
                End If
            End If

            If Me.errorsExist Then
                response("timesheetError") = True
                Return response
            End If
        End If


        projectKey = OverrideBlank(timeEntry("ProjectKey"))
        projectNumber = OverrideBlank(timeEntry("ProjectNumber"), "")
        projectName = OverrideBlank(timeEntry("ProjectName"), "")
        taskKey = OverrideBlank(timeEntry("TaskKey"))
        taskID = OverrideBlank(timeEntry("TaskID"), "")
        taskName = OverrideBlank(timeEntry("TaskName"), "")
        ' A missing TimeKey becomes "-1", and any key starting with "-" marks a new entry.
        timeKey = OverrideBlank(timeEntry("TimeKey" & updateColumn), "-1")
        actualHours = OverrideBlank(timeEntry("ActualHours" & updateColumn), 0.0#, "", 3)
        ' Comments are trimmed and cut to 2000 characters, the width of @Comments.
        comments = Strings.Left(Trim(OverrideBlank(timeEntry("Comments" & updateColumn))), 2000)
        errorList = ""
        ' A ServiceKey of "-1" means no service and is sent as 0.
        If OverrideBlank(timeEntry("ServiceKey")) = "-1" Then
            serviceKey = 0
        Else
            serviceKey = OverrideBlank(timeEntry("ServiceKey"), 0)
        End If

        If timeKey.StartsWith("-") Then
            ' New entries are inserted only with non-zero hours, or with zero hours and a comment;
            ' a new line with 0 hours and no comment is skipped silently and gets no newKey.
            If actualHours <> 0.0 Or (actualHours = 0.0 And comments.Length > 0) Then
                d.RemoveParameters()
                d.AddParameter("@TimeSheetKey", DBValue(timesheetKey))
                d.AddParameter("@UserKey", DBValue(userKey))
                d.AddParameter("@ProjectKey", DBValue(projectKey, 0))
                d.AddParameter("@TaskKey", DBValue(taskKey, 0))
                d.AddParameter("@ServiceKey", DBValue(serviceKey, 0))
                d.AddParameter("@WorkDate", SqlDbType.SmallDateTime, 16, DBDateValue(timeEntry("WorkDate" & updateColumn), False))
                d.AddParameter("@StartTime", SqlDbType.SmallDateTime, 16, DBDateValue(timeEntry("StartTime" & updateColumn), False))
                d.AddParameter("@EndTime", SqlDbType.SmallDateTime, 16, DBDateValue(timeEntry("EndTime" & updateColumn), False))
                d.AddParameterDec("@ActualHours", actualHours)
                d.AddParameterDec("@PauseHours", DBValue(OverrideBlank(timeEntry("PauseHours" & updateColumn), 0.0, "", 3), 0))
                d.AddParameter("@Comments", SqlDbType.VarChar, 2000, DBValue(comments))
                ' RateLevel defaults to 1 on insert, and @Verified is 1 for every entry created
                ' here.
                d.AddParameter("@RateLevel", OverrideBlank(timeEntry("RateLevel"), 1, ""))
                d.AddParameter("@DetailTaskKey", DBNull.Value)
                d.AddParameter("@Verified", 1)
                d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
                d.ExecNonQuery("sptTimeInsert")

                ' Negative codes from sptTimeInsert become user messages, and unlisted codes
                ' report their number; -13, for example, gives "A time entry could not be saved,
                ' an error number -13 occurred".
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            Me.appendError("The Project is set to get the rate from the Client, however no rate was found for the Client.")
                        Case -2
                            Me.appendError("The Project is set to get the rate from the Project, however no rate was found for the Project.")
                        Case -3
                            Me.appendError("The Project is set to get the rate from the Project/User, however no rate was found for the Project/User.")
                        Case -4
                            Me.appendError("The Project is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.")
                        Case -5
                            Me.appendError("There is no rate sheet specified for the project, or a Service was not selected.")
                        Case -6
                            Me.appendError("There is no task specified for the project, or a Service was not selected.")
                        Case -7
                            Me.appendError("The Project is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.")
                        Case -8
                            Me.appendError("The Project is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.")
                        Case -9
                            Me.appendError("The Project is set to a status that is not currently allowing time entries")
                        Case -10
                            Me.appendError("Cannot save hours, the work date is outside the range of the timesheet")
                        Case -11
                            Me.appendError("Hours cannot be saved. Cannot determine where to get the rate from.  Check the 'Get Rate From' field on the Accounting tab in Project Setup and make sure the correct value is selected.")
                        Case -12
                            Me.appendError("Cannot save hours, the work date is before the gl close date")
                        Case -100
                            Me.appendError("No rate could be found for the Service or a Service was not selected, and no rate was found for the User.")
                        Case -101
                            Me.appendError("Rate should come from task, but system does not use tasks.")
                        Case -200
                            Me.appendError("Your company preferences require a start time")
                        Case -201
                            Me.appendError("Your company preferences require a end time")
                        Case -202
                            Me.appendError("Your company preferences require comments")
                        Case -203
                            Me.appendError("The project on the task is invalid")
                        Case -309
                            Me.appendError("The Project is set to get the rate from the Title, however no rate was found for the Title, or a Title could not be found.")
                        Case -310
                            Me.appendError("The Project is set to get the rate from a Title Rate Sheet, however no rate was found for the Title Rate Sheet, or a Title Rate Sheet could not be found.")
                        Case -311
                            Me.appendError("The Project is set to get the rate from a Title or Title Rate Sheet, however the user does not have a title.")
                        Case Else
                            Me.appendError("A time entry could not be saved, an error number " & d.ReturnValue & " occurred")
                    End Select
                Else
                    ' newKey is set only on success; importTimeEntry uses it for its follow-up
                    ' UPDATE and for rollback.
                    response("newKey") = cGUID(d.GetParameterValue("@TimeKey"))
                End If
            End If
        Else
            ' Existing entries are updated through sptTimeUpdateGrid, keyed by the Guid form of
            ' TimeKey; unlike the insert path, zero hours with no comment is still sent.
            d.RemoveParameters()
            d.AddParameter("@TimeSheetKey", DBValue(timesheetKey))
            d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, cGUID(timeKey))
            d.AddParameter("@UserKey", DBValue(userKey))
            d.AddParameter("@ProjectKey", DBValue(projectKey, 0))
            d.AddParameter("@TaskKey", DBValue(taskKey, 0))
            d.AddParameter("@ServiceKey", DBValue(serviceKey, 0))
            d.AddParameter("@WorkDate", SqlDbType.SmallDateTime, 16, DBDateValue(timeEntry("WorkDate" & updateColumn), False))
            d.AddParameter("@StartTime", SqlDbType.SmallDateTime, 16, DBDateValue(timeEntry("StartTime" & updateColumn), False))
            d.AddParameter("@EndTime", SqlDbType.SmallDateTime, 16, DBDateValue(timeEntry("EndTime" & updateColumn), False))
            d.AddParameterDec("@ActualHours", actualHours)
            d.AddParameterDec("@PauseHours", DBValue(OverrideBlank(timeEntry("PauseHours" & updateColumn), 0.0, "", 3), 0))
            d.AddParameter("@Comments", SqlDbType.VarChar, 2000, DBValue(comments))
            d.AddParameter("@RateLevel", DBValue(OverrideBlank(timeEntry("RateLevel"), 0, "")))
            ' Verified comes from the suffixed entry field and defaults to 1.
            d.AddParameter("@Verified", OverrideBlank(timeEntry("Verified" & updateColumn), 1, ""))
            If getKey Then
                d.AddParameter("@MobileUpdate", 1)
            Else
                d.AddParameter("@MobileUpdate", 0)
            End If

            d.ExecNonQuery("sptTimeUpdateGrid")

            ' Uses the same mapping as the insert path, except that -11 is not listed and falls to
            ' the generic message.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        Me.appendError("The Project is set to get the rate from the Client, however no rate was found for the Client.")
                    Case -2
                        Me.appendError("The Project is set to get the rate from the Project, however no rate was found for the Project.")
                    Case -3
                        Me.appendError("The Project is set to get the rate from the Project/User, however no rate was found for the Project/User.")
                    Case -4
                        Me.appendError("The Project is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.")
                    Case -5
                        Me.appendError("There is no rate sheet specified for the project, or a Service was not selected.")
                    Case -6
                        Me.appendError("There is no task specified for the project, or a Service was not selected.")
                    Case -7
                        Me.appendError("The Project is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.")
                    Case -8
                        Me.appendError("The Project is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.")
                    Case -9
                        Me.appendError("The Project is set to a status that is not currently allowing time entries")
                    Case -10
                        Me.appendError("Cannot save hours, the work date is outside the range of the timesheet")
                    Case -12
                        Me.appendError("Cannot save hours, the work date is before the gl close date")
                    Case -100
                        Me.appendError("No rate could be found for the Service or a Service was not selected, and no rate was found for the User.")
                    Case -101
                        Me.appendError("Rate should come from task, but system does not use tasks.")
                    Case -200
                        Me.appendError("Your company preferences require a start time")
                    Case -201
                        Me.appendError("Your company preferences require a end time")
                    Case -202
                        Me.appendError("Your company preferences require comments")
                    Case -203
                        Me.appendError("The project on the task is invalid")
                    Case -309
                        Me.appendError("The Project is set to get the rate from the Title, however no rate was found for the Title, or a Title could not be found.")
                    Case -310
                        Me.appendError("The Project is set to get the rate from a Title Rate Sheet, however no rate was found for the Title Rate Sheet, or a Title Rate Sheet could not be found.")
                    Case -311
                        Me.appendError("The Project is set to get the rate from a Title or Title Rate Sheet, however the user does not have a title.")
                    Case Else
                        Me.appendError("A time entry could not be saved, an error number " & d.ReturnValue & " occurred")
                End Select
            End If

        End If

        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Deletes one entry by Guid through sptTimeDelete, after checking the timesheet when
    ''' firstUpdate is on. Billed, WIP-posted and unregistered sheets return at the first failing
    ''' check without timesheetError; the Paid and approved checks accumulate and set
    ''' timesheetError.
    ''' </summary>
    Public Function deleteTimeEntry(ByVal request As ASObject) As ASObject
        Dim firstUpdate As Boolean
        Dim timesheetKey As Long
        Dim timeKey As String

        If Not initRequest(request, True) Then Return response

        firstUpdate = OverrideBlank(parms("firstUpdate"), True)
        timesheetKey = OverrideBlank(parms("timesheetKey"), 0)
        timeKey = OverrideBlank(parms("timeKey"))


        If firstUpdate Then
            d.RemoveParameters()
            d.AddParameter("@TimeSheetKey", timesheetKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptTimeSheetGet")

            If OverrideNull(dr("Billed"), 0) = 1 Then
                Me.appendError("The timesheet can not be updated because it has been billed")
                Return response
            End If

            If OverrideNull(dr("WipPost"), 0) = 1 Then
                Me.appendError("The timesheet can not be updated because it has been posted to WIP")
                Return response
            End If

            If dr("RegisteredUser") = 0 Then
                Me.appendError("The timesheet can not be updated because this user is not a registered user")
                Return response
            End If

            If dr("Paid") = 1 Then
                Me.appendError("The timesheet can not be updated because time entries are on a vendor invoice")
            End If

            If dr("Status") = 4 Then
                Dim f As New Functions
                If Not f.GetUserRight(Me.userKey, "accteditanytime") Then
                    Me.appendError("This timesheet has been approved and may not be updated")
                End If
            End If

            If Me.errorsExist Then
                response("timesheetError") = True
                Return response
            End If
        End If

        d.RemoveParameters()
        d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, cGUID(timeKey))
        d.ExecNonQuery("sptTimeDelete")

        ' Any negative code from sptTimeDelete gives one generic error.
        If d.ReturnValue < 0 Then
            Me.appendError("Error deleting time entry")
        End If

        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Creates a timesheet in status 1 for UserKey from parms, or for the caller when blank; dates
    ''' and comments pass through DBValue. The new key is the procedure's return value:
    ''' data("timesheetKey") gets it only when positive, while data("TimesheetKey") always gets it.
    ''' </summary>
    Public Function insertTimesheet(ByVal request As ASObject) As ASObject
        Dim approvalComments, startDate, endDate, toApprovalComments, toDateCreated, toDateSubmitted, toDateApproved As String
        Dim toUserKey As Long

        If Not initRequest(request, True) Then Return response

        approvalComments = OverrideBlank(parms("ApprovalComments"))
        startDate = OverrideBlank(parms("StartDate"))
        endDate = OverrideBlank(parms("EndDate"))
        toApprovalComments = OverrideBlank(parms("ApprovalComments"))
        toDateCreated = OverrideBlank(parms("DateCreated"))
        toDateSubmitted = OverrideBlank(parms("DateSubmitted"))
        toDateApproved = OverrideBlank(parms("DateApproved"))
        toUserKey = OverrideBlank(parms("UserKey"), Me.userKey)

        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@UserKey", toUserKey)
            d.AddParameter("@StartDate", DBValue(startDate))
            d.AddParameter("@EndDate", DBValue(endDate))
            d.AddParameter("@Status", 1)
            d.AddParameter("@ApprovalComments", DBValue(toApprovalComments))
            d.AddParameter("@DateCreated", DBValue(toDateCreated))
            d.AddParameter("DateSubmitted", DBValue(toDateSubmitted))
            d.AddParameter("DateApproved", DBValue(toDateApproved))
            d.ExecNonQuery("sptTimeSheetInsert")

            ' An ErrorCount above 0 adds a general error, and an exception adds its own message
            ' instead.
            If d.ErrorCount = 0 Then
                If d.ReturnValue > 0 Then
                    data.Add("timesheetKey", d.ReturnValue)
                End If

                data("TimesheetKey") = d.ReturnValue
            Else
                Me.appendError("Timesheet could not be created")
            End If
        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try

        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Returns every column of vReport_TimeDetail for one timesheet as the table named "table",
    ''' ordered by date worked, start time, project and task.
    ''' </summary>
    Public Function getTimeSheetView(ByVal request As ASObject) As ASObject
        Dim timeSheetKey As Long
        Dim sql As String = ""

        If Not initRequest(request, True) Then Return response

        timeSheetKey = OverrideBlank(parms("TimeSheetKey"))

        sql = "select * from vReport_TimeDetail where TimeSheetKey = " & timeSheetKey
        sql &= " order by [Date Worked], [Start Date Time], [Project Full Name], [Task Description]"

        d.RemoveParameters()
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)

        addTable(dt, "table")

        Return response
    End Function

    ''' <summary>
    ''' Copies a timesheet's entries into a new timesheet that starts at newStartDate. Each entry's
    ''' work date is shifted by the number of days between oldStartDate and newStartDate, then
    ''' staged in #tTime through sptTimeInsertTemp. Any staging error stops the copy; otherwise
    ''' sptTimeSheetCopy creates the new sheet with the computed end date. The temporary table lives
    ''' on the session, so the connection setting is held for the whole method and restored at the
    ''' end.
    ''' </summary>
    Public Function copyTimesheet(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim copyTimeSheetKey As Long = OverrideBlank(parms("copyTimeSheetKey"), 0)
        Dim userKey As Long = OverrideBlank(parms("userKey"), 0)
        Dim oldStartDate As DateTime = CDate(OverrideBlank(parms("oldStartDate")))
        Dim oldEndDate As DateTime = CDate(OverrideBlank(parms("oldEndDate")))
        Dim newStartDate As DateTime = CDate(OverrideBlank(parms("newStartDate")))
        Dim newEndDate As DateTime
        ' Example: oldStartDate on a Monday and newStartDate on the following Monday give
        ' numberOfDays 7, and every work date moves forward one week.
        Dim numberOfDays As Long = DateDiff(DateInterval.Day, oldStartDate, newStartDate)
        ' copyComments 1 copies entry comments, and any other value stages them as null.
        Dim copyComments As Long = OverrideBlank(parms("copyComments"), 0, "")

        '//BEGIN - Determine what the new EndDate will be
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Dim drOption As DataRow = d.ExecuteDataRow("sptTimeOptionGet")
        Dim timesheetPeriod As Integer

        ' No option row, or a null TimeSheetPeriod, gives 0, which no case below handles.
        If d.Populated Then
            timesheetPeriod = OverrideNull(drOption("TimeSheetPeriod"), 0)
        Else
            timesheetPeriod = 0
        End If

        ' The period code sets the end date: 1 is one day, 2 seven days, 3 fourteen days, 4 half a
        ' month and 5 one month. For case 4, a start on the 1st ends on the 15th, and a start on
        ' the 16th goes back 15 days to the 1st, forward a month, then back a day, ending on the
        ' last day of the start month. Any other code leaves newEndDate at its default DateTime
        ' value.
        Select Case timesheetPeriod
            Case 1
                newEndDate = newStartDate
            Case 2
                newEndDate = newStartDate.AddDays(6)
            Case 3
                newEndDate = newStartDate.AddDays(13)
            Case 4
                If DatePart(DateInterval.Day, newStartDate) = 1 Then
                    newEndDate = newStartDate.AddDays(14)
                Else
                    newEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, DateAdd(DateInterval.Day, -15, newStartDate)))
                End If
            Case 5
                newEndDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, newStartDate))
        End Select
        '//END - Determine what the new EndDate will be

        'Create Temp Table
        Dim sql As String
        ' #tTime holds the columns that sptTimeInsertTemp fills, including ProjectNumber and
        ' ErrorNumber, which are read below to report staging failures.
        sql = "CREATE TABLE #tTime ( "
        sql &= vbTab & vbTab & " RowNumber INT NULL"
        sql &= vbTab & vbTab & ",ProjectNumber VARCHAR(50) NULL"
        sql &= vbTab & vbTab & ",ErrorNumber INT NULL"
        sql &= vbTab & vbTab & ",TimeKey uniqueidentifier NULL"
        sql &= vbTab & vbTab & ",TimeSheetKey INT NULL"
        sql &= vbTab & vbTab & ",UserKey INT NULL"
        sql &= vbTab & vbTab & ",ProjectKey INT NULL"
        sql &= vbTab & vbTab & ",TaskKey INT NULL"
        sql &= vbTab & vbTab & ",ServiceKey INT NULL"
        sql &= vbTab & vbTab & ",RateLevel int NULL"
        sql &= vbTab & vbTab & ",WorkDate smalldatetime NULL"
        sql &= vbTab & vbTab & ",StartTime smalldatetime NULL"
        sql &= vbTab & vbTab & ",EndTime smalldatetime NULL"
        sql &= vbTab & vbTab & ",ActualHours decimal(24,4) NULL"
        sql &= vbTab & vbTab & ",PauseHours decimal(24,4) NULL"
        sql &= vbTab & vbTab & ",ActualRate money NULL"
        sql &= vbTab & vbTab & ",Comments varchar(2000) NULL"
        sql &= vbTab & vbTab & ",CostRate money NULL"
        sql &= vbTab & vbTab & ",DetailTaskKey INT NULL"
        sql &= "       ,DepartmentKey INT NULL  "
        sql &= vbTab & vbTab & ",CurrencyID varchar(10) NULL"
        sql &= vbTab & vbTab & ",ExchangeRate decimal(24,7) NULL"
        sql &= vbTab & vbTab & ",HCostRate money NULL"
        sql &= vbTab & vbTab & ") " & vbTab

        d.AutoCloseConnection = False

        d.RemoveParameters()

        Try
            ' Errors on create, such as the table already existing on this session, are ignored;
            ' the DELETE then clears rows left by an earlier copy of the same source sheet.
            d.ExecNonQuery(CommandType.Text, sql)
        Catch ex As Exception
        End Try

        d.ExecNonQuery(CommandType.Text, "DELETE #tTime WHERE TimeSheetKey = " & copyTimeSheetKey)

        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, copyTimeSheetKey)
        ' Source entries come from sptTimeGetList, the same list getTimesheetEntries returns.
        Dim dv As DataView = d.ExecuteDataView("sptTimeGetList")

        For Each dr As DataRowView In dv
            ' A null WorkDate falls back to the current time before the shift.
            Dim workDate As String = OverrideNull(dr("WorkDate"), Now)
            Dim startTime As String = OverrideNull(dr("StartTime"), "")
            Dim endTime As String = OverrideNull(dr("EndTime"), "")

            ' Dates and times become culture-formatted strings here and are parsed back as
            ' smalldatetime values in insertCopyTemp.
            workDate = DateAdd(DateInterval.Day, numberOfDays, CDate(workDate)).ToShortDateString
            If startTime.Length > 0 Then
                If IsDate(startTime) Then
                    ' Only the time of day is kept, and insertCopyTemp joins it to the shifted
                    ' work date as "<shifted date> 9:00 AM"; a value that does not parse as a date
                    ' is dropped.
                    startTime = CDate(startTime).ToShortTimeString
                Else
                    startTime = ""
                End If
            End If
            If endTime.Length > 0 Then
                If IsDate(endTime) Then
                    endTime = CDate(endTime).ToShortTimeString
                Else
                    endTime = ""
                End If
            End If

            ' Each row is staged under the target userKey, with row number 0 and the source
            ' timesheet key, so the error query below and sptTimeSheetCopy find the rows by
            ' copyTimeSheetKey.
            insertCopyTemp(copyTimeSheetKey, userKey, 0, dr("ProjectKey"), dr("TaskKey"), dr("ServiceKey"), workDate, startTime, endTime, OverrideNull(dr("ActualHours"), 0.0, 3), OverrideNull(dr("PauseHours"), 0.0, 3), dr("Comments"), dr("RateLevel"), copyComments)

        Next

        dv.Dispose()

        Dim projectNumber As String
        Dim copyError As Integer
        d.RemoveParameters()
        ' DISTINCT reduces repeated failures to one message per project number and error code.
        dv = d.ExecuteDataView(CommandType.Text, "SELECT DISTINCT ProjectNumber, ErrorNumber FROM #tTime WHERE ErrorNumber <> 0 AND TimeSheetKey = " & copyTimeSheetKey)

        For Each dr As DataRowView In dv
            projectNumber = OverrideNull(dr("ProjectNumber"), "")
            copyError = OverrideNull(dr("ErrorNumber"), 0)

            ' Messages include the project number; unlisted negative codes report their number,
            ' and zero or positive values are not treated as errors.
            Select Case copyError
                Case -1
                    Me.appendError("The Project " & projectNumber & " is set to get the rate from the Client, however no rate was found for the Client.")
                Case -2
                    Me.appendError("The Project " & projectNumber & "  is set to get the rate from the Project, however no rate was found for the Project.")
                Case -3
                    Me.appendError("The Project " & projectNumber & "  is set to get the rate from the Project/User, however no rate was found for the Project/User.")
                Case -4
                    Me.appendError("The Project " & projectNumber & "  is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.")
                Case -5
                    Me.appendError("There is no rate sheet specified for the project " & projectNumber & ", or a Service was not selected.")
                Case -6
                    Me.appendError("There is no task specified for the project " & projectNumber & ", or a Service was not selected.")
                Case -7
                    Me.appendError("The Project " & projectNumber & "  is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.")
                Case -8
                    Me.appendError("The Project " & projectNumber & "  is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.")
                Case -9
                    Me.appendError("The Project " & projectNumber & "  is set to a status that is not currently allowing time entries")
                Case -10
                    Me.appendError("Cannot save hours, the work date is outside the range of the timesheet (" & copyTimeSheetKey.ToString & ")")
                Case -100
                    Me.appendError("No rate could be found for the Service or a Service was not selected on a time entry without project, and no rate was found for the User.")
                Case -200
                    Me.appendError("Missing Start Time on a time entry")
                Case -201
                    Me.appendError("Missing End Time on a time entry")
                Case -202
                    Me.appendError("Missing Comments on a time entry")
                Case -309
                    Me.appendError("The Project " & projectNumber & " is set to get the rate from the Title, however no rate was found for the Title, or a Title could not be found.")
                Case -310
                    Me.appendError("The Project " & projectNumber & " is set to get the rate from a Title Rate Sheet, however no rate was found for the Title Rate Sheet, or a Title Rate Sheet could not be found.")
                Case -311
                    Me.appendError("The Project is set to get the rate from a Title or Title Rate Sheet, however the user does not have a title.")
                Case Else
                    If copyError < 0 Then
                        Me.appendError("A time entry could not be saved, an error number " & copyError & " occurred")
                    End If
            End Select
        Next

        ' The new sheet is created only when no error was recorded; its key comes from the
        ' @oIdentity output and is returned as data("timesheetKey") when the procedure returns a
        ' positive value.
        If Not Me.errorsExist Then
            d.RemoveParameters()
            d.AddParameter("@CopyTimeSheetKey", SqlDbType.Int, copyTimeSheetKey)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, newStartDate)
            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, newEndDate)
            ' DateCreated is today's date as a short date string.
            d.AddParameter("@DateCreated", SqlDbType.SmallDateTime, Now.ToShortDateString)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptTimeSheetCopy")

            If d.ErrorCount = 0 Then
                If d.ReturnValue > 0 Then
                    data.Add("timesheetKey", d.GetIdentity("@oIdentity"))
                End If
            End If
        End If

        ' The setting is restored whether or not the copy was created.
        d.AutoCloseConnection = True

        setEndTime()
        Return response
    End Function

    Private Sub insertCopyTemp(ByVal copyTimeSheetKey As Long, ByVal userKey As Long, ByVal line As Integer, ByVal projectKey As Object, ByVal taskKey As Object, ByVal serviceKey As Object, ByVal workDate As Object, ByVal startTime As Object, ByVal endTime As Object, ByVal actualHours As Object, ByVal pauseHours As Object, ByVal comments As Object, ByVal rateLevel As Object, ByVal copyComments As Long)

        d.RemoveParameters()
        d.AddParameter("@RowNumber", SqlDbType.Int, line)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, copyTimeSheetKey)
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        d.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(projectKey, 0))
        d.AddParameter("@TaskKey", SqlDbType.Int, DBValue(taskKey, 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, DBValue(serviceKey, 0))
        d.AddParameter("@WorkDate", SqlDbType.SmallDateTime, DBValue(workDate))

        ' Start and end are sent only when a time string exists, built as the work date string, a
        ' space and the time, so both parts must parse together in the current culture; an empty
        ' time is sent as null.
        If Len(startTime) > 0 Then
            d.AddParameter("@StartTime", SqlDbType.SmallDateTime, workDate & " " & startTime)
        Else
            d.AddParameter("@StartTime", SqlDbType.SmallDateTime, DBNull.Value)
        End If
        If Len(endTime) > 0 Then
            d.AddParameter("@EndTime", SqlDbType.SmallDateTime, workDate & " " & endTime)
        Else
            d.AddParameter("@EndTime", SqlDbType.SmallDateTime, DBNull.Value)
        End If

        d.AddParameterDec("@ActualHours", DBValue(actualHours))
        d.AddParameterDec("@PauseHours", DBValue(pauseHours))
        ' Comments are copied only when copyComments is 1, and otherwise staged as null.
        If copyComments = 1 Then
            d.AddParameter("@Comments", SqlDbType.VarChar, 2000, DBValue(comments))
        Else
            d.AddParameter("@Comments", SqlDbType.VarChar, 2000, DBNull.Value)
        End If
        d.AddParameter("@RateLevel", SqlDbType.Int, 16, DBValue(rateLevel))
        d.AddParameter("@Copying", SqlDbType.TinyInt, 16, 1)
        d.AddParameter("@DetailTaskKey", DBNull.Value)
        d.ExecNonQuery("sptTimeInsertTemp")

        ' Any error on this call adds one general message, and copyTimesheet then skips creating
        ' the new sheet.
        If d.ErrorCount > 0 Then
            appendError("An error occurred while saving timesheet")
        End If
    End Sub

#End Region

End Class
End Namespace
