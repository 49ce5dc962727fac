' Server-side request handlers for approval steps: add approvers to a step and notify them, copy a
' step with its approvers and notify users, insert or update a step, and delete a step. Each
' handler first calls initRequest and returns the bare response when it fails. All of them share
' the single db object, so every stored procedure call is preceded by RemoveParameters to clear
' parameters left by the previous call. Stored procedure return codes become client error codes
' through appendError, and setResponse builds the final reply, so a failed database step still
' returns normally.
Imports System.Data.SqlClient
Imports WJFramework.Common
Imports WJFramework.Data.DBSession
Imports System.Data.SqlDbType
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Web
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects
Imports nsoftware.InEBank
Imports GALTEVIO.Framework
Imports WJAPP.Framework.CommonObjects.GoogleSheetAPI
Imports Google.Apis.Sheets.v4

Namespace WJAPP.Modules.Common
Partial Public Class Common
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Notification goes out only for the tChange and ProjectRequest entities. Any other entity is
    ''' not notified, but its approvers still get the due-date fill-in, are reloaded and are
    ''' returned as updatedApprovers with their dates converted to the caller's time zone.
    ''' </summary>
    Public Function addMoreApproversNotify(request As ASObject) As ASObject
        Try
            If initRequest(request, True, False) = False Then
                Return response
            End If
            Dim approvalClass As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App
            Dim func As New GALTEVIO.Framework.Functions
            Dim userPI As New GALTEVIO.Framework.DBSession
            ' The current user's record is the sender passed to NotifyListOfApprovers, and its
            ' CompanyKey feeds the fallback due-date calculation below.
            userPI.Load("user", userKey, False)
            ' A value in addUsers that isn't an array throws here, and the Catch at the end turns
            ' that into an error response.
            Dim newApprovers = DirectCast(parms("addUsers"), Array)
            ' entityKey is kept as a string for NotifyListOfApprovers and converted with CLng only
            ' for getSubject. A blank key becomes "0".
            Dim entityKey = OverrideBlank(parms("entityKey"), 0, "").ToString()
            Dim entity = OverrideBlank(parms("entity"), "")
            Dim approvalStepKey = OverrideBlank(parms("approvalStepKey"), 0, "")
            If entity = "tChange" Then
                ' The final False asks getSubject for the standard subject. Only the
                ' ProjectRequest branch can request the customized one.
                Dim notifySubject As String = getSubject(CLng(entityKey), entity, "send", approvalClass, 1, False)
                approvalClass.NotifyListOfApprovers(newApprovers, "tChange", entityKey, "send", userPI, parms("message"), notifySubject, True, approvalStepKey)
            ElseIf entity = "ProjectRequest" Then
                Dim hasCustomProjReqNotifySubject As Boolean = False
                Dim customizedData As String = ""
                ' The literal start value is always overwritten by the query result on the next
                ' line. If no user matches, OverrideBlank turns the result into 0.
                Dim companyKeySet As Long = 192832
                companyKeySet = OverrideBlank(db.ExecScalar(CommandType.Text, "SELECT UserKey FROM tUser WHERE UserID = 'fenvotra'"), 0, "")
                ' The custom subject is used only when the customization flag is on and the caller
                ' is the user found by the query above.
                If hasCustomization("CynoDorPRSubject") And userKey = companyKeySet Then
                    hasCustomProjReqNotifySubject = True
                End If
                Dim notifySubject As String = getSubject(CLng(entityKey), entity, "send", approvalClass, 1, hasCustomProjReqNotifySubject)
                approvalClass.NotifyListOfApprovers(newApprovers, "ProjectRequest", entityKey, "send", userPI, parms("message"), notifySubject, True, approvalStepKey)
            End If


            'now return new information about new assigned user 
            Dim returnApprovers As New ArrayList
            ' The round's DueDate applies to every new approver. When it is blank, the first loop
            ' pass computes one with getReviewStepUserDueDate, and later passes reuse it because
            ' roundDueDate is then no longer empty.
            Dim newApproverInfo = func.GetRoundStepDetail(approvalStepKey, entity)
            Dim roundDueDate As String = OverrideBlank(newApproverInfo("DueDate"), "")
            For Each approver As ASObject In newApprovers
                If roundDueDate.Length = 0 Then
                    roundDueDate = GALTEVIO.Framework.Common.ApprovalProcessV2.getReviewStepUserDueDate(0, OverrideBlank(userPI.CompanyKey, 0, ""), userKey, "", 0, approvalStepKey, False, -1, entity).ToString()
                End If

                Dim updateSQL As String = ""
                If OverrideBlank(roundDueDate, "").length > 0 Then
                    ' ISNULL keeps a due date the step user already has, so only approvers without
                    ' one receive the round's date.
                    updateSQL = "UPDATE tApprovalStepUser SET DueDate = ISNULL(DueDate, @DueDate) WHERE ApprovalStepKey = @ApprovalStepKey AND AssignedUserKey = @AssignedUserKey"
                End If

                If updateSQL.Length > 0 Then
                    db.RemoveParameters(False)
                    db.AddParameter("@DueDate", roundDueDate, 0, 0)
                    db.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
                    db.AddParameter("@AssignedUserKey", DBValue(approver("AssignedUserKey")), 0, 0)
                    db.ExecNonQuery(CommandType.Text, updateSQL, True)
                End If

                'get data for newly added approver
                db.RemoveParameters(False)
                ' The reload uses the approver object's own ApprovalStepKey and AssignedUserKey
                ' rather than the request's approvalStepKey.
                db.AddParameter("@ApprovalStepKey", approver("ApprovalStepKey"), 0, 0)
                db.AddParameter("@UserKey", approver("AssignedUserKey"), 0, 0)
                db.AddParameter("@IgnoreActiveState", 1, 0, 0)
                Dim approvalClassDB As DataRow = db.ExecuteDataRow("sptApprovalStepUserGet")
                Dim approvalClassData As ASObject = getASObjectFromDataRow(approvalClassDB, False)
                approvalClassData("TimeZoneIndex") = timeZoneIndex
                approvalClassData("ActionDescription") = "Reviewing"

                ' Stored dates are converted to the caller's local time. OriginalDueDate and
                ' DueDate receive the same converted value.
                If IsDate(OverrideNull(approvalClassData("DueDate"))) Then
                    approvalClassData("OriginalDueDate") = u.ToLocalTime(CDate(approvalClassData("DueDate")), CInt(timeZoneIndex), -1, #1/1/1900#, False)
                    approvalClassData("DueDate") = u.ToLocalTime(CDate(approvalClassData("DueDate")), CInt(timeZoneIndex), -1, #1/1/1900#, False)
                End If

                ' NextReminder is converted only when it is present. A blank value stays as
                ' loaded.
                If OverrideBlank(approvalClassData("NextReminder")).length > 0 Then
                    approvalClassData("OriginalNextReminder") = u.ToLocalTime(CDate(approvalClassData("NextReminder")), CInt(timeZoneIndex), -1, #1/1/1900#, False)
                    approvalClassData("NextReminder") = u.ToLocalTime(CDate(approvalClassData("NextReminder")), CInt(timeZoneIndex), -1, #1/1/1900#, False)
                End If

                returnApprovers.Add(approvalClassData)
            Next
            response("approvalStepKey") = approvalStepKey
            ' A blank request key becomes 0 and skips the status-name refresh. The key is still
            ' echoed in the response.
            If approvalStepKey > 0 Then
                db.RemoveParameters(False)
                db.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
                db.ExecNonQuery("sptApprovalStepUpdateStatusNames")
            End If
            response("updatedApprovers") = returnApprovers.ToArray()
            Return setResponse()
        Catch ex As Exception
            ' The exception message is returned as an error. Database updates and notifications
            ' that ran before the failure are not undone.
            appendError(ex.Message, "row", "", "")
            Return setResponse()
        End Try
    End Function

    ''' <summary>
    ''' Reads the source step and inserts a new step with the same settings. The subject gets " -
    ''' copy" appended and Action is forced to 2. The source's approvers and notify users are then
    ''' attached to the new key. Failed inserts add error codes but do not stop the remaining
    ''' copies.
    ''' </summary>
    Public Function copyStep(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If
        ' The source key is kept in a local variable because the parameter list is cleared before
        ' each call, and both later lookups need this key.
        Dim oldApprovalStepKey As Integer = OverrideBlank(parms("ApprovalStepKey"), 0, "")
        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", parms("ApprovalStepKey"), 0, 0)
        Dim [step] As DataRow = db.ExecuteDataRow("sptApprovalStepGet")
        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey), 0, 0)
        db.AddParameter("@Entity", SqlDbType.VarChar, 50, OverrideBlank([step]("Entity")), 0, 0)
        db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank([step]("EntityKey"), 0, ""), 0, 0)
        ' For example, a step with subject "Budget" produces a copy with subject "Budget - copy".
        db.AddParameter("@Subject", OverrideBlank([step]("Subject")) & " - copy", 0, 0)
        db.AddParameter("@Action", SqlDbType.SmallInt, 16, 2, 0, 0)
        db.AddParameter("@Instructions", OverrideBlank([step]("Instructions")), 0, 0)
        db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank([step]("EnableRouting"), 0, ""), 0, 0)
        db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank([step]("AllApprove"), 0, ""), 0, 0)
        db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank([step]("DaysToApprove"), 0, ""), 0, 0)
        db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank([step]("Internal"), 0, ""), 0, 0)
        db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank([step]("Pause"), 0, ""), 0, 0)
        db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank([step]("LoginRequired"), 0, ""), 0, 0)
        db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank([step]("SendReminder"), 0, ""), 0, 0)
        ' DueDate is copied as stored, with no time-zone conversion. updateStep, by contrast,
        ' converts incoming dates to UTC.
        db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue([step]("DueDate")))
        db.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank([step]("ReminderType"), 0, ""))
        db.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank([step]("ReminderInterval"), 0, ""))
        db.AddParameter("@TimeZoneIndex", SqlDbType.Int, OverrideBlank([step]("TimeZoneIndex"), 0, ""))
        db.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank([step]("AlwaysContinueToNext"), 0, ""), 0, 0)
        db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        db.ExecNonQuery("sptApprovalStepInsert")
        ' Return value -1 is reported as -1001, and the method continues. Without an identity,
        ' step_key becomes 0 through OverrideBlank, and the approver inserts then target key 0.
        Select Case db.ReturnValue
          Case -1
            appendError("-1001", "row", "", "")
        End Select
        Dim step_key As Integer = OverrideBlank(db.GetParameterValue("@oIdentity"), 0, "")

        'copy approvers
        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, oldApprovalStepKey, 0, 0)
        ' Approvers are read from the source step, then inserted one by one under the new step's
        ' key.
        Dim approvers As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")
        For Each user As DataRowView In approvers
            db.RemoveParameters(False)
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, step_key, 0, 0)
            db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")), 0, 0)
            db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBValue(user("DisplayOrder")), 0, 0)
            ' Every copied approver is inserted with ActiveUser 0, whatever its state was on the
            ' source step.
            db.AddParameter("@ActiveUser", SqlDbType.Int, 16, 0, 0, 0)
            db.ExecNonQuery("sptApprovalStepUserInsert")
            Select Case db.ReturnValue
              Case -1
                appendError("-1014", "row", "", "")
            End Select
        Next
        'copy notify users
        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, oldApprovalStepKey, 0, 0)
        ' Notify users are copied the same way. Only AssignedUserKey is carried over, with no
        ' display order.
        Dim notify As DataView = db.ExecuteDataView("sptApprovalStepNotifyUserGetList")
        For Each user As DataRowView In notify
            db.RemoveParameters(False)
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, step_key, 0, 0)
            db.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(user("AssignedUserKey")), 0, 0)
            db.ExecNonQuery("sptApprovalStepNotifyInsert")
            Select Case db.ReturnValue
              Case -1
                appendError("-1015", "row", "", "")
            End Select
        Next

        ' The new key goes into data, whereas the other handlers put their keys into response.
        data("newApprovalStepKey") = step_key
        Return setResponse()
    End Function

    ''' <summary>
    ''' An ApprovalStepKey below 1 means a new step: it is inserted with Action 2 and the generated
    ''' key is written back into the step object. Otherwise the existing step is updated, with
    ''' Action taken from the input and defaulting to 2. Both paths then optionally schedule
    ''' reminders and return the key.
    ''' </summary>
    Public Function updateStep(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        ' The freshly created ASObject is replaced at once by the client's Data object. Later
        ' assignments to step therefore modify that object.
        Dim [step] As ASObject = New ASObject
        [step] = DirectCast(parms("Data"), ASObject)
        If [step]("ApprovalStepKey") < 1 Then
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey), 0, 0)
            db.AddParameter("@Entity", SqlDbType.VarChar, 50, OverrideBlank([step]("Entity")), 0, 0)
            db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank([step]("EntityKey"), 0, ""), 0, 0)
            db.AddParameter("@Subject", OverrideBlank([step]("Subject")), 0, 0)
            db.AddParameter("@Action", SqlDbType.SmallInt, 16, 2, 0, 0)
            db.AddParameter("@Instructions", OverrideBlank([step]("Instructions")), 0, 0)
            db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank([step]("EnableRouting"), 0, ""), 0, 0)
            db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank([step]("AllApprove"), 0, ""), 0, 0)
            db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank([step]("DaysToApprove"), 0, ""), 0, 0)
            db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank([step]("Internal"), 0, ""), 0, 0)
            db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank([step]("Pause"), 0, ""), 0, 0)
            db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank([step]("LoginRequired"), 0, ""), 0, 0)
            db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank([step]("SendReminder"), 0, ""), 0, 0)
            ' A non-blank DueDate is treated as local time in the step's TimeZoneIndex and
            ' converted to UTC before saving. That makes TimeZoneIndex required whenever a date is
            ' sent.
            db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(If(OverrideBlank([step]("DueDate")).Length > 0, CStr(ToUTCTime(CDate([step]("DueDate")), CInt([step]("TimeZoneIndex")))), "")))
            db.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank([step]("ReminderType"), 0, ""))
            db.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank([step]("ReminderInterval"), 0, ""))
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, OverrideBlank([step]("TimeZoneIndex"), 0, ""))
            db.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank([step]("AlwaysContinueToNext"), 0, ""), 0, 0)
            db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            db.ExecNonQuery("sptApprovalStepInsert")
            Select Case db.ReturnValue
              Case -1
                appendError("-1001", "row", "", "")
            End Select
            ' Writing the generated key back lets the reminder call and the response use the new
            ' step.
            [step]("ApprovalStepKey") = OverrideBlank(db.GetParameterValue("@oIdentity"), 0, "")
        Else
            ' The update path does the same local-to-UTC conversion, but before building
            ' parameters. A blank date stays blank and is saved through DBValue.
            Dim DueDate As String = OverrideBlank([step]("DueDate"))
            If DueDate.Length > 0 Then
                DueDate = CStr(ToUTCTime(CDate([step]("DueDate")), CInt([step]("TimeZoneIndex"))))
            End If
            db.RemoveParameters(False)
            db.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue([step]("ApprovalStepKey")), 0, 0)
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey), 0, 0)
            db.AddParameter("@Entity", SqlDbType.VarChar, 50, OverrideBlank([step]("Entity")), 0, 0)
            db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank([step]("EntityKey"), 0, ""), 0, 0)
            db.AddParameter("@Subject", OverrideBlank([step]("Subject")), 0, 0)
            db.AddParameter("@Action", SqlDbType.SmallInt, 16, OverrideBlank([step]("Action"), 2, ""), 0, 0)
            db.AddParameter("@Instructions", OverrideBlank([step]("Instructions")), 0, 0)
            db.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank([step]("EnableRouting"), 0, ""), 0, 0)
            db.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank([step]("AllApprove"), 0, ""), 0, 0)
            db.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank([step]("DaysToApprove"), 0, ""), 0, 0)
            db.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank([step]("Internal"), 0, ""), 0, 0)
            db.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank([step]("Pause"), 0, ""), 0, 0)
            db.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank([step]("LoginRequired"), 0, ""), 0, 0)
            db.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank([step]("SendReminder"), 0, ""), 0, 0)
            db.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(DueDate))
            ' Unlike the insert path, ReminderType, ReminderInterval and TimeZoneIndex are passed
            ' through DBValue without a default of 0.
            db.AddParameter("@ReminderType", SqlDbType.TinyInt, 16, DBValue([step]("ReminderType")), 0, 0)
            db.AddParameter("@ReminderInterval", SqlDbType.Int, 16, DBValue([step]("ReminderInterval")), 0, 0)
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBValue([step]("TimeZoneIndex")), 0, 0)
            db.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank([step]("AlwaysContinueToNext"), 0, ""), 0, 0)
            db.ExecNonQuery("sptApprovalStepUpdate")
            Select Case db.ReturnValue
              Case -1
                appendError("-1003", "row", "", "")
            End Select
            ' Normalizes the key to a number, using 0 when it is blank.
            [step]("ApprovalStepKey") = OverrideBlank([step]("ApprovalStepKey"), 0, "")
        End If
        ' Reminders are scheduled only when SendReminder equals 1. Other values leave any existing
        ' reminder schedule untouched, and the entity passed is always "tReviewRound".
        If OverrideBlank([step]("SendReminder"), 0, "") = 1 Then
            GALTEVIO.Framework.Common.ApprovalProcessV2.SetReminder(CLng([step]("ApprovalStepKey")), 0, "tReviewRound", 0)
        End If
        response("approvalStepKey") = [step]("ApprovalStepKey")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes the step by key. Return values -2 and -3 map to error codes -1005 and -1006, and any
    ''' other value is treated as success. The requested key is echoed back even when the delete
    ''' fails.
    ''' </summary>
    Public Function deleteStep(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If
        db.RemoveParameters(False)
        db.AddParameter("@ApprovalStepKey", OverrideBlank(parms("ApprovalStepKey"), 0, ""), 0, 0)
        db.ExecNonQuery("sptApprovalStepDelete")
        Select Case db.ReturnValue
          Case -2
            appendError("-1005", "row", "", "")
          Case -3
            appendError("-1006", "row", "", "")
        End Select
        response("approvalStepKey") = OverrideBlank(parms("ApprovalStepKey"), 0, "")
        Return setResponse()
    End Function
End Class
End Namespace
