' Saves the edits to one approval step of a review round, and deletes steps. updateLine first
' writes the step's own settings through a stored procedure. It then reconciles the stored
' approver list and notify list with the incoming arrays: stored users missing from the arrays are
' deleted, new users are inserted, and existing approvers get order, due date, reminder and
' active-flag updates. Every database call goes through the shared cmd object, whose parameters
' are cleared before each procedure call. Removing an approver from an active, unpaused step whose
' listed approvers have all completed leads to a call to unPauseHandler, which sendToClient also
' calls directly.
#Region " Imports "

Imports WJAPP.Modules.Projects
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports System.Web

#End Region

Namespace WJAPP.Modules.Projects
    Partial Public Class Round
        Inherits TransactionEntryBase

#Region " Update Line "

        ''' <summary>
        ''' Reads item as a keyed object that must carry ApprovalUsers and NotifyUsers arrays, whose
        ''' entries each expose AssignedUserKey. Step-level values such as ApprovalStepKey,
        ''' TimeZoneIndex, ActiveStep and Pause come from item itself.
        ''' </summary>
        Private Function updateLine(ByVal item As Object) As Long
            '***************************************************************************************************
            ' Function ID:   WJAPP.Modules.Projects.Round.UpdateLine
            '
            ' Subroutine:    UpdateLine
            ' Description:   Update an apporval step and user.
            '***************************************************************************************************
            Dim assignedIDs As New ArrayList
            ' The key lists are used only to find stored rows that no longer appear in the
            ' incoming arrays, so that those rows can be deleted.
            Dim notifyIDs As New ArrayList
            Dim assignedUsers As Array = item("ApprovalUsers")
            Dim notifyUsers As Array = item("NotifyUsers")
            Dim strSQLCurrent As String = ""
            Dim updateFields As String = ""
            Dim nextUpdate As String = ""
            Dim dv As DataView
            '
            ' process ApprovalUsers
            Dim user As ASObject
            ' Becomes True only when a stored approver row is deleted. It is the gate for the
            ' unpause check at the end of the method.
            Dim unpauseCheck As Boolean = False

            '
            ' create list of email to check
            For Each user In assignedUsers
                assignedIDs.Add(user("AssignedUserKey"))
            Next
            '
            ' create list of notification to check
            For Each user In notifyUsers
                notifyIDs.Add(user("AssignedUserKey"))
            Next
            '
            ' update ApprovalStep record
            cmd.RemoveParameters(False)
            ' The same ApprovalStepKey is bound again before every later procedure call, because
            ' RemoveParameters clears the shared command each time.
            cmd.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")), 0, 0)
            cmd.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey), 0, 0)
            cmd.AddParameter("@Entity", SqlDbType.VarChar, 50, "tReviewRound", 0, 0)
            ' The round key comes from the shared response object, not from item, so response must
            ' already hold "key" when this method runs.
            cmd.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(response("key"), 0, ""), 0, 0)
            cmd.AddParameter("@Subject", OverrideBlank(item("Subject")), 0, 0)
            ' Action is always sent as 0 from this path.
            cmd.AddParameter("@Action", SqlDbType.SmallInt, 16, 0, 0, 0)
            cmd.AddParameter("@Instructions", OverrideBlank(item("Instructions")), 0, 0)
            cmd.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(item("EnableRouting"), 0, ""), 0, 0)
            cmd.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(item("AllApprove"), 0, ""), 0, 0)
            cmd.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(item("DaysToApprove"), 0, ""), 0, 0)
            cmd.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(item("Internal"), 0, ""), 0, 0)
            cmd.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(item("Pause"), 0, ""), 0, 0)
            cmd.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(item("LoginRequired"), 0, ""), 0, 0)
            cmd.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(item("SendReminder"), 0, ""), 0, 0)
            ' The step due date is converted to UTC with the step's own TimeZoneIndex before it is
            ' stored.
            cmd.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(ToUTCTime(item("DueDate"), item("TimeZoneIndex"))))
            cmd.AddParameter("@ReminderType", SqlDbType.TinyInt, 16, DBValue(item("ReminderType")), 0, 0)
            cmd.AddParameter("@ReminderInterval", SqlDbType.Int, 16, DBValue(item("ReminderInterval")), 0, 0)
            cmd.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBValue(item("TimeZoneIndex")), 0, 0)
            cmd.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank(item("AlwaysContinueToNext"), 0, ""), 0, 0)
            cmd.ExecNonQuery("sptApprovalStepUpdate")
            ' Only a return value of -1 records an error (code "-3"). Any other negative value
            ' adds no error, and the method still goes on to the user lists.
            Select Case cmd.ReturnValue
                Case Is < 0
                    If cmd.ReturnValue = -1 Then
                        appendError("-3", "row", "", "")
                    End If
            End Select

            '
            ' first nullify any record that has changed order key as they triggered the unique index
            '
            cmd.RemoveParameters(False)
            cmd.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")), 0, 0)
            ' Loads the approvers stored for this step. Deletions happen first, before any
            ' inserts, so the stored rows are compared with the list the client sent.
            dv = cmd.ExecuteDataView("sptApprovalStepUserGetList")
            If Not dv Is Nothing Then
                Dim row As DataRow
                For Each row In dv.Table.Rows
                    ' A stored approver whose key is absent from assignedIDs is deleted, and the
                    ' method notes that an approver was removed.
                    If Not assignedIDs.Contains(row("AssignedUserKey")) Then
                        strSQLCurrent = "Delete tApprovalStepUser Where ApprovalStepKey = " & SQLKey(item("ApprovalStepKey")) & " And AssignedUserKey = " & row("AssignedUserKey")
                        cmd.ExecNonQuery(CommandType.Text, strSQLCurrent, True)
                        unpauseCheck = True
                    End If
                Next
            End If
            ' With no stored list to compare against, every incoming approver is inserted with
            ' ActiveUser 0.
            If dv Is Nothing Then
                For Each user In assignedUsers
                    '
                    ' no records - must be a new item
                    '
                    cmd.RemoveParameters(False)
                    cmd.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")), 0, 0)
                    cmd.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")), 0, 0)
                    cmd.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(user("DisplayOrder")), 0, 0)
                    cmd.AddParameter("@ActiveUser", SqlDbType.Int, 16, 0, 0, 0)
                    cmd.ExecNonQuery("sptApprovalStepUserInsert")
                    Select Case cmd.ReturnValue
                        Case Is < 0
                            If cmd.ReturnValue = -1 Then
                                appendError("-12", "row", "", "")
                            End If
                        Case Else
                            ' A reminder is set for the step only when the insert did not return a
                            ' negative value.
                            ApprovalProcessV2.SetReminder(item("ApprovalStepKey"), 0, "tReviewRound", 1) '-- add new reminder
                    End Select
                Next
            Else
                For Each user In assignedUsers
                    '
                    ' see if we need to insert a record - i.e. new user in list
                    '
                    dv.RowFilter = "AssignedUserKey = " & user("AssignedUserKey")
                    ' The RowFilter narrows the view to the stored row for this user's key. A
                    ' count of 0 means the user is new and needs an insert. Otherwise dv(0) is
                    ' that user's stored row.
                    If dv.Count = 0 Then        '-- if user was not in dataview table, it must be a new user, need to insert
                        cmd.RemoveParameters(False)
                        cmd.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")), 0, 0)
                        cmd.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")), 0, 0)
                        cmd.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(user("DisplayOrder")), 0, 0)
                        cmd.AddParameter("@ActiveUser", SqlDbType.Int, 16, 0, 0, 0)
                        cmd.ExecNonQuery("sptApprovalStepUserInsert")
                        Select Case cmd.ReturnValue
                            Case Is < 0
                                If cmd.ReturnValue = -1 Then
                                    appendError("-12", "row", "", "")
                                End If
                            Case Else
                                ApprovalProcessV2.SetReminder(item("ApprovalStepKey"), 0, "tReviewRound", 1) '- add new reminder
                        End Select
                    Else
                        '
                        ' may need to update due date
                        '
                        If OverrideBlank(user("DueDate")) <> OverrideBlank(user("OriginalDueDate")) Then
                            ' Builds nextUpdate as a SQL fragment with a leading comma. A blank
                            ' due date becomes NULL; otherwise the value is converted to UTC with
                            ' the step's TimeZoneIndex and quoted.
                            Dim prefixStr As String = ", DueDate ="
                            Dim isNull As Boolean = OverrideBlank(user("DueDate")) = ""
                            Dim nullStr As String = "NULL"
                            Dim d As Date = ToUTCTime(user("DueDate"), item("TimeZoneIndex"))
                            ' IIf evaluates both branches, so d is formatted even when the result
                            ' is NULL. The ISO 8601 format with "T" is read by SQL Server the same
                            ' way whatever the server's date settings are.
                            nextUpdate = prefixStr & IIf(isNull, nullStr, "'" & d.ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "'")
                        End If

                        '
                        ' may need to update reminder date
                        '
                        If OverrideBlank(user("NextReminder")) <> OverrideBlank(user("OriginalNextReminder")) Then
                            ' Builds updateFields the same way for NextReminder. This date is
                            ' converted with ToUniversalTime, which uses the server's local zone,
                            ' not the step's TimeZoneIndex.
                            Dim prefixStr As String = ",NextReminder="
                            Dim isNull As Boolean = OverrideBlank(user("NextReminder")) = ""
                            Dim nullStr As String = "NULL"
                            Dim suffixStr As String = "'"
                            Dim d As Date = user("NextReminder")
                            d = d.ToUniversalTime
                            updateFields = prefixStr & IIf(isNull, nullStr, suffixStr & d.ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "'")
                        End If

                        '
                        ' update user settings
                        '
                        If OverrideBlank(item("ActiveStep"), 0, "") = 0 Then
                            ' Only when the step is not active is the user's ActiveUser flag
                            ' brought in line with EnableRouting. The flag value comes from
                            ' getActiveUserFlag.
                            If Not OverrideBlank(item("EnableRouting"), 0, "") = OverrideBlank(user("ActiveUser"), 0, "") Then
                                strSQLCurrent = "Update tApprovalStepUser Set ActiveUser = " & getActiveUserFlag(OverrideBlank(item("EnableRouting"))) & " Where ApprovalStepKey = " & SQLKey(item("ApprovalStepKey")) & " And AssignedUserKey = " & SQLKey(user("AssignedUserKey"))
                                cmd.ExecNonQuery(CommandType.Text, strSQLCurrent, True)
                            End If
                        End If

                        ' Four branches combine the fragments. If DisplayOrder changed, both
                        ' fragments are appended after it with their commas. Otherwise the leading
                        ' comma of the first fragment is stripped by Replace. For example, with
                        ' only NextReminder changed, ",NextReminder='…'" becomes "Set
                        ' NextReminder='…'". If nothing changed, no UPDATE runs.
                        If dv(0)("DisplayOrder") <> user("DisplayOrder") Then
                            strSQLCurrent = "Update tApprovalStepUser Set DisplayOrder = " & SQLNumber(user("DisplayOrder")) & nextUpdate & updateFields & " Where ApprovalStepKey = " & SQLKey(item("ApprovalStepKey")) & " And AssignedUserKey = " & SQLKey(user("AssignedUserKey"))
                            cmd.ExecNonQuery(CommandType.Text, strSQLCurrent, True)
                        ElseIf updateFields.Length > 0 And nextUpdate.Length = 0 Then
                            strSQLCurrent = "Update tApprovalStepUser Set " & updateFields.Replace(",", "") & " Where ApprovalStepKey = " & SQLKey(item("ApprovalStepKey")) & " And AssignedUserKey = " & SQLKey(user("AssignedUserKey"))
                            cmd.ExecNonQuery(CommandType.Text, strSQLCurrent, True)
                        ElseIf updateFields.Length = 0 And nextUpdate.Length > 0 Then
                            strSQLCurrent = "Update tApprovalStepUser Set " & nextUpdate.Replace(",", "") & " Where ApprovalStepKey = " & SQLKey(item("ApprovalStepKey")) & " And AssignedUserKey = " & SQLKey(user("AssignedUserKey"))
                            cmd.ExecNonQuery(CommandType.Text, strSQLCurrent, True)
                        ElseIf updateFields.Length > 0 And nextUpdate.Length > 0 Then
                            ' When both dates changed, DueDate loses its comma and NextReminder
                            ' keeps its own, which gives "Set DueDate ='…',NextReminder='…'".
                            strSQLCurrent = "Update tApprovalStepUser Set " & nextUpdate.Replace(",", "") & updateFields & " Where ApprovalStepKey = " & SQLKey(item("ApprovalStepKey")) & " And AssignedUserKey = " & SQLKey(user("AssignedUserKey"))
                            cmd.ExecNonQuery(CommandType.Text, strSQLCurrent, True)
                        End If
                        ' The reminder is reset only when the due date did not change, using the
                        ' ApprovalStepKey read from the user entry rather than from item.
                        If nextUpdate.Length = 0 Then
                            ApprovalProcessV2.SetReminder(user("ApprovalStepKey"), 0, "tReviewRound", 1)
                        End If
                        ' Both fragments are cleared so that one user's date changes are not
                        ' written into the next user's UPDATE.
                        nextUpdate = ""
                        updateFields = ""

                    End If

                Next
            End If

            '
            ' process NotifyUsers
            '
            ' first nullify any record that has changed order key as they triggered the unique index
            '
            cmd.RemoveParameters(False)
            cmd.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")), 0, 0)
            ' Notify users are reconciled the same way as approvers, but without due dates,
            ' ordering or reminders. Deleting a notify user does not set unpauseCheck.
            dv = cmd.ExecuteDataView("sptApprovalStepNotifyUserGetList")
            If Not dv Is Nothing Then
                Dim row As DataRow
                For Each row In dv.Table.Rows
                    If Not notifyIDs.Contains(row("AssignedUserKey")) Then
                        strSQLCurrent = "Delete tApprovalStepNotify Where ApprovalStepKey = " & SQLKey(item("ApprovalStepKey")) & " And AssignedUserKey = " & row("AssignedUserKey")
                        cmd.ExecNonQuery(CommandType.Text, strSQLCurrent, True)
                    End If
                Next
            End If
            ' No stored notify list means every incoming notify user is inserted. A return of -1
            ' records error "-4".
            If dv Is Nothing Then
                For Each user In notifyUsers
                    '
                    ' no records - must be a new item
                    '
                    cmd.RemoveParameters(False)
                    cmd.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")), 0, 0)
                    cmd.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")), 0, 0)
                    cmd.ExecNonQuery("sptApprovalStepNotifyInsert")
                    Select Case cmd.ReturnValue
                        Case Is < 0
                            If cmd.ReturnValue = -1 Then
                                appendError("-4", "row", "", "")
                            End If
                        Case Else
                            '
                            ' nothing special to do
                            '
                    End Select
                Next
            Else
                For Each user In notifyUsers
                    '
                    ' see if we need to insert a record - i.e. new user in list
                    '
                    dv.RowFilter = "AssignedUserKey = " & user("AssignedUserKey")
                    ' Only notify users with no stored row are inserted. Existing rows are left
                    ' untouched.
                    If dv.Count = 0 Then
                        cmd.RemoveParameters(False)
                        cmd.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(item("ApprovalStepKey")), 0, 0)
                        cmd.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")), 0, 0)
                        cmd.ExecNonQuery("sptApprovalStepNotifyInsert")
                        Select Case cmd.ReturnValue
                            Case Is < 0
                                If cmd.ReturnValue = -1 Then
                                    appendError("-4", "row", "", "")
                                End If
                            Case Else
                                '
                                ' nothing special to do
                                '
                        End Select

                    End If
                Next
            End If

            '
            ' if successfully assigned email done is set to 0
            '
            If item("ActiveStep") = 1 Then
                ' The unpause check runs only for the active step, when it is not paused and at
                ' least one approver row was deleted above.
                If item("Pause") = 0 Then
                    If unpauseCheck Then        '-- we replaced an email in the list while it was paused, so we need to check if we should unpause it
                        Dim getComplete As Boolean = False
                        '
                        ' check the assigned user list to see if there is a user that hasn't completed the review
                        '
                        For i As Integer = 0 To assignedUsers.Length - 1
                            ' A CompletedUser value of 0 marks an approver who has not finished,
                            ' so one such user is enough to skip the unpause.
                            If assignedUsers(i)("CompletedUser") = 0 Then
                                getComplete = True
                                ' Setting i to Length ends the loop early, because the Next
                                ' increment takes i past the upper bound.
                                i = assignedUsers.Length
                            End If
                        Next
                        '
                        ' no incomplete user was found, so run the unpauseHandler for the round
                        '
                        If getComplete = False Then
                            ' Builds a request shaped like a client call, with parameters.keys set
                            ' to the round's EntityKey. This lets unPauseHandler be reused, with
                            ' False as its second argument where sendToClient passes True.
                            Dim request As New ASObject
                            Dim parameters As New ASObject
                            parameters.Add("keys", item("EntityKey"))
                            request.Add("parameters", parameters)
                            unPauseHandler(request, False)
                        End If

                    End If

                End If
            End If


        End Function

        ''' <summary>
        ''' Deletes one step through sptReviewRoundStepDelete. A return of -3 maps to error "-6" and
        ''' -2 maps to "-5". Any other value adds no error.
        ''' </summary>
        Public Sub deleteLine(ByVal item As ASObject)

            cmd.RemoveParameters(False)
            ' The key is bound without an explicit SQL type, unlike the typed parameters used in
            ' updateLine.
            cmd.AddParameter("@ApprovalStepKey", OverrideBlank(item("ApprovalStepKey"), 0, ""), 0, 0)
            cmd.ExecNonQuery("sptReviewRoundStepDelete")
            Select Case cmd.ReturnValue            'Check the stored procedure return value
                Case Is = -3
                    appendError("-6", "row", "", "")
                Case Is = -2
                    appendError("-5", "row", "", "")
            End Select
        End Sub

#End Region

        ''' <summary>
        ''' Passes the caller's request unchanged to unPauseHandler, with True as the second
        ''' argument, and returns that handler's result.
        ''' </summary>
        Public Function sendToClient(ByVal request As ASObject) As ASObject
            '***************************************************************************************************
            ' Inputs:        request(ASObject)
            ' Returns:       result of unPauseHandler (as ASObject)
            ' Title:         sendToClient
            ' Description:   Unpauses the review and sends it to the client
            '***************************************************************************************************
            Return unPauseHandler(request, True)
        End Function


    End Class
End Namespace
