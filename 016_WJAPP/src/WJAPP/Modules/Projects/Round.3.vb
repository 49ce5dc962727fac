' Round's request handlers for approval steps on review rounds: updateStep creates or updates a
' step, and the other two handlers add users to a step's notify list or remove one. Each handler
' first calls initRequest and returns the prepared response if it fails. The handlers then read
' inputs from parms, run stored procedures or SQL through the shared db object, and build the
' reply with setResponse. Before every command, db parameters are cleared so that values from the
' previous call are not resent.
Imports System.Web.Mail
Imports WJAPP.Common
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
Partial Public Class Round
    Inherits TransactionEntryBase
    Public Function updateStep(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        Dim msg As String = ""
        Dim block As Boolean = False
        Dim data As New ASObject
        ' The step fields come from parms["Data"], and this object replaces the empty one created
        ' above, so keys written into it later (ApprovalStepKey) are visible to the reminder call
        ' at the end.
        data = (CType(parms.Item("Data"), ASObject))
        ' The request must carry NotifyUsers, because its Length is read when a new step is
        ' inserted.
        Dim notifyUsers As Array = (CType(parms.Item("NotifyUsers"), Array))

        ' A missing, blank or non-positive ApprovalStepKey means the step does not exist yet, so
        ' it is inserted; any key of 1 or more sends the request to the update branch.
        If OverrideBlank(data.Item("ApprovalStepKey"), 0, "") < 1 Then
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey), 0, 0)
            db.AddParameter("@Entity", SqlDbType.VarChar, 50, "tReviewRound", 0, 0)
            db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(data.Item("EntityKey"), 0, ""), 0, 0)
            db.AddParameter("@Subject", OverrideBlank(data.Item("Subject")), 0, 0)
            db.AddParameter("@Action", SqlDbType.SmallInt, 16, 0, 0, 0)
            db.AddParameter("@Instructions", OverrideBlank(data.Item("Instructions")), 0, 0)
            db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("EnableRouting"), 0, ""), 0, 0)
            db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("AllApprove"), 0, ""), 0, 0)
            db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(data.Item("DaysToApprove"), 0, ""), 0, 0)
            db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(data.Item("Internal"), 0, ""), 0, 0)
            db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("Pause"), 0, ""), 0, 0)
            db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("LoginRequired"), 0, ""), 0, 0)
            db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("SendReminder"), 0, ""), 0, 0)
            db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(data.Item("DueDate")))
            db.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank(data.Item("ReminderType"), 0, ""))
            db.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank(data.Item("ReminderInterval"), 0, ""))
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, OverrideBlank(data.Item("TimeZoneIndex"), 0, ""))
            db.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("AlwaysContinueToNext"), 0, ""), 0, 0)
            ' The new step's key comes back through this output parameter after the insert.
            db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            db.ExecNonQuery("sptApprovalStepInsert")
            ' Only a return value of exactly -1 records an error, here with code "-1"; other
            ' negative values add nothing to the response.
            If db.ReturnValue < 0 Then
                If (db.ReturnValue = -1) Then
                    appendError("-1", "row", "", "")
                End If
            End If

            ' The generated key is stored back into data so that the default-reviewer insert and
            ' SetReminder below use the new step, not the 0 it started with.
            data.Item("ApprovalStepKey") = OverrideBlank(db.GetParameterValue("@oIdentity"), 0, "")

            ' Default reviewers are added only when the caller sent an empty notify list.
            If notifyUsers.Length = 0 Then
                db.RemoveParameters(False)
                db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, data.Item("ApprovalStepKey"), 0, 0)
                db.AddParameter("@Internal", SqlDbType.TinyInt, 0)

                ' The default reviewer set depends on the step's routing flag; a blank
                ' EnableRouting is passed as 0 to getActiveUserFlag.
                db.AddParameter("@EnableRouting", SqlDbType.Int, 16, getActiveUserFlag(CInt(OverrideBlank(data.Item("EnableRouting"), 0, ""))), 0, 0)
                ' ActiveOnly is fixed at 1 for the default reviewer insert.
                db.AddParameter("@ActiveOnly", 1, 0, 0)
                db.ExecNonQuery("sptApprovalStepUserDefaultsInsert")
                If db.ReturnValue < 0 Then
                    If (db.ReturnValue = -1) Then
                        appendError("-2", "row", "", "")
                    End If
                End If
            End If
        Else
            ' A blank due date stays blank and is passed on through DBValue. A filled one is
            ' converted to UTC using the step's TimeZoneIndex, which must then be present because
            ' it goes through CInt.
            Dim utcDate As String = OverrideBlank(data.Item("DueDate"))
            If utcDate.Length > 0 Then
                utcDate = ToUTCTime(CType(data.Item("DueDate"), Date), CInt(data.Item("TimeZoneIndex")))
            End If
            db.RemoveParameters(False)
            ' The update uses the same field set as the insert, plus the existing ApprovalStepKey
            ' and the converted due date; reminder settings pass through DBValue here rather than
            ' OverrideBlank.
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(data.Item("ApprovalStepKey")), 0, 0)
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey), 0, 0)
            db.AddParameter("@Entity", SqlDbType.VarChar, 50, "tReviewRound", 0, 0)
            db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(data.Item("EntityKey"), 0, ""), 0, 0)
            db.AddParameter("@Subject", OverrideBlank(data.Item("Subject")), 0, 0)
            db.AddParameter("@Action", SqlDbType.SmallInt, 16, 0, 0, 0)
            db.AddParameter("@Instructions", OverrideBlank(data.Item("Instructions")), 0, 0)
            db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("EnableRouting"), 0, ""), 0, 0)
            db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("AllApprove"), 0, ""), 0, 0)
            db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(data.Item("DaysToApprove"), 0, ""), 0, 0)
            db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(data.Item("Internal"), 0, ""), 0, 0)
            db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("Pause"), 0, ""), 0, 0)
            db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("LoginRequired"), 0, ""), 0, 0)
            db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("SendReminder"), 0, ""), 0, 0)
            db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(utcDate))
            db.AddParameter("@ReminderType", SqlDbType.TinyInt, 16, DBValue(data.Item("ReminderType")), 0, 0)
            db.AddParameter("@ReminderInterval", SqlDbType.Int, 16, DBValue(data.Item("ReminderInterval")), 0, 0)
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBValue(data.Item("TimeZoneIndex")), 0, 0)
            db.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank(data.Item("AlwaysContinueToNext"), 0, ""), 0, 0)
            db.ExecNonQuery("sptApprovalStepUpdate")
            If db.ReturnValue < 0 Then
                If (db.ReturnValue = -1) Then
                    ' Update failures are reported with code "-3", so the caller can tell them
                    ' apart from insert (-1) and default-reviewer (-2) failures.
                    appendError("-3", "row", "", "")
                End If
            End If
        End If

        ' The reminder is set after either branch whenever SendReminder equals 1. For a new step
        ' it uses the key captured from @oIdentity; for example, if the insert returned 57,
        ' SetReminder receives 57.
        If OverrideBlank(data.Item("SendReminder"), 0, "") = 1 Then
            GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(CLng(data.Item("ApprovalStepKey")), 0, "tReviewRound", 0)
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Inserts each given user into the step's notify list one command at a time, then returns the
    ''' step's full notify list as "table".
    ''' </summary>
    Public Function addToNotifyList(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        ' An empty array runs no inserts, and the current notify list is still returned.
        Dim notiyUsers As Array = (CType(parms.Item("notifyUsers"), Array))
        ' A blank approvalStepKey becomes 0.
        Dim approvalStepKey As Long = OverrideBlank(parms.Item("approvalStepKey"), 0, "")

        ' Parameters are cleared on each pass so that only the current user's key goes to the
        ' insert.
        For Each Users As ASObject In notiyUsers
            db.RemoveParameters(False)
            db.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
            db.AddParameter("@AssignedUserKey", OverrideBlank(Users.Item("UserKey"), 0, ""), 0, 0)
            db.ExecNonQuery("sptApprovalStepNotifyInsert")
        Next

        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
        addTable(db.ExecuteDataTable("sptApprovalStepNotifyGet"), "table", "")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Removes one user from a step's notify list and returns the remaining list in the same
    ''' "table" form as addToNotifyList.
    ''' </summary>
    Public Function deleteNotifyUser(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        Dim approvalStepKey As Long = OverrideBlank(parms.Item("approvalStepKey"), 0, "")

        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
        db.AddParameter("@AssignedUserKey", OverrideBlank(parms.Item("deleteUserKey"), 0, ""), 0, 0)
        ' The delete matches both the step key and the user key, so only that user's entry on that
        ' step is removed; if nothing matches, nothing is deleted.
        db.ExecNonQuery(CommandType.Text, "Delete tApprovalStepNotify Where ApprovalStepKey = @ApprovalStepKey And AssignedUserKey = @AssignedUserKey", True)

        ' The parameters are reset before the list is read again, so the read gets only
        ' @ApprovalStepKey and not the deleted user's key.
        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
        addTable(db.ExecuteDataTable("sptApprovalStepNotifyGet"), "table", "")

        Return setResponse()
    End Function

End Class
End Namespace
