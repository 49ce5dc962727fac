' Saves edits to an existing project by comparing the incoming values against the stored row, then
' writing every field through one stored procedure. Before writing, it validates changed start and
' complete dates, and when the project is being closed it can close open purchase orders and mark
' transactions billed. After writing, it reschedules if either date changed, reloads the row, logs
' field changes, and raises automation events and notifications for status changes. The row read
' at the start is the "before" snapshot for every later comparison.
Namespace WJAPP.Modules.Projects
Partial Public Class Setup
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


    ''' <summary>
    ''' cols is a comma-separated list of names that narrows which status notifications run; when it
    ''' is empty, both billing status and status checks run. It is also passed on to logChanges.
    ''' </summary>
    Private Function updateProjectShared(ByVal project As ASObject, Optional ByVal cols As String = "") As Long

        Dim key As Integer = OverrideBlank(project("ProjectKey"), 0, "")

        Dim campaignKey As Integer = OverrideBlank(project("CampaignKey"), 0, "")
        ' These three flags are only ever compared with 1, so any other value leaves the related
        ' closing step off.
        Dim closeOpenOrders As Integer = OverrideBlank(project("CloseOpenOrders"), 0, "")
        Dim closeProject As Integer = OverrideBlank(project("CloseProject"), 0, "")
        Dim markBilledOpenTransactions As Integer = OverrideBlank(project("MarkBilledOpenTransactions"), 0, "")

        Dim updateProjectReschedule As Boolean = False
        Dim updateProjectCompleteDate As Boolean = False
        Dim updateProjectStartDate As Boolean = False
        ' This row is read before any write and is never refreshed, so it keeps the pre-update
        ' values that later log texts, status comparisons and logChanges rely on.
        Dim dr As DataRow = GetProjectRow(key)
        Dim existingStatusKey As Long = OverrideNull(dr("ProjectStatusKey"), 0)
        Dim compDateLogText As String = ""
        ' The complete date has three cases. A stored date that differs from the incoming one
        ' counts as changed. A stored date with a blank incoming value counts as removed. An empty
        ' stored date with an incoming value counts as set. Equal dates, or both empty, leave the
        ' flags false, so no reschedule or log entry comes from this date.
        If Not IsDBNull(dr("CompleteDate")) Then
            If OverrideBlank(project("ProjectDueDate")).Length > 0 Then
                If Not DateTime.Equals(CType(OverrideBlank(dr("CompleteDate")), DateTime), CType(OverrideBlank(project("ProjectDueDate")), DateTime)) Then
                    updateProjectReschedule = True
                    updateProjectCompleteDate = True
                    compDateLogText = "Complete Date was changed from " + dr("CompleteDate") + " to " + FormatDate(OverrideBlank(project("ProjectDueDate")), culture, 0)
                End If
            Else
                'clear it
                updateProjectCompleteDate = True
                updateProjectReschedule = True
                compDateLogText = "Complete Date '" + dr("CompleteDate") + "' was removed"
            End If
        Else
            'Was empty and project due date has a field
            If OverrideBlank(project("ProjectDueDate")).Length > 0 Then
                updateProjectCompleteDate = True
                updateProjectReschedule = True
                compDateLogText = "Complete Date was updated to " & FormatDate(OverrideBlank(project("ProjectDueDate")), culture, 0)
            End If
        End If

        ' Only a changed, non-blank complete date is validated, so clearing the date skips the
        ' check. A failure returns -251 before any database write happens.
        If updateProjectCompleteDate And OverrideBlank(project("ProjectDueDate")).Length > 0 Then
            If Not validProjectDate(project, project("ProjectDueDate")) Then
                Return -251
            End If
        End If

        Dim StartDateLogText As String = ""
        ' The start date uses the same three-way comparison as the complete date and shares the
        ' reschedule flag with it.
        If Not IsDBNull(dr("StartDate")) Then
            If OverrideBlank(project("ProjectStartDate")).Length > 0 Then
                If Not DateTime.Equals(CType(OverrideBlank(dr("StartDate")), DateTime), CType(OverrideBlank(project("ProjectStartDate")), DateTime)) Then
                    updateProjectReschedule = True
                    updateProjectStartDate = True
                    StartDateLogText = "Start Date was changed from " + dr("StartDate") + " to " + FormatDate(OverrideBlank(project("ProjectStartDate")), culture, 0)
                End If
            Else
                'clear it
                updateProjectStartDate = True
                updateProjectReschedule = True
                StartDateLogText = "Start Date '" + dr("StartDate") + "' was removed"
            End If
        Else
            'Was empty and project start date has a field
            If OverrideBlank(project("ProjectStartDate")).Length > 0 Then
                updateProjectStartDate = True
                updateProjectReschedule = True
                StartDateLogText = "Start Date was updated to " & FormatDate(OverrideBlank(project("ProjectStartDate")), culture, 0)
            End If
        End If

        ' A start date failure returns -250, which is distinct from the -251 complete date code.
        ' Both checks run before the purchase order and billing steps, so a bad date stops
        ' everything.
        If updateProjectStartDate And OverrideBlank(project("ProjectStartDate")).Length > 0 Then
            If Not validProjectDate(project, project("ProjectStartDate")) Then
                Return -250
            End If
        End If

        ' This runs only when the project is being closed and open orders should close too. It
        ' finds each distinct unclosed purchase order on the project whose InvoiceLineKey is null
        ' or positive, and closes each one through sptPurchaseOrderClose.
        If closeProject = 1 And closeOpenOrders = 1 Then
            Dim sql As String = ""
            sql = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) " &
                  "Where ProjectKey = " & key & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "
            Dim dt = db.ExecuteDataTable(CommandType.Text, sql)
            For Each row In dt.Rows
                ' The same db object is reused for every call, so parameters are cleared each time
                ' to keep one order's values from carrying into the next.
                db.RemoveParameters(False)
                db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, row("PurchaseOrderKey"), 0, 0)
                db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
                db.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
                db.ExecNonQuery("sptPurchaseOrderClose")
            Next
        End If

        If closeProject = 1 And markBilledOpenTransactions = 1 Then
            ' Marking transactions billed needs a parseable BilledDate. Without one, the method
            ' stops with -308. Otherwise a procedure return below 1 is treated as failure and
            ' returned as is. Either stop happens before the main project update.
            If IsDate(project("BilledDate")) Then
                db.RemoveParameters(False)
                db.AddParameter("@ProjectKey", SqlDbType.Int, 16, key, 0, 0)
                db.AddParameter("@BilledDate", SqlDbType.SmallDateTime, 16, project("BilledDate"), 0, 0)
                db.ExecNonQuery("sptProjectUpdateMarkAllTransactionsBilled")
                If db.ReturnValue < 1 Then
                    appendError("" & db.ReturnValue, "row", "", "")
                    Return db.ReturnValue
                End If
            Else
                appendError(CStr(-308), "row", "", "")
                Return -308
            End If
        End If

        db.RemoveParameters(False)
        ' The UpdateProjectStatus flag is only sent when the incoming status differs from the
        ' stored one.
        If project("ProjectStatusKey") <> existingStatusKey Then
            db.AddParameter("@UpdateProjectStatus", 1, 0, 0)
        End If
        db.AddParameter("@UserKey", userKey, 0, 0)

        db.AddParameter("@ProjectKey", SqlDbType.Int, key)
        db.AddParameter("@ProjectStatusKey", SqlDbType.Int, project("ProjectStatusKey"))
        db.AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, DBValue(project("ProjectBillingStatusKey"), 0), 0, 0)
        db.AddParameter("@ProjectTypeKey", SqlDbType.Int, 10, DBValue(project("ProjectTypeKey")), 0, 0)
        db.AddParameter("@StatusNotes", DBValue(project("StatusNotes")), 0, 0)
        db.AddParameter("@DetailedNotes", DBValue(project("DetailedNotes")), 0, 0)
        db.AddParameter("@ClientNotes", DBValue(project("ClientNotes")), 0, 0)
        db.AddParameter("@AccountManager", SqlDbType.Int, 10, DBValue(project("AccountManager")), 0, 0)
        db.AddParameter("@ProjectManager", SqlDbType.Int, 10, DBValue(project("ProjectManagerKey")), 0, 0)
        db.AddParameter("@BillingManagerKey", SqlDbType.Int, 10, DBValue(project("BillingManagerKey")), 0, 0)
        db.AddParameter("@KeyPeople1", SqlDbType.Int, 10, DBValue(project("KeyPeople1")), 0, 0)
        db.AddParameter("@KeyPeople2", SqlDbType.Int, 10, DBValue(project("KeyPeople2")), 0, 0)
        db.AddParameter("@KeyPeople3", SqlDbType.Int, 10, DBValue(project("KeyPeople3")), 0, 0)
        db.AddParameter("@KeyPeople4", SqlDbType.Int, 10, DBValue(project("KeyPeople4")), 0, 0)
        db.AddParameter("@KeyPeople5", SqlDbType.Int, 10, DBValue(project("KeyPeople5")), 0, 0)
        db.AddParameter("@KeyPeople6", SqlDbType.Int, 10, DBValue(project("KeyPeople6")), 0, 0)
        db.AddParameter("@ProjectColor", SqlDbType.VarChar, 10, DBValue(project("ProjectColor")), 0, 0)
        db.AddParameter("@Closed", SqlDbType.Int, 10, closeProject, 0, 0)
        db.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, project("ClientProjectNumber"), 0, 0)
        db.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(project("ProjectDueDate")), False), 0, 0)
        db.AddParameter("@UpdateFrom", SqlDbType.VarChar, 50, "Platinum", 0, 0)
        db.AddParameter("@RetainerKey", SqlDbType.Int, 10, DBValue(project("RetainerKey")), 0, 0)
        db.AddParameter("@CampaignKey", SqlDbType.Int, 10, DBValue(campaignKey, 0), 0, 0)
        db.AddParameter("@PlanningProjectKey", SqlDbType.Int, 10, DBValue(project("PlanningProjectKey"), 0), 0, 0)
        db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(project("ProjectStartDate")), False), 0, 0)
        db.AddParameter("@OfficeKey", SqlDbType.Int, 10, DBValue(project("OfficeKey")), 0, 0)
        db.ExecNonQuery("sptProjectUpdateStatus2")
        ' A negative result here is only recorded through appendError. Processing continues and
        ' the method still returns the key.
        If db.ReturnValue < 0 Then
            appendError("" & db.ReturnValue, "row", "", "")
        End If

        Dim projectNumber As String = OverrideBlank(project("ProjectNumber"))
        Dim projectAudit As New ArrayList


        ' Rescheduling runs after the update so it works from the newly saved dates.
        If updateProjectReschedule Then
            rescheduleProject(key, userKey, automationList, False)
        End If

        Dim accountManagerKey As Long = OverrideNull(dr("AccountManager"), 0)
        Dim billingManagerKey As Long = OverrideNull(dr("BillingManagerKey"), 0)
        Dim billingStatusKey As Long = OverrideNull(dr("ProjectBillingStatusKey"), 0)
        Dim detailedNotes As String = OverrideBlank(dr("DetailedNotes"))
        Dim clientNotes As String = OverrideBlank(dr("ClientNotes"))
        Dim statusNotes As String = OverrideBlank(dr("StatusNotes"))
        Dim clientProjectNumber As String = OverrideBlank(dr("ClientProjectNumber"))
        Dim projectOfficeKey As String = OverrideBlank(dr("OfficeKey"))

        ' newProject acts as a set of the names in cols, where a non-Nothing lookup means the name
        ' was listed. For example, cols "productionDashProjectStatus,Other" enables the status
        ' block below and skips the billing status block.
        Dim newProject = New ASObject
        'setup the collection from the cols list
        Dim colList As String()
        If cols.Length > 0 Then
            colList = cols.Split(","c)
            For Each itm As String In colList
                newProject(itm) = True
            Next
        End If

        ' project is replaced by the freshly reloaded row. From here on, comparisons are between
        ' the stored values before and after the update, not the raw incoming values.
        project = getASObjectFromDataRow(GetProjectRow(key), False)

        ' When logChanges reports a change, the schedule is notified that this project was
        ' updated.
        If logChanges(project, dr, cols) Then
            Schedule.scheduleUpdatedRTN(companyKey, userKey, key, "")
        End If


        If cols.Length = 0 Or newProject("productionDashProjectBillingStatus") IsNot Nothing Then
            ' A billing status that differs between the before and after rows raises a
            ' "billingStatus" automation event and notifies users. The True argument marks the
            ' notification as a billing status change.
            If billingStatusKey <> OverrideBlank(project("ProjectBillingStatusKey"), 0, "") Then
                addAutomationEvent("project", "billingStatus", key,
                                   billingStatusKey,
                                   project("ProjectBillingStatusKey"),
                                   Nothing, False, Nothing)

                notifyProjectStatusUsers(key,
                                        billingStatusKey,
                                        project("ProjectBillingStatusKey"),
                                        companyKey, userKey, userEmail, True)
            End If
        End If

        If cols.Length = 0 Or newProject("productionDashProjectStatus") IsNot Nothing Then
            ' A status that differs raises a "status" automation event and a notification with
            ' False, which separates it from the billing status case above.
            If existingStatusKey <> OverrideBlank(project("ProjectStatusKey"), 0, "") Then
                addAutomationEvent("project", "status", key,
                                   existingStatusKey,
                                   project("ProjectStatusKey"),
                                   Nothing, False, Nothing)

                notifyProjectStatusUsers(key,
                                        existingStatusKey,
                                        project("ProjectStatusKey"),
                                        companyKey, userKey, userEmail, False)
            End If
        End If

        ' The log texts were built during the date comparisons from the before row and the
        ' incoming values.
        If updateProjectCompleteDate Then
            logEvent(companyKey, userKey, "Project", key, "Project Complete Date Changed", key, compDateLogText, projectNumber, "", 0)
        End If

        If updateProjectStartDate Then
            logEvent(companyKey, userKey, "Project", key, "Project Start Date Changed", key, StartDateLogText, projectNumber, "", 0)
        End If

        ' Reaching this line means no early failure code was returned, so the caller receives the
        ' project key.
        Return key
    End Function

End Class
End Namespace
