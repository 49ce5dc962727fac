' These handlers maintain the people attached to one approval step of a review round: its
' approvers, its notify-only users, and a single approver's due date. Each handler starts with
' initRequest, reads its inputs from Parms, runs stored procedures or text commands through db,
' and returns SetResponse(). The two list handlers load the step's current rows, delete rows
' missing from the incoming list, and insert entries not yet stored. The approver handler also
' updates order, due date and reminder for entries that already exist, refreshes step status
' names, and may advance the step once no open approver remains.
Imports System.Web.Security.Membership
Imports System.Web.Mail
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Modules
Imports System.Web

Namespace WJAPP.Modules.Projects
Partial Public Class Round : Inherits GALTEVIO.Framework.TransactionEntryBase


    ''' <summary>
    ''' Reads the step entity from "Data" and the full desired approver list from "ApprovalUsers".
    ''' The response data always carries updatedStepAction, and carries steps only when the step is
    ''' advanced.
    ''' </summary>
    Public Function updateApprovers(ByVal request As ASObject) As ASObject
        ' When initRequest rejects the request, the current response is returned and no database
        ' work happens.
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim cmdText As String = ""
        ' UpdatedFields and NextReminder hold SET fragments that each begin with a comma. They are
        ' built for one existing approver at a time and cleared after that approver.
        Dim UpdatedFields As String = ""
        Dim NextReminder As String = ""
        ' Set only when at least one stored approver is deleted; it gates the completion check
        ' near the end.
        Dim remResetFlag As Boolean = False
        Dim entityData As New ASObject
        Dim entityIsActiveStep As Boolean = False
        entityData = CType(Parms("Data"), ASObject)
        Dim userArray As Array
        userArray = CType(Parms("ApprovalUsers"), Array)
        ' The incoming keys are gathered so each stored row can be tested for membership before
        ' the insert and update passes.
        Dim assignedUsers As New ArrayList
        For Each approvalUser As Object In userArray
            assignedUsers.Add(approvalUser("AssignedUserKey"))
        Next

        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, util.DBValue(entityData("ApprovalStepKey")), 0, 0)
        ' A Nothing result is treated as "no stored approvers", so every incoming user is inserted
        ' as new.
        Dim stepUsers As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")

        If stepUsers IsNot Nothing Then
            ' Each stored approver whose key is not in the incoming list is deleted. This pass
            ' runs before RowFilter is ever set, so it sees every stored row.
            For Each row As DataRow In stepUsers.Table.Rows
                If Not assignedUsers.Contains(CLng(row("AssignedUserKey"))) Then
                    cmdText = "Delete tApprovalStepUser Where ApprovalStepKey = " & util.SQLKey(entityData("ApprovalStepKey")) & " And AssignedUserKey = " & row("AssignedUserKey")
                    db.ExecNonQuery(CommandType.Text, cmdText, True)
                    remResetFlag = True
                End If
            Next
        End If

        If stepUsers Is Nothing Then
            For Each approvalUser As Object In userArray
                Dim activeUser As Integer
                ' A blank or zero EnableRouting makes each new approver active at once (ActiveUser
                ' 1). Any other value stores them inactive. For example, EnableRouting 1 gives
                ' ActiveUser 0.
                If util.OverrideBlank(entityData("EnableRouting"), 0, "") = 0 Then
                    activeUser = 1
                Else
                    activeUser = 0
                End If
                db.RemoveParameters(False)
                db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, util.DBValue(entityData("ApprovalStepKey")), 0, 0)
                db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, util.DBValue(approvalUser("AssignedUserKey")), 0, 0)
                db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, util.DBValue(approvalUser("DisplayOrder")), 0, 0)
                db.AddParameter("@ActiveUser", SqlDbType.Int, 16, activeUser, 0, 0)
                db.ExecNonQuery("sptApprovalStepUserInsert")
                ' A negative return means the insert did not happen. Only -1 is reported, as error
                ' "-4", and other negatives pass silently. A successful insert sets the step's
                ' reminder.
                If db.ReturnValue < 0 Then
                    If db.ReturnValue = -1 Then appendError("-4", "row", "", "")
                Else
                    GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(CLng(entityData("ApprovalStepKey")), 0, "tReviewRound", 1)
                End If
            Next
        Else
            For Each approvalUser As Object In userArray
                ' The filter narrows the view to this user's stored row. A count of 0 means the
                ' approver is new and goes through the same insert path as above.
                stepUsers.RowFilter = "AssignedUserKey = " & approvalUser("AssignedUserKey")
                If stepUsers.Count = 0 Then
                    Dim activeUser As Integer
                    If util.OverrideBlank(entityData("EnableRouting"), 0, "") = 0 Then
                        activeUser = 1
                    Else
                        activeUser = 0
                    End If
                    db.RemoveParameters(False)
                    db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, util.DBValue(entityData("ApprovalStepKey")), 0, 0)
                    db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, util.DBValue(approvalUser("AssignedUserKey")), 0, 0)
                    db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, util.DBValue(approvalUser("DisplayOrder")), 0, 0)
                    db.AddParameter("@ActiveUser", SqlDbType.Int, 16, activeUser, 0, 0)
                    db.ExecNonQuery("sptApprovalStepUserInsert")
                    If db.ReturnValue < 0 Then
                        If db.ReturnValue = -1 Then appendError("-4", "row", "", "")
                    Else
                        GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(CLng(entityData("ApprovalStepKey")), 0, "tReviewRound", 1)
                    End If
                Else
                    ' Due dates are compared as strings against the value the client originally
                    ' loaded. A changed date is converted from the entity's TimeZoneIndex to UTC
                    ' in ISO form, and a cleared date becomes NULL.
                    If util.OverrideBlank(approvalUser("DueDate")) <> util.OverrideBlank(approvalUser("OriginalDueDate")) Then
                        UpdatedFields = ",DueDate=" & If(util.OverrideBlank(approvalUser("DueDate")) = "", "NULL", "'" & util.ToUTCTime(CDate(approvalUser("DueDate")), CInt(entityData("TimeZoneIndex"))).ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "'")
                    End If
                    If util.OverrideBlank(approvalUser("NextReminder")) <> util.OverrideBlank(approvalUser("OriginalNextReminder")) Then
                        ' The reminder is converted with ToUniversalTime, which uses the server's
                        ' local zone rather than TimeZoneIndex.
                        NextReminder = ",NextReminder=" & If(util.OverrideBlank(approvalUser("NextReminder")) = "", "NULL", "'" & CDate(approvalUser("NextReminder")).ToUniversalTime.ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "'")
                    End If
                    ' A changed display order sends one update that carries the order plus any
                    ' fragments. Otherwise the three branches below choose fragments. Replace
                    ' strips every comma, so ",DueDate=NULL" becomes "DueDate=NULL"; the formatted
                    ' dates contain no commas. When both fragments are present, NextReminder keeps
                    ' its comma as the separator.
                    If stepUsers(0)("DisplayOrder") <> approvalUser("DisplayOrder") Then
                        cmdText = "Update tApprovalStepUser Set DisplayOrder = " & util.SQLNumber(approvalUser("DisplayOrder")) & UpdatedFields & NextReminder & " Where ApprovalStepKey = " & util.SQLKey(entityData("ApprovalStepKey")) & " And AssignedUserKey = " & util.SQLKey(approvalUser("AssignedUserKey"))
                        db.ExecNonQuery(CommandType.Text, cmdText, True)
                    ElseIf NextReminder.Length > 0 And UpdatedFields.Length = 0 Then
                        cmdText = "Update tApprovalStepUser Set " & NextReminder.Replace(",", "") & " Where ApprovalStepKey = " & util.SQLKey(entityData("ApprovalStepKey")) & " And AssignedUserKey = " & util.SQLKey(approvalUser("AssignedUserKey"))
                        db.ExecNonQuery(CommandType.Text, cmdText, True)
                    ElseIf NextReminder.Length = 0 And UpdatedFields.Length > 0 Then
                        cmdText = "Update tApprovalStepUser Set " & UpdatedFields.Replace(",", "") & " Where ApprovalStepKey = " & util.SQLKey(entityData("ApprovalStepKey")) & " And AssignedUserKey = " & util.SQLKey(approvalUser("AssignedUserKey"))
                        db.ExecNonQuery(CommandType.Text, cmdText, True)
                    ElseIf NextReminder.Length > 0 And UpdatedFields.Length > 0 Then
                        cmdText = "Update tApprovalStepUser Set " & UpdatedFields.Replace(",", "") & NextReminder & " Where ApprovalStepKey = " & util.SQLKey(entityData("ApprovalStepKey")) & " And AssignedUserKey = " & util.SQLKey(approvalUser("AssignedUserKey"))
                        db.ExecNonQuery(CommandType.Text, cmdText, True)
                    End If
                    ' The reminder is reset only when the due date was not changed. It uses the
                    ' step key carried on the approver entry.
                    If UpdatedFields.Length = 0 Then GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(CLng(approvalUser("ApprovalStepKey")), 0, "tReviewRound", 1)
                    ' Cleared so the next approver does not reuse these fragments.
                    UpdatedFields = ""
                    NextReminder = ""
                End If
            Next
        End If

        ' Status names are refreshed only for a positive step key, after all inserts, deletes and
        ' updates have run.
        If util.OverrideBlank(entityData("ApprovalStepKey"), 0, "") > 0 Then
            db.RemoveParameters(False)
            db.AddParameter("@ApprovalStepKey", entityData("ApprovalStepKey"), 0, 0)
            db.ExecNonQuery("sptApprovalStepUpdateStatusNames")
        End If

        ' The completion check runs only for the active step, and only after a removal.
        If entityData("ActiveStep") = 1 Then
            If remResetFlag Then
                Dim hasOpenApprover As Boolean = False
                ' Setting i to Length ends the loop at the first open approver.
                For i As Integer = 0 To userArray.Length - 1
                    ' A CompletedUser of 0 marks an approver who has not finished.
                    If userArray(i)("CompletedUser") = 0 Then
                        hasOpenApprover = True
                        i = userArray.Length
                    End If
                Next
                ' With no open approver left, the step is advanced. A nested request holding
                ' stepData and ReviewRoundKey goes to updateApprovalStep, and then the refreshed
                ' round steps are attached to the response.
                If Not hasOpenApprover Then
                    entityIsActiveStep = True
                    Dim stepRequest As New ASObject
                    Dim stepParameters As New ASObject
                    stepParameters.Add("stepData", entityData)
                    stepParameters.Add("ReviewRoundKey", entityData("EntityKey"))
                    stepRequest.Add("parameters", stepParameters)
                    updateApprovalStep(stepRequest, False)
                    Dim steps As Array = getRoundStepsData(CLng(entityData("EntityKey")))
                    data.Add("steps", steps)
                End If
            End If
        End If

        ' True only when updateApprovalStep was called above.
        data("updatedStepAction") = entityIsActiveStep
        Return SetResponse()

    End Function

    ''' <summary>
    ''' Follows the same delete-then-insert sync as updateApprovers, applied to the notify list from
    ''' "NotifyUsers". Stored entries are never updated, and no reminders or routing flags are
    ''' involved.
    ''' </summary>
    Public Function notifiersUpdate(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim cmdText As String = ""
        Dim UpdatedFields As String = ""
        Dim NextReminder As String = ""
        Dim remResetFlag As Boolean = False
        Dim entityData As New ASObject
        entityData = CType(Parms("Data"), ASObject)
        Dim userArray As Array
        userArray = CType(Parms("NotifyUsers"), Array)
        Dim assignedUsers As New ArrayList
        For Each notifyUser As Object In userArray
            assignedUsers.Add(notifyUser("AssignedUserKey"))
        Next

        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, util.DBValue(entityData("ApprovalStepKey")), 0, 0)
        ' A Nothing result means no stored notifiers, so every incoming user is inserted.
        Dim stepNotifiers As DataView = db.ExecuteDataView("sptApprovalStepNotifyUserGetList")

        If stepNotifiers IsNot Nothing Then
            ' Stored notifiers missing from the incoming list are deleted.
            For Each row As DataRow In stepNotifiers.Table.Rows
                If Not assignedUsers.Contains(CLng(row("AssignedUserKey"))) Then
                    cmdText = "Delete tApprovalStepNotify Where ApprovalStepKey = " & util.SQLKey(entityData("ApprovalStepKey")) & " And AssignedUserKey = " & row("AssignedUserKey")
                    db.ExecNonQuery(CommandType.Text, cmdText, True)
                End If
            Next
        End If

        If stepNotifiers Is Nothing Then
            For Each notifyUser As Object In userArray
                db.RemoveParameters(False)
                db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, util.DBValue(entityData("ApprovalStepKey")), 0, 0)
                db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, util.DBValue(notifyUser("AssignedUserKey")), 0, 0)
                db.ExecNonQuery("sptApprovalStepNotifyInsert")
                ' Only a -1 return is reported, as error "-4".
                If db.ReturnValue < 0 Then
                    If db.ReturnValue = -1 Then appendError("-4", "row", "", "")
                End If
            Next
        Else
            For Each notifyUser As Object In userArray
                ' Only users with no stored row are inserted. Existing notifiers are left
                ' untouched.
                stepNotifiers.RowFilter = "AssignedUserKey = " & notifyUser("AssignedUserKey")
                If stepNotifiers.Count = 0 Then
                    db.RemoveParameters(False)
                    db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, util.DBValue(entityData("ApprovalStepKey")), 0, 0)
                    db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, util.DBValue(notifyUser("AssignedUserKey")), 0, 0)
                    db.ExecNonQuery("sptApprovalStepNotifyInsert")
                    If db.ReturnValue < 0 Then
                        If db.ReturnValue = -1 Then appendError("-4", "row", "", "")
                    End If
                End If
            Next
        End If

        Return SetResponse()

    End Function


    ''' <summary>
    ''' Writes one approver's due date for the step given in approvalStepKey. The approver is taken
    ''' from userData, and the date is converted using timeZoneIndex.
    ''' </summary>
    Public Function updateApproverDueDate(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim cmdText As String = ""
        Dim ApprovalStepKey As Long = util.OverrideBlank(parms.Item("approvalStepKey"), 0, "")
        ' Falls back to index 35 when the value is blank.
        Dim timeZoneIndex As Long = util.OverrideBlank(parms.Item("timeZoneIndex"), 35, "")
        Dim redoNotification As Long = util.OverrideBlank(parms.Item("redoNotification"), False, "")
        Dim userData As New ASObject
        userData = CType(parms.Item("userData"), ASObject)
        Dim dueDate As String = ""
        Dim assignedUserKey As Long = util.OverrideBlank(userData.Item("AssignedUserKey"), 0, "")
        Dim userDueDate As String = util.OverrideBlank(userData.Item("DueDate"))
        ' A non-empty DateActivated means the step has already been activated.
        Dim previousDateActivated As String = util.OverrideBlank(userData.Item("DateActivated"))
        Dim modified As Boolean = False

        If previousDateActivated.Length > 0 Then  ' steps has activated 
            ' For an activated step with a blank due date, no command is built, so nothing is
            ' written and resendOptionUpdate comes back False.
            If userDueDate.Length > 0 Then

                ' When redoNotification is set, ResendNotification is set to 1 and
                ' resendOptionUpdate is True. Otherwise the flag is reset to 0.
                If redoNotification Then ' datedue switch to on, send notification again 
                    dueDate = util.ToUTCTime(CDate(userDueDate), timeZoneIndex).ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture)
                    cmdText = "Update tApprovalStepUser Set ResendNotification = 1, DueDate = '" & dueDate & "' Where ApprovalStepKey = " & util.DBValue(ApprovalStepKey).ToString & " And AssignedUserKey = " & util.SQLKey(userData.Item("AssignedUserKey"))
                    modified = True
                Else
                    dueDate = util.ToUTCTime(CDate(userDueDate), timeZoneIndex).ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture)
                    cmdText = "Update tApprovalStepUser Set ResendNotification = 0, DueDate = '" & dueDate & "' Where ApprovalStepKey = " & util.DBValue(ApprovalStepKey).ToString & " And AssignedUserKey = " & util.SQLKey(userData.Item("AssignedUserKey"))
                    modified = False

                End If

            End If

        Else

            ' Before activation, a blank date clears DueDate to NULL and a filled one stores the
            ' UTC value. ResendNotification is left unchanged here.
            If userDueDate.Length = 0 Then
                cmdText = "Update tApprovalStepUser Set  DueDate = NULL " & " Where ApprovalStepKey = " & util.DBValue(ApprovalStepKey).ToString & " And AssignedUserKey = " & util.SQLKey(userData.Item("AssignedUserKey"))
                modified = False
            Else
                dueDate = util.ToUTCTime(CDate(userDueDate), timeZoneIndex).ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture)
                cmdText = "Update tApprovalStepUser Set  DueDate = '" & dueDate & "' Where ApprovalStepKey = " & util.DBValue(ApprovalStepKey).ToString & " And AssignedUserKey = " & util.SQLKey(userData.Item("AssignedUserKey"))
                modified = False
            End If

        End If

        ' cmdText stays empty only in the activated, blank-date case.
        If cmdText.Length > 0 Then
            db.ExecNonQuery(CommandType.Text, cmdText, True)
        End If

        ' These values echo back which approver and step were handled and whether a resend was
        ' requested.
        data.Item("resendOptionUpdate") = modified
        data.Item("approvalStepUserKey") = assignedUserKey
        data.Item("approvalStepKey") = ApprovalStepKey

        Return SetResponse()

    End Function

End Class
End Namespace
