' Handles project setup requests from a remote client. It saves billing schedules and billing
' items, closes a project's open purchase orders, sends status-change emails, picks project
' colors, recalculates labor rates, measures file usage and checks project imports. Each public
' request handler starts with initRequest and returns the prepared response at once if that fails.
' On success it ends with setEndTime before returning response. All database work goes through the
' shared g_data object, and every call clears it with RemoveParameters first so parameters from
' the previous call are not sent again. The two IValidation methods report success only while the
' validation object holds no row errors.
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports WJRpt

Namespace Project
Partial Public Class ProjectSetup
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "Private Methods"

    Private Sub updateBillingSchedule(ByVal val As ASObject, ByVal key As Long)

        Dim rows As Array = val("insertedItems")
        Dim keys As New ASObject
        Dim i As Long
        Dim row As ASObject
        Dim comments As String

        For i = 0 To rows.Length - 1
            row = rows(i)

            comments = OverrideNull(row("Comments"), "")
            ' Null comments become an empty string, and anything over 4000 characters is cut down.
            ' For example, 4500 characters are trimmed to the first 4000.
            If comments.Length > 4000 Then comments = comments.Substring(0, 4000)

            g_data.RemoveParameters()
            g_data.AddParameter("@BillingScheduleKey", row("BillingScheduleKey"))
            g_data.AddParameter("@ProjectKey", key)
            g_data.AddParameter("@NextBillDate", DBValue(row("NextBillDate")))
            g_data.AddParameter("@TaskKey", DBValue(row("TaskKey")))
            g_data.AddParameter("@Comments", comments)
            g_data.AddParameter("@Action", "insert")
            g_data.AddParameter("@PercentBudget", DBValue(row("PercentBudget")))
            g_data.AddParameter("@AdvanceBill", OverrideBlank(row("AdvanceBill"), 0, ""))
            g_data.ExecNonQuery("sptBillingScheduleUpdate")
            ' A positive return value is taken as the key of the inserted row. It is stored under
            ' the row's submitted BillingScheduleKey so the caller can match old keys to new ones.
            ' Rows with a zero or negative result get no entry.
            If g_data.ReturnValue > 0 Then
                keys.Add(row("BillingScheduleKey"), g_data.ReturnValue)
            End If
        Next i

        ' The map is added to data even when no insert returned a key.
        data.Add("newBillingScheduleKeys", keys)

        rows = val("updatedItems")
        For i = 0 To rows.Length - 1
            row = rows(i)

            comments = OverrideNull(row("Comments"), "")
            If comments.Length > 4000 Then comments = comments.Substring(0, 4000)

            g_data.RemoveParameters()
            g_data.AddParameter("@BillingScheduleKey", row("BillingScheduleKey"))
            g_data.AddParameter("@ProjectKey", key)
            g_data.AddParameter("@NextBillDate", DBValue(row("NextBillDate")))
            g_data.AddParameter("@TaskKey", DBValue(row("TaskKey")))
            g_data.AddParameter("@Comments", comments)
            g_data.AddParameter("@Action", "update")
            g_data.AddParameter("@PercentBudget", DBValue(row("PercentBudget")))
            g_data.AddParameter("@DollarAmount", DBValue(row("DollarAmount")))
            g_data.AddParameter("@AdvanceBill", OverrideBlank(row("AdvanceBill"), 0, ""))
            g_data.ExecNonQuery("sptBillingScheduleUpdate")
        Next i

        ' Deletes still send the date, task and truncated comments, exactly as the other actions
        ' do.
        rows = val("deletedItems")
        For i = 0 To rows.Length - 1
            row = rows(i)

            comments = OverrideNull(row("Comments"), "")
            If comments.Length > 4000 Then comments = comments.Substring(0, 4000)

            g_data.RemoveParameters()
            g_data.AddParameter("@BillingScheduleKey", row("BillingScheduleKey"))
            g_data.AddParameter("@ProjectKey", key)
            g_data.AddParameter("@NextBillDate", DBValue(row("NextBillDate")))
            g_data.AddParameter("@TaskKey", DBValue(row("TaskKey")))
            g_data.AddParameter("@Comments", comments)
            g_data.AddParameter("@Action", "delete")
            g_data.ExecNonQuery("sptBillingScheduleUpdate")
        Next i

    End Sub

    ''' <summary>
    ''' Saves a custom subject and description for each work type row against the tProject entity,
    ''' keyed by projectKey. Description is bound as SqlDbType.Text so long descriptions are not
    ''' held to a fixed varchar size.
    ''' </summary>
    Private Sub updateBillingItems(ByVal projectKey As Long, ByVal items As Array)
        Dim i As Long
        Dim row As ASObject
        For i = 0 To items.Length - 1
            row = items(i)
            g_data.RemoveParameters()
            g_data.AddParameter("@Entity", "tProject")
            g_data.AddParameter("@EntityKey", projectKey)
            g_data.AddParameter("@WorkTypeKey", row("WorkTypeKey"))
            g_data.AddParameter("@Subject", DBValue(row("Subject")))
            g_data.AddParameter("@Description", SqlDbType.Text, DBValue(row("Description")))
            g_data.ExecNonQuery("sptWorkTypeCustomUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Finds the distinct open purchase orders that have detail lines on the project and closes
    ''' each one with sptPurchaseOrderClose in the current user's name. A blank projectKey becomes
    ''' 0.
    ''' </summary>
    Public Function closePurchaseOrders(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then
            Return Me.response
        End If

        Dim ProjectKey As Long = OverrideBlank(parms("projectKey"), 0)

        Dim SQL As String = ""
        Dim Session As DBSession
        Session = New DBSession
        Session.Load("user", userKey)


        ' A line qualifies when it is not closed and its InvoiceLineKey is either null or
        ' positive. Lines with an InvoiceLineKey of 0 or below are left out.
        SQL = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) Where ProjectKey = " & ProjectKey & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "
        Dim dt As DataTable = g_data.ExecuteDataTable(CommandType.Text, SQL)
        For Each row In dt.Rows
            g_data.RemoveParameters()
            g_data.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, row("PurchaseOrderKey"))
            g_data.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            g_data.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            g_data.ExecNonQuery("sptPurchaseOrderClose")
        Next

        Me.setEndTime()
        Return Me.response


    End Function
    'Used to send an email to selected notification ids when the status of a Project is updated
