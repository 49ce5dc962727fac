' Handles billing worksheet requests from a remote client: mass adjustments to labor and expense
' totals, status changes through review and approval, linking child worksheets under a parent,
' time write-offs or splits, and expense splits. Each public entry point calls initRequest, checks
' access to the tBilling record, passes request values to stored procedures through the shared d
' parameter list, and ends with setResponse so that appended errors reach the client. Because d's
' parameters are shared, each call clears them with RemoveParameters before adding its own. When
' Avalara is enabled with auto-calculation disabled, a mass change marks the worksheet tax-dirty,
' and updateWorksheetStatus then refuses approval (status 4) until that flag is cleared.
Imports WJAPP.Modules.ProjectMgmt
Imports Aspose.Pdf.LogicalStructure

Namespace WJAPP.Modules.Billing
Partial Public Class Worksheet
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Runs up to two mass changes for each worksheet in the request array: a labor-only pass and
    ''' an expense-only pass, each posted through commitMassChange. A pass runs only when its
    ''' current total is nonzero and differs from the requested new value, so a worksheet whose
    ''' labor total is 0 gets no labor pass even if a change was entered.
    ''' </summary>
    Public Function commitMassChangeMaster(ByVal request As ASObject) As ASObject

        If Not (initRequest(request, True)) Then Return response

        Dim worksheets As Array = CType(parms.item("worksheets"), Array)
        Dim worksheet As ASObject

        For Each worksheet In worksheets

            ' only adjust labor if I've changed something
            If u.OverrideBlank(worksheet.item("LaborTotal"), 0.0, "") <> 0 And _
            u.OverrideBlank(worksheet.item("LaborTotal"), 0.0, "") <> u.OverrideBlank(worksheet.item("LaborChange"), 0.0, "") Then

                ' NewTotal is the target for the whole worksheet, so the untouched expense total
                ' is added to the new labor amount. Example: LaborTotal 500, LaborChange 400 and
                ' ExpenseTotal 200 give NewTotal 600 and a labor-only adjustment.
                worksheet.item("NewTotal") = u.OverrideBlank(worksheet.item("ExpenseTotal"), 0.0, "") + u.OverrideBlank(worksheet.item("LaborChange"), 0.0, "")

                commitMassChange(worksheet, MassChangeType.LaborOnly)

            End If

            ' A worksheet already adjusted for labor above can be adjusted again here. NewTotal is
            ' overwritten and built from the original LaborTotal plus the new expense amount:
            ' LaborTotal 500 and ExpenseChange 150 give 650.
            If u.OverrideBlank(worksheet.item("ExpenseTotal"), 0.0, "") <> 0 And _
            u.OverrideBlank(worksheet.item("ExpenseTotal"), 0.0, "") <> u.OverrideBlank(worksheet.item("ExpenseChange"), 0.0, "") Then

                worksheet.item("NewTotal") = u.OverrideBlank(worksheet.item("LaborTotal"), 0.0, "") + u.OverrideBlank(worksheet.item("ExpenseChange"), 0.0, "")

                commitMassChange(worksheet, MassChangeType.ExpenseOnly)

            End If

        Next

        Return setResponse()

    End Function

    ''' <summary>
    ''' Posts one mass change through sptBillingMassChange. An access failure appends the denial and
    ''' returns without touching the database, so commitMassChangeMaster moves on to the next
    ''' worksheet. The type decides which adjust flags are sent. The default, UseClient, takes the
    ''' labor-only flag from the worksheet itself.
    ''' </summary>
    Private Sub commitMassChange(ByVal worksheet As ASObject, Optional ByVal type As MassChangeType = MassChangeType.UseClient)

        If Not checkAccess("tBilling", u.OverrideBlank(worksheet.item("BillingKey"), 0, "")) Then
            appendAccessDenied()
            Return
        End If

        ' The auto-calculate preference is read only when Avalara is enabled, so the dirty flag
        ' below is never set for companies without it.
        Dim avalaraEnabled As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
        Dim avalaraDisableAutoCalculate As Boolean = False
        If avalaraEnabled <> 0 Then
            avalaraDisableAutoCalculate = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
        End If

        d.RemoveParameters()
        d.AddParameter("@BillingKey", _
            worksheet.item("BillingKey"), GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@UserKey", _
            userKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@MassChangeOption", _
            worksheet.item("MassChangeOption"), GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@NewTotal", _
            u.OverrideBlank(worksheet.item("NewTotal"), 0.0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@WriteOffReasonKey", _
            u.DBValue(u.OverrideBlank(worksheet.item("WriteOffReasonKey"), 0, ""), -1), GALTEVIO.Framework.Database.ParameterDirecton._input)

        d.AddParameter("@PostingDate", _
            u.DBValue(worksheet.item("PostingDate")), GALTEVIO.Framework.Database.ParameterDirecton._input)

        ' Comments are cut to 2000 characters before they are sent.
        d.AddParameter("@EditComments", _
            u.DBValue(Left(u.OverrideBlank(worksheet.item("EditComments")), 2000)), GALTEVIO.Framework.Database.ParameterDirecton._input)

        Select Case type
            Case MassChangeType.LaborOnly
                d.AddParameter("@AdjustToBillLaborOnly", _
                    1, GALTEVIO.Framework.Database.ParameterDirecton._input)
                d.AddParameter("@AdjustToBillExpenseOnly", _
                    0, GALTEVIO.Framework.Database.ParameterDirecton._input)
            Case MassChangeType.ExpenseOnly
                d.AddParameter("@AdjustToBillLaborOnly", _
                    0, GALTEVIO.Framework.Database.ParameterDirecton._input)
                d.AddParameter("@AdjustToBillExpenseOnly", _
                    1, GALTEVIO.Framework.Database.ParameterDirecton._input)
            ' Only the labor-only flag is sent in this case; the expense-only parameter is left
            ' off entirely.
            Case Else
                d.AddParameter("@AdjustToBillLaborOnly", _
                    u.OverrideBlank(worksheet.item("AdjustToBillLaborOnly"), 0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)
        End Select

        d.ExecNonQuery("sptBillingMassChange")

        ' After the totals change, the worksheet is marked tax-dirty; updateWorksheetStatus blocks
        ' approval while this flag is set. The parameter list is cleared first because it still
        ' holds the mass change inputs.
        If avalaraDisableAutoCalculate Then
            d.RemoveParameters()
            d.AddParameter("@BillingKey", worksheet.item("BillingKey"), GALTEVIO.Framework.Database.ParameterDirecton._input)
            d.AddParameter("@AvalaraDirty", 1, GALTEVIO.Framework.Database.ParameterDirecton._input)
            d.ExecNonQuery("sptBillingUpdateAvalaraDirty")
        End If

    End Sub

    ''' <summary>
    ''' Moves a worksheet to a new status, then logs the event and sends notifications. It repeats
    ''' the logging and notifications for each child when the worksheet is a parent. In the code,
    ''' status 1 is logged as unapproved, 2 as reviewed, 3 as rejected and 4 as approved. A negative
    ''' return from sptBillingChangeStatus ends the request with an error before any logging or
    ''' child handling.
    ''' </summary>
    Public Function updateWorksheetStatus(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim billingKey As Long = u.OverrideBlank(parms("billingKey"),0,"")
        Dim billingID As String = u.OverrideBlank(parms("billingID"))
        Dim status As Integer = u.OverrideBlank(parms("status"),0,"")

        ' These client values are replaced by the stored keys after the status change if the row
        ' is found.
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
        Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), 0, "")

        Dim stEventSize As String = ""
        Dim stDescription As String = ""

        Dim sql as string

        Dim avalaraEnabled As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
        Dim avalaraDisableAutoCalculate As Boolean = False

        Dim dr as DataRow
        Dim oldStatus As Integer = 0
        Dim htDr2 As Hashtable = New Hashtable()

        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        ' memorialize which billing worksheet we're dealing with
        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
        Dim dr2 As DataRow = d.ExecuteDataRow("sptBillingGet")

        ' The old status of the worksheet and of each child is captured before
        ' sptBillingChangeStatus runs. The notifications further down choose "approval" or
        ' "review" from the status held before the change.
        If IsNothing(dr2) = False Then
            oldStatus = u.OverrideBlank(dr2.Item("Status"), 0, "")

            If u.OverrideBlank(dr2.Item("ParentWorksheet"), 0, "") = 1 Then
                d.RemoveParameters()
                d.AddParameter("@BillingKey", billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
                Dim dv2 As DataView = d.ExecuteDataView("sptBillingGetList")

                For Each drv2 As DataRowView In dv2
                    ' Maps each child key to its pre-change status. A child missing from this
                    ' table falls back to the parent's old status later.
                    htDr2.Item(u.OverrideBlank(drv2.Item("BillingKey"), 0, "")) = u.OverrideBlank(drv2.Item("Status"), 0, "")
                Next
            End If
        End If

        If avalaraEnabled <> 0 Then
            avalaraDisableAutoCalculate = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
        End If

        ' Approval is refused while the worksheet is still tax-dirty from a mass change, so taxes
        ' must be recalculated first. Other status changes are not checked.
        If avalaraDisableAutoCalculate And status = 4 Then
            d.RemoveParameters()
            d.AddParameter("@BillingKey", billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)

            dr = d.ExecuteDataRow("sptBillingGet")

            If u.OverrideBlank(dr.Item("AvalaraDirty"), False, "") Then
                appendError("You must recalculate taxes before approving this worksheet.", "row",)
                Return setResponse()
            End If

        End If

        d.RemoveParameters()
        d.AddParameter("@BillingKey", _
            billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)

        d.AddParameter("@UserKey", _
            userKey, GALTEVIO.Framework.Database.ParameterDirecton._input)


        d.AddParameter("@Status", _
            status, GALTEVIO.Framework.Database.ParameterDirecton._input)

        ' Approval comments are sent only when the client included the key; otherwise the
        ' parameter is left off.
        If parms.containsKey("approvalComments") Then
            d.AddParameter("@ApprovalComments", _
                u.OverrideBlank(parms("approvalComments")), GALTEVIO.Framework.Database.ParameterDirecton._input)
        End If

        d.ExecNonQuery("sptBillingChangeStatus")

        If d.ReturnValue < 0 then
            ' The procedure's negative code is shifted down by 100 before being reported, so a
            ' return of -2 becomes error -102.
            appendError(d.ReturnValue - 100,"row",,)
            Return setResponse()
        Else

            ' A status outside 1 to 4 leaves both strings empty, so the event is logged without a
            ' size or description.
            Select case status
                Case 1
                    stEventSize = "Unapproved"
                    stDescription = "Billing Worksheet " & billingID & " was unapproved"
                Case 2
                    stEventSize = "Reviewed"
                    stDescription = "Billing Worksheet " & billingID & " was reviewed and submitted for approval"
                Case 3
                    stEventSize = "Rejected"
                    stDescription = "Billing Worksheet " & billingID & " was rejected"
                Case 4
                    stEventSize = "Approved"
                    stDescription = "Billing Worksheet " & billingID & " was approved"
            End Select

            d.RemoveParameters()
            d.AddParameter("@BillingKey", billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
            ' Project and campaign keys are read back from tBilling so the logged event uses the
            ' stored values rather than what the client sent.
            sql = "SELECT ProjectKey, CampaignKey FROM tBilling (NOLOCK) WHERE BillingKey = @BillingKey"
            Dim drKeys As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            If Not drKeys Is Nothing Then
                projectKey = u.OverrideNull(drKeys("ProjectKey"), 0)
                campaignKey = u.OverrideNull(drKeys("CampaignKey"), 0)
            End If
            f.LogEvent(userKey, "Billing Worksheet", billingKey, stEventSize, projectKey, stDescription, "ID " & billingID, , campaignKey)

            billingUpdatedRTN(billingKey, RTNUpdateEntity.Worksheet)

            ' A worksheet that was at status 2 before this call is reported as leaving approval.
            ' Any other prior status, including 0 when the row was not found, is reported as
            ' leaving review.
            Dim targetStatus As String = If(oldStatus = 2, "approval", "review")
            Dim stType As String

            Select Case status
                Case 3
                    stType = "rejected"
                Case 4
                    stType = "approved"
                Case Else
                    stType = "cancelled"
            End Select

            ' A move to status 2 is reported to the notification as approved. Status 1 and any
            ' other unlisted status fall through to cancelled.
            Dim updateStatus As String = stType
            If status = 2 Then updateStatus = "approved"

            u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.Billing, billingKey, updateStatus, False, targetStatus)

            ' Unapproving or submitting for review also triggers a notification to the worksheet
            ' approver.
            If status = 1 OrElse status = 2 Then
                notifyWorksheetApprover(billingKey)
            End If
        End If

        ' update batch-level approvals
        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
        ' The row is read again after the change. If nothing comes back, parent stays False and
        ' the children are skipped.
        Dim dr1 As DataRow = d.ExecuteDataRow("sptBillingGet")

        Dim parent as Boolean

        if d.Populated then
            parent = (u.OverrideBlank(dr1.Item("ParentWorksheet"),0,"") <> 0)
        end if

        If parent Then
            Dim childBillingKey As Long
            Dim childBillingID As Long
            Dim childCampaignKey As Long
            Dim childProjectKey As Long
            Dim childStatus As Long

            d.RemoveParameters()
            d.AddParameter("@BillingKey", billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
            Dim dv1 as DataView = d.ExecuteDataView("sptBillingGetList")
            ' The child list is added to the response as the childWorksheets table before the
            ' Populated check, so it is returned even when empty.
            addTable(dv1.toTable(), "childWorksheets")

            if d.Populated then
                For Each drv As DataRowView In dv1
                    childBillingKey = u.OverrideNull(drv("BillingKey"), 0)
                    childBillingID = u.OverrideNull(drv("BillingID"), 0)
                    childCampaignKey = u.OverrideNull(drv("CampaignKey"), 0)
                    childProjectKey = u.OverrideNull(drv("ProjectKey"), 0)
                    childStatus = u.OverrideNull(drv("Status"), 0)

                    ' Children receive the same event labels as the parent, built with the child's
                    ' own ID.
                    Select case status
                        Case 1
                            stEventSize = "Unapproved"
                            stDescription = "Billing Worksheet " & childBillingID & " was unapproved"
                        Case 2
                            stEventSize = "Reviewed"
                            stDescription = "Billing Worksheet " & childBillingID & " was reviewed and submitted for approval"
                        Case 3
                            stEventSize = "Rejected"
                            stDescription = "Billing Worksheet " & childBillingID & " was rejected"
                        Case 4
                            stEventSize = "Approved"
                            stDescription = "Billing Worksheet " & childBillingID & " was approved"
                    End Select

                    d.RemoveParameters()
                    d.AddParameter("@ChildBillingKey", childBillingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
                    sql = "SELECT ProjectKey from tBilling where BillingKey = @ChildBillingKey"
                    ' The child's project key from the list is replaced by a fresh lookup, and a
                    ' missing value yields 0.
                    childProjectKey = u.OverrideNull(d.ExecScalar(CommandType.Text, sql),0)

                    f.LogEvent(userKey, "Billing Worksheet", childBillingKey, stEventSize, childProjectKey, stDescription, "ID " & childBillingID, , childCampaignKey)

                    billingUpdatedRTN(childBillingKey, RTNUpdateEntity.Worksheet)

                    ' The child's own pre-change status from the snapshot decides between approval
                    ' and review. The parent's old status is used when the child was not in the
                    ' snapshot.
                    Dim targetStatus As Integer = oldStatus

                    If htDr2.ContainsKey(childBillingKey) Then
                        targetStatus = u.OverrideBlank(htDr2.Item(childBillingKey), CLng(oldStatus), "")
                    End If

                    Dim childTargetStatus As String = If(targetStatus = 2, "approval", "review")
                    Dim childStType As String

                    Select Case status
                        Case 3
                            childStType = "rejected"
                        Case 4
                            childStType = "approved"
                        Case Else
                            childStType = "cancelled"
                    End Select

                    Dim childUpdateStatus As String = childStType
                    If status = 2 Then childUpdateStatus = "approved"

                    u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.Billing, childBillingKey, childUpdateStatus, False, childTargetStatus)

                    If status = 1 OrElse status = 2 Then
                        notifyWorksheetApprover(childBillingKey)
                    End If
                Next
            End If
        End If

        Return setResponse()

    End Function


    ''' <summary>
    ''' Links the selected worksheets under the parent worksheet named in billingWorksheet, after
    ''' checking access to that parent.
    ''' </summary>
    Public Function addWorksheets(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim selectedWorksheets As Object
        Dim worksheet As ASObject

        worksheet = CType(parms("billingWorksheet"), ASObject)
        Dim billingKey As Long = u.OverrideBlank(worksheet("BillingKey"), 0, "")
        selectedWorksheets = parms("selectedWorksheets")

        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        addWorksheets(billingKey, selectedWorksheets)

        Return setResponse()

    End Function


    ''' <summary>
    ''' Checks access to every selected worksheet before linking any of them, so one denied child
    ''' stops the whole request without leaving a partial batch. Each child is then attached to the
    ''' parent through sptBillingAddChild, one call per child.
    ''' </summary>
    Private Sub addWorksheets(ByVal billingKey As Long, ByVal selectedWorksheets As Array)

        For Each selected In selectedWorksheets

            Dim childKey As Long = selected("BillingKey")

            If Not checkAccess("tBilling", childKey) Then
                appendAccessDenied()
                Return
            End If

        Next

        For Each worksheet In selectedWorksheets

            Dim newChildKey As Long = worksheet("BillingKey")

            d.RemoveParameters()
            d.AddParameter("@BillingKey", billingKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
            d.AddParameter("@NewChildKey", newChildKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
            d.ExecNonQuery("sptBillingAddChild")

        Next

    End Sub

    ''' <summary>
    ''' Writes off part of a labor transaction through spBillingTimeWriteOff, or only splits it when
    ''' WriteOff is 0.
    ''' </summary>
    Public Function partialWriteOff(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim transaction As ASObject = parms.item("transaction")
        Dim billingKey As Long = u.OverrideBlank(transaction.item("BillingDetailKey"), 0, "")
        Dim billingDetailKey As Long
        Dim errorMessage As String = ""

        If Not checkAccess("tBilling", u.OverrideBlank(transaction.item("BillingKey"), 0, "")) Then Return setResponseAccessDenied

        ' process the write off
        d.RemoveParameters()

        d.AddParameter("@TimeKey", _
            u.OverrideBlank(transaction.item("TranKey"), ""), GALTEVIO.Framework.Database.ParameterDirecton._input)
        ' Hours are sent as a decimal parameter, and a blank quantity becomes 0.
        d.AddParameter("@WriteOffHours", System.Data.SqlDbType.Decimal, 24, _
            u.OverrideBlank(transaction.item("WriteOffQuantity"), 0.0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)

        d.AddParameter("@WriteOffReasonKey", _
            u.DBValue(transaction.item("WriteOffReasonKey"), 0), GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@UserKey", _
            userKey, GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@EditComments", _
            Left(u.OverrideBlank(transaction.item("WriteOffComments"), ""), 2000), GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@PostingDate", System.Data.SqlDbType.SmallDateTime, 16, _
            u.DBValue(u.OverrideBlank(transaction.item("WriteOffPostingDate"), "")), GALTEVIO.Framework.Database.ParameterDirecton._input)
        d.AddParameter("@BillingKey", _
            u.OverrideBlank(transaction.item("BillingKey"), 0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)

        ' A WriteOff of 0 or blank means split without writing off. Only in that case is the
        ' Overtime flag passed.
        If u.OverrideBlank(transaction.item("WriteOff"), 0, "") = 0 Then
            d.AddParameter("@SplitOnly", 1, GALTEVIO.Framework.Database.ParameterDirecton._input)
            d.AddParameter("@Overtime", u.OverrideBlank(transaction.item("Overtime"), 0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)
        Else
            d.AddParameter("@SplitOnly", 0, GALTEVIO.Framework.Database.ParameterDirecton._input)
        End If

        d.ExecNonQuery("spBillingTimeWriteOff")

        ' Any negative return is reported with the same error code "-3", whatever value the
        ' procedure returned.
        If d.ReturnValue < 0 Then
            appendError("-3", "row",,)
        Else
            billingDetailKey = d.ReturnValue
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Splits an expense transaction by cost through spBillingSplitExpense, posting on the transfer
    ''' date. Known negative returns -1 and -2 get specific messages, other negative returns include
    ''' the code in the message, and any exception is reported as an error. The response is returned
    ''' in every case.
    ''' </summary>
    Public Function splitExpense(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim transaction As Object = parms("transaction")
        If Not checkAccess("tBilling", u.OverrideBlank(transaction("BillingKey"), 0, "")) Then Return setResponseAccessDenied()

        Try

            d.RemoveParameters()

            d.AddParameter("@Entity", _
                    u.OverrideBlank(transaction("Type"), ""), GALTEVIO.Framework.Database.ParameterDirecton._input)

            d.AddParameter("@EntityKey", _
                u.OverrideBlank(transaction("TranKey"), 0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)

            d.AddParameter("@BillingDetailKey", _
                u.OverrideBlank(transaction("BillingDetailKey"), 0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)

            d.AddParameter("@UserKey", _
                userKey, GALTEVIO.Framework.Database.ParameterDirecton._input)

            d.AddParameter("@SplitTotalCost", _
                u.OverrideBlank(transaction("TotalCost"), 0.0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)

            d.AddParameter("@SplitBillableCost", _
                u.OverrideBlank(transaction("BillableCost"), 0.0, ""), GALTEVIO.Framework.Database.ParameterDirecton._input)

            ' The transfer date is passed as sent, without the blank handling used for the other
            ' fields.
            d.AddParameter("@PostingDate", _
                transaction("TransferDate"), GALTEVIO.Framework.Database.ParameterDirecton._input)

            ' release in the rpt sprocs
            d.ExecNonQuery(CommandType.StoredProcedure, "spBillingSplitExpense", True)

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("Error performing an adjustment/transfer after WIP posting during expense split", "row",,)
                    Case -2
                        appendError("Unexpected error during expense split", "row",,)
                    Case Else
                        appendError("Unexpected error " & d.ReturnValue & " during expense split", "row",,)
                End Select
            End If
        Catch ex As Exception
            appendError(ex.Message, "row",,)
        End Try
        Return setResponse()

    End Function
End Class
End Namespace