#Region "Notification"

    ''' <summary>
    ''' Logs a status-change event for the project, then emails the users set up for the
    ''' UPDATESTATUS notification. The status found by currentStatusKey is reported as the prior
    ''' status, and the project row's ProjectStatus as the current one. currentStatusKey is also
    ''' passed to the email page as OldStatusKey.
    ''' </summary>
    Public Sub notifyUsers(ByVal projectKey As Long, ByVal currentStatusKey As Long, ByVal userName As String, ByVal userEmail As String)
        Dim statusView As DataView
        Dim detail As DataRow
        Dim project As DataRow
        Dim extraContent As String

        Dim session As New DBSession
        session.Load("user", userKey)
        Dim events As New Functions

        project = events.GetProjectRow(projectKey)

        g_data.RemoveParameters()
        g_data.AddParameter("@ProjectStatusKey", SqlDbType.Int, currentStatusKey)
        detail = g_data.ExecuteDataRow("sptProjectStatusGet")

        ' If that status row is not found, the method returns before anything is logged or
        ' emailed.
        If g_data.Populated = False Then Exit Sub

        extraContent = "Prior Status: " & detail("ProjectStatus") & "  Current Status: " & project("ProjectStatus")
        ' Status notes are added on a new line only when the project has non-empty StatusNotes.
        If CType(OverrideNull(project("StatusNotes")), String).Length > 0 Then
            extraContent &= vbNewLine & "Status Notes: " & project("StatusNotes")
        End If
        events.LogEvent(companyKey, userKey, "Project", projectKey, "Update Project Status", projectKey, extraContent, OverrideBlank(project("ProjectNumber")))

        g_data.RemoveParameters()
        g_data.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATESTATUS")
        g_data.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        g_data.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
        statusView = g_data.ExecuteDataView("sptNotificationIDCompanyList")

        ' With no notification rows, no email object is built and nothing is sent.
        If g_data.Populated = True Then
            Dim email As New SMTP(session)
            With email

                For Each statusRow In statusView

                    ' Rows with an invalid address are skipped whatever their rule value. Rule
                    ' values not listed below add no recipient.
                    If (ValidateEMail(OverrideNull(statusRow("Email")))) Then
                        Select Case OverrideNull(statusRow("Value"), 0)
                            Case 1  'Assigned Users
                                If OverrideNull(statusRow("AssignedToProject"), 0) = 1 Then
                                    .AddTo((OverrideNull(statusRow("Email"))))
                                End If
                            Case 2  'Account Manager
                                If OverrideNull(statusRow("UserKey"), 0) = OverrideNull(project("AccountManager"), 0) Then
                                    .AddTo((OverrideNull(statusRow("Email"))))
                                End If
                            Case 3  'Office Managers
                                ' The check for a positive office key stops a user with no office
                                ' from matching a project with no office, since both would
                                ' otherwise become 0.
                                If OverrideNull(statusRow("OfficeKey"), 0) = OverrideNull(project("OfficeKey"), 0) And OverrideNull(statusRow("OfficeKey"), 0) > 0 Then
                                    .AddTo((OverrideNull(statusRow("Email"))))
                                End If
                            Case 4  'Administrators
                                .AddTo((OverrideNull(statusRow("Email"))))
                        End Select
                    End If

                Next

                ' The body is rendered from email_projectsetup.aspx with Action=1. If
                ' GetBodyFromPage returns False, the collected recipients are dropped and no mail
                ' is sent.
                If .GetBodyFromPage(companyKey, "project",
                                    BuildLink("email_projectsetup.aspx",
                                              "UserKey=" & userKey &
                                              "&ProjectKey=" & projectKey &
                                              "&CompanyKey=" & companyKey &
                                              "&Action=1&OldStatusKey=" & currentStatusKey)) Then
                    .Subject = "Updated Project Status"

                    .SendIndividual = True

                    ' The sender falls back to the system address when the user's email is blank.
                    .From = OverrideBlank(session.UserEmail, session.SystemEmail("system@mail.example"))

                    .SendMail()
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when sptProjectHasOpenPrebilledOrders returns exactly 1. Any other return
    ''' value gives False.
    ''' </summary>
    Private Function hasOpenPrebilledOrders(projectKey As Long) As Boolean

        g_data.RemoveParameters()
        g_data.AddParameter("@ProjectKey", projectKey)
        g_data.ExecNonQuery("sptProjectHasOpenPrebilledOrders")
        If g_data.ReturnValue = 1 Then
            Return True
        Else : Return False
        End If

    End Function
#End Region

    ''' <summary>
    ''' Generates a random color to be assinged to a project and returns a string
    ''' </summary>
    ''' <param name="request">Not passed in</param>
    ''' <returns>An ASObject that returns a random hex color as a string</returns>
    Public Function getProjectColor(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then
            Return Me.response
        End If
        response("projectColor") = generateProjectColor()
        Me.setEndTime()
        Return Me.response
    End Function

    ''' <summary>
    ''' Generates a random color to be assinged to a project and returns a string
    ''' </summary>
    ''' <returns>A string that returns a random hex color</returns>
    Private Function generateProjectColor() As String
        Dim hex As String = ""
        Dim functions As New Functions

        ' Keeps drawing random web colors until IsValidColor accepts one for this company, so the
        ' number of attempts is not fixed.
        While Not functions.IsValidColor(companyKey, hex)
            hex = RandomWebColor()
        End While

        Me.setEndTime()
        Return hex
    End Function

    ''' <summary>
    ''' Recalculates labor rates for an existing project
    ''' </summary>
    ''' <param name="request">ASObject that contains projectKey and options ASObject</param>
    ''' <returns>An ASObject that returns errors or the response</returns>
    Public Function recalcLaborRates(ByVal request As ASObject) As ASObject
        ' Reloads unbilled time for the project, optionally limited to a date range, and filters
        ' it by WIP posting state. It looks up the current rate for each entry and writes it back.
        ' sptTimeUpdate is used for entries not posted into WIP, and sptTimeUpdateTransfer for
        ' entries that were. Transfer return codes only raise warnings, and the project rollup
        ' always runs at the end.
        If Not Me.initRequest(request) Then
            Return Me.response
        End If

        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)
        Dim options As ASObject = parms("options")

        ' Both option flags default to 0 when blank. Any nonzero value turns the option on, since
        ' useDateRange is tested as a Boolean.
        Dim WIP As Integer = OverrideBlank(options("RecalcPostedToWIP"), 0)
        Dim useDateRange As Integer = OverrideBlank(options("DateRange"), 0)

        Dim billedOrPosted As Boolean = False
        Dim laborAdjustment As Boolean = False
        Dim timeData As DataView
        Dim timeRow As DataRowView
        Dim WIPPostedKey As Long

        Dim newRate As Double
        g_data.RemoveParameters()
        g_data.AddParameter("@ProjectKey", projectKey)
        g_data.AddParameter("@OnlyUnbilled", 1)
        If useDateRange Then
            g_data.AddParameter("@StartDate", options("StartDate"))
            g_data.AddParameter("@EndDate", options("EndDate"))
        End If
        timeData = g_data.ExecuteDataView("spvWIP_TimeGetProject")

        ' With WIP off, only time never posted in or out of WIP is kept. With WIP on, time posted
        ' into WIP is included too. Entries posted out of WIP are always excluded.
        If WIP = 0 Then
            timeData.RowFilter = "WIPPostingInKey = 0 and WIPPostingOutKey = 0"
        Else
            timeData.RowFilter = "WIPPostingOutKey = 0"
        End If

        For Each timeRow In timeData
            ' A null WIPPostingInKey counts as 0, which sends the entry down the direct-update
            ' path.
            WIPPostedKey = OverrideNull(timeRow("WIPPostingInKey"), 0)


            g_data.RemoveParameters()
            g_data.AddParameter("@UserKey", timeRow("UserKey"))
            g_data.AddParameter("@ProjectKey", timeRow("ProjectKey"))
            g_data.AddParameter("@TaskKey", timeRow("TaskKey"))
            g_data.AddParameter("@ServiceKey", timeRow("ServiceKey"))
            g_data.AddParameter("@RateLevel", timeRow("RateLevel"))
            g_data.AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)
            g_data.ExecNonQuery("sptTimeGetRate")

            ' The rate comes from the sptTimeGetRate output parameter, so the entry's user, task,
            ' service and rate level decide it. A null output becomes 0.0.
            newRate = OverrideNull(g_data.GetParameterValue("@oHourlyRate"), 0.0)

            If WIPPostedKey = 0 Then

                g_data.RemoveParameters()
                g_data.AddParameter("@TimeKey", timeRow("TimeKey"))
                g_data.AddParameter("@ProjectKey", timeRow("ProjectKey"))
                g_data.AddParameter("@TaskKey", timeRow("TaskKey"))
                g_data.AddParameter("@ServiceKey", timeRow("ServiceKey"))
                g_data.AddParameter("@RateLevel", timeRow("RateLevel"))
                g_data.AddParameter("@ActualRate", newRate)
                g_data.ExecNonQuery("sptTimeUpdate")

            Else
                ' Entries already posted into WIP are rewritten through the transfer procedure. It
                ' gets the requested TransferDate, null comments and RecalcLaborRate set to 1.
                g_data.RemoveParameters()
                g_data.AddParameter("@TimeKey", timeRow("TimeKey"))
                g_data.AddParameter("@ServiceKey", timeRow("ServiceKey"))
                g_data.AddParameter("@RateLevel", timeRow("RateLevel"))
                g_data.AddParameter("@ActualRate", newRate)
                g_data.AddParameter("@TransferDate", DBValue(options("TransferDate")))
                g_data.AddParameter("@Comments", DBNull.Value)
                g_data.AddParameter("@RecalcLaborRate", 1)
                g_data.ExecNonQuery("sptTimeUpdateTransfer")

                ' A return of -1 or -2 only sets a flag. Other results are ignored and the loop
                ' goes on, so every remaining entry is still processed.
                Select Case g_data.ReturnValue

                    Case -1

                        laborAdjustment = True

                    Case -2

                        billedOrPosted = True

                End Select

            End If


        Next

        ' The warnings are added after the loop, once each, and both can appear together.
        If laborAdjustment Then appendError("Labor rates recalculated but some time entries had been already transferred or adjusted", "row")

        If billedOrPosted Then appendError("Labor rates recalculated but some time entries are on a billing worksheet", "row")

        Dim events As New Functions

        ' The rollup runs even when no time entries matched the filter.
        events.ProjectRollup(0, projectKey, 1, 1, 1, 1, 1, 1)

        Me.setEndTime()
        Return Me.response

    End Function

    ''' <summary>
    ''' Gets the current space being used by a given project
    ''' </summary>
    ''' <param name="request">Expects a string ASObject</param>
    ''' <returns>An ASObject with the current space being used in MB for a given project</returns>
    Public Function getFileUsage(ByVal request As ASObject) As ASObject
        ' Measures the folder companyKey\Files\projectKey under the FileRoot app setting, with
        ' FileRoot passed through EndsWith with a backslash. The byte total is reported in
        ' megabytes.
        If Not Me.initRequest(request) Then
            Return Me.response
        End If
        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)
        Dim currentSpace As Long = 0
        currentSpace = FolderSize(EndsWith(GetAppSetting("FileRoot"), "\") & companyKey & "\Files\" & projectKey)
        ' Dividing by 1048576 turns bytes into MB. Storing the result in a Long rounds to the
        ' nearest whole number, with halves going to the even number: 5242880 bytes gives 5, and
        ' 2.5 MB gives 2.
        currentSpace = currentSpace / 1048576

        response("currentSpace") = currentSpace

        Me.setEndTime()
        Return Me.response
    End Function

#End Region

#Region "Import"

    ''' <summary>
    ''' Project import (FileImport, ImportType.Projects): resolves the header's names and IDs to keys
    ''' the way the other import modules do; a row is accepted only when no lookup added a row error.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        With validation
            .validBoolean("Template", False)
            .validLength("ProjectName", 100)
            .validLength("ProjectNumber", 100)
            .validLength("ClientProjectNumber", 200)
            ' Under RestrictToGLCompany the GL company lookup also takes the importing user's key.
            ' Otherwise only the company is checked.
            If .s.RestrictToGLCompany Then
                .setEntityKey("GLCompanyKey", f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey))
            Else
                .setEntityKey("GLCompanyKey", f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey")))
            End If
            ' ClientKey is set before the campaign lookup, which reads the ClientKey field with a
            ' default of 0.
            .setEntityKey("ClientKey", f.ValidClient(.companyKey, .getFieldValue("ClientKey")), False, "client")
            .setEntityKey("CampaignKey", f.ValidCampaign(.companyKey, .getFieldValue("ClientKey", 0), .getFieldValue("CampaignKey")))
            .setEntityKey("ProjectTypeKey", f.validProjectType(.companyKey, .getFieldValue("ProjectTypeKey")))
            .setEntityKey("ProjectStatusKey", f.validProjectStatus(.companyKey, .getFieldValue("ProjectStatusKey")))
            .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
            .setEntityKey("AccountManager", f.validUser(.companyKey, .getFieldValue("AccountManager")))
            .setEntityKey("ProjectManager", f.validUser(.companyKey, .getFieldValue("ProjectManager")))
            ' Imported projects are always stamped with the importing user's key.
            .setEntityKey("UserKey", .userKey)
        End With
        Return Not validation.rowErrorsExist
    End Function

    ''' <summary>
    ''' Requires a project name, client and status on every row. GLCompanyKey is required only when
    ''' the session restricts users to GL companies.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("ProjectName")
            .required("ClientKey")
            .required("ProjectStatusKey")
            If .s.RestrictToGLCompany Then .required("GLCompanyKey")
        End With
        Return Not validation.rowErrorsExist
    End Function

#End Region

End Class
End Namespace
