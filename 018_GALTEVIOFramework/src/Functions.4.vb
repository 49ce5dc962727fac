' Looks up commission rates, reschedules projects, writes action-log entries, finds default GL
' accounts and class IDs, builds HTML option lists and validates task, work type and user IDs.
' Almost every method follows one pattern on the class member d: clear the parameters, add its
' own, make a single call, then read a returned row, d.Populated or d.ReturnValue. Because that
' parameter list is shared, each method must clear it before adding parameters and finish its call
' before another method starts. The commission functions use ValidItemID and ValidTask to turn IDs
' into keys. RescheduleProject either schedules in-process through ScheduleMgr or hands the
' project to a queue.
Option Explicit On
Option Strict Off

Imports System.Web
Imports System.Collections
Imports nsoftware.IPWorksSSL
Imports System.Web.UI
Imports System.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient

Partial Public Class Functions

    ''' <summary>
    ''' Picks the print (IO) commission or markup source from the project's GetMarkupFrom value and
    ''' reads one rate column from that source. Every path that finds nothing exits with the 0
    ''' assigned on the first line. That includes a blank ID, an unknown key, a missing rate-sheet
    ''' key and any mode outside 1 to 5.
    ''' </summary>
    Public Function GetPrintCommission(ByVal CompanyKey As Long, _
                                       ByVal ProjectKey As Long, _
                                       ByVal TaskID As String, _
                                       ByVal ItemID As String) As Double

        GetPrintCommission = 0
        Dim drProject As DataRow = Nothing
        Dim drCompany As DataRow
        Dim lItemKey As Long
        ' Without a project there is no row to read from, so mode 3 (item) is forced. This means
        ' the client, project, rate-sheet and task branches, which all read drProject or
        ' ProjectKey, are only reached when a project row was loaded.
        If ProjectKey = 0 Then
            ' MarkupMode is not declared in this method, so the chosen mode is written to a member
            ' and is still set after the function returns.
            MarkupMode = 3
        Else
            drProject = GetProjectRow(ProjectKey)
            MarkupMode = u.OverrideNull(drProject("GetMarkupFrom"), 5L)
        End If

        Select Case MarkupMode

            Case 1 'Client
                ' A project with no client key cannot supply a client rate, so the function
                ' returns 0 before calling sptCompanyGet.
                If u.OverrideNull(drProject("ClientKey"), 0L) = 0 Then Exit Function

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", drProject("ClientKey"), 0, 0)
                drCompany = d.ExecuteDataRow("sptCompanyGet")
                Return u.OverrideNull(drCompany("IOCommission"), 0.0, 4)

            Case 2 'Project
                Return u.OverrideNull(drProject("IOCommission"), 0.0, 4)

            Case 3 'Items
                ' ItemID must not be Nothing, because .Length is read directly and would throw. An
                ' empty ID exits with 0.
                If ItemID.Length = 0 Then Exit Function
                ' ItemType.Print limits the lookup to print items. The 0L passed for a blank ID is
                ' never used, because blank IDs have already exited.
                lItemKey = ValidItemID(CompanyKey, ItemID, ItemType.Print, 0L)
                If lItemKey = 0 Then Exit Function
                d.RemoveParameters(False)
                d.AddParameter("@ItemKey", lItemKey, 0, 0)
                Dim drItem As DataRow = d.ExecuteDataRow("sptItemGet")
                Return u.OverrideNull(drItem("Markup"), 0.0, 4)

            Case 4 'Item Rate Sheet
                If ItemID.Length = 0 Then Exit Function
                ' The rate-sheet mode only applies when the project names a rate sheet. Otherwise
                ' it falls to the Return 0 below instead of trying item or task rates.
                If u.OverrideNull(drProject("ItemRateSheetKey"), 0L) > 0 Then
                    lItemKey = ValidItemID(CompanyKey, ItemID, ItemType.Print, 0L)
                    If lItemKey = 0 Then Exit Function
                    d.RemoveParameters(False)
                    d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, drProject("ItemRateSheetKey"))
                    d.AddParameter("@ItemKey", SqlDbType.Int, lItemKey)
                    Dim drItemRateSheet As DataRow = d.ExecuteDataRow("sptItemRateSheetDetailGetRate")
                    ' An item that has no detail line on the rate sheet gives no row, which is
                    ' reported as a 0 markup.
                    If drItemRateSheet Is Nothing Then Return 0
                    Return u.OverrideNull(drItemRateSheet("Markup"), 0.0, 4)
                End If
                Return 0

            Case 5 'Task
                If TaskID.Length = 0 Then Exit Function
                ' The -1L override would only come back for a blank TaskID, and that case has
                ' already exited. A TaskID that ValidTask cannot resolve comes back as 0 and ends
                ' the function.
                Dim tKey As Long = ValidTask(ProjectKey, TaskID, TaskRestriction.BudgetOnly, -1L)
                If tKey = 0 Then Exit Function
                d.RemoveParameters(False)
                d.AddParameter("@TaskKey", tKey, 0, 0)
                Dim drTask As DataRow = d.ExecuteDataRow("sptTaskGet")
                Return u.OverrideNull(drTask("IOCommission"), 0.0, 4)

        End Select

    End Function

    ''' <summary>
    ''' Same selection as GetPrintCommission, but it reads the BCCommission columns and validates
    ''' items as ItemType.Broadcast. Changes to the mode rules have to be made in both functions.
    ''' </summary>
    Public Function GetBroadcastCommission(ByVal CompanyKey As Long, _
                                           ByVal ProjectKey As Long, _
                                           ByVal TaskID As String, _
                                           ByVal ItemID As String) As Double
        GetBroadcastCommission = 0
        Dim drProject As DataRow = Nothing
        Dim drCompany As DataRow
        Dim lItemKey As Long

        ' Forcing mode 3 keeps the branches that read drProject from running without a loaded
        ' project row.
        If ProjectKey = 0 Then
            MarkupMode = 3
        Else
            drProject = GetProjectRow(ProjectKey)
            MarkupMode = u.OverrideNull(drProject("GetMarkupFrom"), 5L)
        End If

        Select Case MarkupMode

            Case 1 'Client
                If u.OverrideNull(drProject("ClientKey"), 0L) = 0 Then Exit Function

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", drProject("ClientKey"), 0, 0)
                drCompany = d.ExecuteDataRow("sptCompanyGet")
                Return u.OverrideNull(drCompany("BCCommission"), 0.0, 4)

            Case 2 'Project
                Return u.OverrideNull(drProject("BCCommission"), 0.0, 4)

            Case 3 'Items
                If ItemID.Length = 0 Then Exit Function
                lItemKey = ValidItemID(CompanyKey, ItemID, ItemType.Broadcast, 0L)
                If lItemKey = 0 Then Exit Function
                d.RemoveParameters(False)
                d.AddParameter("@ItemKey", lItemKey, 0, 0)
                Dim drItem As DataRow = d.ExecuteDataRow("sptItemGet")
                Return u.OverrideNull(drItem("Markup"), 0.0, 4)

            Case 4 'Item Rate Sheet
                If ItemID.Length = 0 Then Exit Function
                ' Without a rate-sheet key on the project, this mode returns 0 and does not fall
                ' back to item or task rates.
                If u.OverrideNull(drProject("ItemRateSheetKey"), 0L) > 0 Then
                    lItemKey = ValidItemID(CompanyKey, ItemID, ItemType.Broadcast, 0L)
                    If lItemKey = 0 Then Exit Function
                    d.RemoveParameters(False)
                    d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, drProject("ItemRateSheetKey"))
                    d.AddParameter("@ItemKey", SqlDbType.Int, lItemKey)
                    Dim drItemRateSheet As DataRow = d.ExecuteDataRow("sptItemRateSheetDetailGetRate")
                    If drItemRateSheet Is Nothing Then Return 0
                    Return u.OverrideNull(drItemRateSheet("Markup"), 0.0, 4)
                End If
                Return 0

            Case 5 'Task
                If TaskID.Length = 0 Then Exit Function
                Dim tKey As Long = ValidTask(ProjectKey, TaskID, TaskRestriction.BudgetOnly, -1L)
                If tKey = 0 Then Exit Function
                d.RemoveParameters(False)
                d.AddParameter("@TaskKey", tKey, 0, 0)
                Dim drTask As DataRow = d.ExecuteDataRow("sptTaskGet")
                Return u.OverrideNull(drTask("BCCommission"), 0.0, 4)

        End Select

    End Function

    ''' <summary>
    ''' Reports whether the text contains any of the characters &amp; + ? , ' or ". For example,
    ''' "A&amp;B" gives True and "AB" gives False. Nothing and empty strings give False.
    ''' </summary>
    Public Function HasSpecialCharacters(ByVal sVal As String) As Boolean

        If sVal Is Nothing Then
            Return False
        ElseIf sVal.Length = 0 Then
            Return False
        ElseIf InStr(1, sVal, "&") > 0 Or _
               InStr(1, sVal, "+") > 0 Or _
               InStr(1, sVal, "?") > 0 Or _
               InStr(1, sVal, ",") > 0 Or _
               InStr(1, sVal, "'") > 0 Or _
               InStr(1, sVal, """") > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub SetTaskOrder(ByVal ProjectKey As Long)

    End Sub

    ''' <summary>
    ''' The right is read from the return value of sptUserGetRight, not from a result set. That
    ''' value is passed through u.DBBool to produce the Boolean.
    ''' </summary>
    Public Function GetUserRight(ByVal UserKey As Long, ByVal RightID As String) As Boolean
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
        d.AddParameter("@RightID", RightID, 0, 0)
        d.ExecNonQuery("sptUserGetRight")
        Return u.DBBool(d.ReturnValue)
    End Function

    Public Function GetCompanyKey(ByVal CompanyName As String) As Long
        d.RemoveParameters(False)
        ' The name is sent as a VarChar of length 50. When d.Populated is false the caller gets 0,
        ' which callers can treat as "no such company".
        d.AddParameter("@CompanyName", SqlDbType.VarChar, 50, CompanyName, 0, 0)
        d.ExecNonQuery("sptCompanyGetKey")
        If d.Populated Then
            Return u.DBValue(d.ReturnValue)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' A new CrossProjectPreds is created on each call, and the three arguments are forwarded to it
    ''' unchanged, so no queue state is kept on Functions.
    ''' </summary>
    Public Sub addProjectToScheduleQueue(ByVal projectKey As Long, Optional ByVal forceToBottom As Boolean = False, Optional ByVal scheduleLock As Boolean = True)
        Dim crossPreds As New CrossProjectPreds()
        crossPreds.addToQueue(projectKey, forceToBottom, scheduleLock)
    End Sub

    ''' <summary>
    ''' Chooses between scheduling now and queuing. A project with cross-project predecessors, or
    ''' with more than 500 tasks, is put on the queue with ScheduleLock 0. Any other project is
    ''' scheduled in-process, then its buckets are recalculated and a scheduleUpdated notification
    ''' is sent.
    ''' </summary>
    Public Sub RescheduleProject(ByVal ProjectKey As Long, ByVal userKey As Long, ByVal automationList As ArrayList, Optional ByVal setBudgetTaskKeys As Boolean = False)
        'this really does need to be done before scheduling
        'but it would be ideal to be able to check if this really is cross project before doing this table insert
        Try
            ' Any exception in this predecessor check is caught and dropped, so the method carries
            ' on to the task-count path as if no cross-project predecessors were found.
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", ProjectKey, 0, 0)
            Dim crossProjPreds As DataTable = d.ExecuteDataTable("sptTaskPredecessorGetCrossProject")
            If (crossProjPreds IsNot Nothing) Then
                If (crossProjPreds.Rows.Count() > 0) Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", ProjectKey, 0, 0)
                    d.AddParameter("@ScheduleLock", 0, 0, 0)
                    d.ExecNonQuery("sptCrossProjectPredsQueueUpdate")
                    ' Leaving here skips the task count, the Customizations step and the
                    ' notification entirely for projects with cross-project links.
                    Exit Sub
                End If
            End If
        Catch ex As Exception

        End Try

        'need to get task count
        d.RemoveParameters(False)
        ' The count decides the path. For example, 500 tasks are scheduled directly, while 501
        ' tasks are queued and the company key is read straight from tProject.
        Dim lTaskCount As Long = d.ExecScalar(CommandType.Text, "SELECT COUNT(*) AS TaskCount FROM tTask (nolock) WHERE ProjectKey = " & ProjectKey)
        Dim s As ScheduleMgr = New ScheduleMgr
        Dim compKey As Long

        If (lTaskCount <= 500) Then
            ' compKey has to be taken from the ScheduleMgr after ScheduleProject has run, because
            ' that is where this path gets the company used for the preference lookup below.
            s.ScheduleProject(ProjectKey, automationList, setBudgetTaskKeys)
            compKey = s.companyKey
        Else
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", ProjectKey, 0, 0)
            d.AddParameter("@ScheduleLock", 0, 0, 0)
            d.ExecNonQuery("sptCrossProjectPredsQueueUpdate")
            d.RemoveParameters(False)
            compKey = d.ExecScalar(CommandType.Text, "SELECT CompanyKey FROM tProject (nolock) WHERE ProjectKey = " & ProjectKey)
        End If
        Dim pref As String = u.OverrideBlank(GetPreference(compKey, "Customizations"))
        ' The match ignores case and looks for the text anywhere in the Customizations preference
        ' value. When it is found, every tTaskUser row on the project's tasks is set to
        ' ManualAdjustment = 1. On the direct path this happens after ScheduleProject and before
        ' RescheduleBuckets.
        Dim containsFTP As Boolean = pref.ToLower().IndexOf("fusionpastbucket") >= 0
        If (containsFTP) Then
            Dim sql As String = "UPDATE tTaskUser SET ManualAdjustment = 1 FROM tTaskUser tu INNER JOIN tTask t ON tu.TaskKey = t.TaskKey WHERE t.ProjectKey = " & ProjectKey
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)
        End If

        ' The same 500-task test is repeated because s only holds a scheduled project on the
        ' direct path. Queued projects get no bucket recalculation or notification here.
        If (lTaskCount <= 500) Then
            s.RescheduleBuckets()
            scheduleUpdatedRTN(s.companyKey, userKey, ProjectKey, "")
        End If
        s = Nothing
    End Sub

    ''' <summary>
    ''' Builds the payload for the projects.scheduleUpdated real-time event, sends it and returns
    ''' the same object so the caller can use it as well. The payload holds the project key, the
    ''' session ID and the user list from sptTaskUserGetUsersForProject.
    ''' </summary>
    Public Function scheduleUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal projectKey As Long, Optional ByVal scheduleSessionID As String = "") As com.TheSilentGroup.Fluorine.ASObject
        ' This local u hides any class-level u, so the notification call below is made on this new
        ' Utilities instance.
        Dim u As New Utilities()
        Dim result As New com.TheSilentGroup.Fluorine.ASObject()
        result("projectKey") = projectKey
        result("scheduleSessionID") = scheduleSessionID
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        ' ToArray turns the returned list into an array before it is stored in the payload.
        result("userList") = d.ExecuteArrayList("sptTaskUserGetUsersForProject").ToArray()
        u.realTimeNotification(companyKey, loggedUserKey, "projects.scheduleUpdated", result, 0L, "tProject", projectKey, 5)
        Return result
    End Function

    ''' <summary>
    ''' Forwards the call to TaskUserHour.recalcProjectBuckets with the last two arguments fixed at
    ''' False and an empty string, passing forceRecalc through.
    ''' </summary>
    Public Sub recalcProjectAssignmentBuckets(ByVal projectKey As Long, ByVal companyKey As Long, ByVal userKey As Long, Optional ByVal forceRecalc As Boolean = False)
        'need to recalcBuckets at the project level:
        'provide full date ranges update # of resources across the board
        TaskUserHour.recalcProjectBuckets(projectKey, companyKey, userKey, forceRecalc, False, "")
    End Sub

    ''' <summary>
    ''' Writes an action-log row for a signed-in session, taking the company key, user name and user
    ''' key from the DBSession. ActionDate is stamped in UTC at the time of the call.
    ''' </summary>
    Public Sub LogEvent(ByVal s As DBSession, _
                        ByVal Entity As String, _
                        ByVal EntityKey As Long, _
                        ByVal Action As String, _
                        Optional ByVal ProjectKey As Long = 0, _
                        Optional ByVal Comments As String = "", _
                        Optional ByVal Reference As String = "", _
                        Optional ByVal SourceCompanyID As String = "", _
                        Optional ByVal CampaignKey As Long = 0)

        d.RemoveParameters(False)
        d.AddParameter("@Entity", Entity, 0, 0)
        d.AddParameter("@EntityKey", EntityKey, 0, 0)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        ' The project and campaign keys go through u.OverrideBlank with 0L and "" as arguments.
        ' The text fields go through it with String.Empty.
        d.AddParameter("@ProjectKey", u.OverrideBlank(ProjectKey, 0L, ""), 0, 0)
        d.AddParameter("@Action", Action, 0, 0)
        d.AddParameter("@ActionDate", Now.ToUniversalTime(), 0, 0)
        d.AddParameter("@ActionBy", s.UserName, 0, 0)
        d.AddParameter("@Comments", u.OverrideBlank(Comments, String.Empty), 0, 0)
        d.AddParameter("@Reference", u.OverrideBlank(Reference, String.Empty), 0, 0)
        d.AddParameter("@SourceCompanyID", u.OverrideBlank(SourceCompanyID, String.Empty), 0, 0)
        d.AddParameter("@UserKey", s.UserKey, 0, 0)
        d.AddParameter("@CampaignKey", u.OverrideBlank(CampaignKey, 0L, ""), 0, 0)
        d.ExecNonQuery("sptActionLogInsert")
    End Sub

    ''' <summary>
    ''' Overload for callers with only a user key. CompanyKey and ActionBy are written as DBNull. VB
    ''' picks this overload when the first argument is a Long and the third is a Long key, as in
    ''' (userKey, entity, key, action).
    ''' </summary>
    Public Sub LogEvent(ByVal UserKey As Long, _
                ByVal Entity As String, _
                ByVal EntityKey As Long, _
                ByVal Action As String, _
                Optional ByVal ProjectKey As Long = 0, _
                Optional ByVal Comments As String = "", _
                Optional ByVal Reference As String = "", _
                Optional ByVal SourceCompanyID As String = "", _
                Optional ByVal CampaignKey As Long = 0)


        d.RemoveParameters(False)
        d.AddParameter("@Entity", Entity, 0, 0)
        d.AddParameter("@EntityKey", EntityKey, 0, 0)
        d.AddParameter("@CompanyKey", DBNull.Value, 0, 0)
        d.AddParameter("@ProjectKey", u.OverrideBlank(ProjectKey, 0L, ""), 0, 0)
        d.AddParameter("@Action", Action, 0, 0)
        d.AddParameter("@ActionDate", Now.ToUniversalTime(), 0, 0)
        d.AddParameter("@ActionBy", DBNull.Value, 0, 0)
        d.AddParameter("@Comments", u.OverrideBlank(Comments, String.Empty), 0, 0)
        d.AddParameter("@Reference", u.OverrideBlank(Reference, String.Empty), 0, 0)
        d.AddParameter("@SourceCompanyID", u.OverrideBlank(SourceCompanyID, String.Empty), 0, 0)
        d.AddParameter("@UserKey", UserKey, 0, 0)
        d.AddParameter("@CampaignKey", u.OverrideBlank(CampaignKey, 0L, ""), 0, 0)
        d.ExecNonQuery("sptActionLogInsert")

    End Sub

    ''' <summary>
    ''' Overload for callers that know both the company and the user. It is chosen when the first
    ''' two arguments are Longs followed by the entity string.
    ''' </summary>
    Public Sub LogEvent(ByVal companyKey As Long, _
                        ByVal userKey As Long, _
                        ByVal Entity As String, _
                        ByVal EntityKey As Long, _
                        ByVal Action As String, _
                        Optional ByVal ProjectKey As Long = 0, _
                        Optional ByVal Comments As String = "", _
                        Optional ByVal Reference As String = "", _
                        Optional ByVal SourceCompanyID As String = "", _
                        Optional ByVal CampaignKey As Long = 0)

        'ActionBy will be Automation Rule.. bad right now but maybe okay to change in the Action Log
        d.RemoveParameters(False)
        d.AddParameter("@Entity", Entity, 0, 0)
        d.AddParameter("@EntityKey", EntityKey, 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ProjectKey", u.OverrideBlank(ProjectKey, 0L, ""), 0, 0)
        d.AddParameter("@Action", Action, 0, 0)
        d.AddParameter("@ActionDate", Now.ToUniversalTime(), 0, 0)
        ' A userKey of -1 is logged with ActionBy "Automation Rule". Any other key leaves ActionBy
        ' as DBNull. Both values are constants, so IIf evaluating both branches does no harm here.
        d.AddParameter("@ActionBy", IIf(userKey = -1, "Automation Rule", DBNull.Value), 0, 0)
        d.AddParameter("@Comments", u.OverrideBlank(Comments, String.Empty), 0, 0)
        d.AddParameter("@Reference", u.OverrideBlank(Reference, String.Empty), 0, 0)
        d.AddParameter("@SourceCompanyID", u.OverrideBlank(SourceCompanyID, String.Empty), 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@CampaignKey", u.OverrideBlank(CampaignKey, 0L, ""), 0, 0)
        d.ExecNonQuery("sptActionLogInsert")

    End Sub

    ''' <summary>
    ''' Returns the default GL account number for the requested account type. Most types read one
    ''' column from the company's preference row. Expense is looked up from the vendor and item, and
    ''' Sales from the company and client. When d.Populated is false the result is an empty string,
    ''' and types not listed return "???".
    ''' </summary>
    Public Function DefaultAccountNumber(ByVal CompanyKey As Long, ByVal AccountType As DefaultAccountType, Optional ByVal ContactKey As Long = 0, Optional ByVal ItemKey As Long = 0) As String

        ' The parameters are cleared once at the top, and each Case adds only the parameters its
        ' own call needs.
        d.RemoveParameters(False)

        Dim dr As DataRow

        Select Case AccountType
            Case DefaultAccountType.AdvanceBilling
                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("AdvBillAccountNumber"))
                Else
                    Return ""
                End If
            Case DefaultAccountType.AP
                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("DefaultAPAccountNumber"))
                Else
                    Return ""
                End If
            Case DefaultAccountType.AR
                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("DefaultARAccountNumber"))
                Else
                    Return ""
                End If
            Case DefaultAccountType.Cash
                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("DefaultCashAccountNumber"))
                Else
                    Return ""
                End If
            Case DefaultAccountType.Expense
                ' For expenses, ContactKey is sent as the vendor key and CompanyKey is not sent.
                d.AddParameter("@VendorKey", ContactKey, 0, 0)
                d.AddParameter("@ItemKey", ItemKey, 0, 0)
                dr = d.ExecuteDataRow("spGetDfltExpenseGLAcct")
                If d.Populated Then
                    ' The nested u.OverrideNull calls take ItemAcctNum, VendorAcctNum and
                    ' CompanyAcctNum in that order.
                    Return u.OverrideNull(dr("ItemAcctNum"), u.OverrideNull(dr("VendorAcctNum"), u.OverrideNull(dr("CompanyAcctNum"))))
                Else
                    Return ""
                End If
            Case DefaultAccountType.PurchaseDiscounts
                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("DiscountAccountNumber"))
                Else
                    Return ""
                End If

            Case DefaultAccountType.Sales
                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                ' For sales, ContactKey is sent as the client key, together with the company.
                d.AddParameter("@ClientKey", ContactKey, 0, 0)
                dr = d.ExecuteDataRow("spGetDfltSalesGLAcct")
                If d.Populated Then
                    Return u.OverrideNull(dr("AccountNumber"))
                Else
                    Return ""
                End If

            Case DefaultAccountType.UnappliedCash

                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("UnappliedCashAccountNumber"))
                Else
                    Return ""
                End If

            Case DefaultAccountType.WriteOff

                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("WriteOffAccountNumber"))
                Else
                    Return ""
                End If
            Case DefaultAccountType.WIPExpense

                d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
                dr = d.ExecuteDataRow("sptPreferenceGet")
                If d.Populated Then
                    Return u.OverrideNull(dr("WIPExpenseAssetAccountNumber"))
                Else
                    Return ""
                End If

            Case Else
                Return "???"

        End Select

    End Function

    ''' <summary>
    ''' Takes the ClassID from the project when a project key above 0 is given. If that is missing
    ''' or blank, it falls back to the company's DefaultClassID. For example, a project with no
    ''' class in a company whose default is "ADMIN" returns "ADMIN". The result is an empty string
    ''' when neither source has a value.
    ''' </summary>
    Public Function DefaultClassID(ByVal lCompanyKey As Long, Optional ByVal lProjectKey As Long = 0) As String
        Dim dr As DataRow
        Dim DefClassID As String = ""

        If lProjectKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
            dr = d.ExecuteDataRow("sptProjectGetBasic")
            If d.Populated Then DefClassID = u.OverrideNull(dr("ClassID"), "")
        End If

        If Len(DefClassID) = 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", lCompanyKey, 0, 0)
            dr = d.ExecuteDataRow("sptPreferenceGet")
            If d.Populated Then DefClassID = u.OverrideNull(dr("DefaultClassID"), "")
        End If

        Return DefClassID

    End Function

    ''' <summary>
    ''' Builds HTML option tags for status codes 1 to 5, using the same codes and labels as
    ''' StatusName. The value 0 "All Statuses" is added first only when IncludeAllOption is True, so
    ''' filter lists can use 0 to mean no filter.
    ''' </summary>
    Public Function StatusList(Optional ByVal IncludeAllOption As Boolean = False) As String

        If IncludeAllOption Then
            Return "<option value='0'>All Statuses</option>" & _
            "<option value='1'>Not Sent For Approval</option>" & _
            "<option value='2'>Sent for Approval</option>" & _
            "<option value='3'>Rejected</option>" & _
            "<option value='4'>Approved</option>" & _
            "<option value='5'>Posted</option>"
        Else
            Return "<option value='1'>Not Sent For Approval</option>" & _
            "<option value='2'>Sent for Approval</option>" & _
            "<option value='3'>Rejected</option>" & _
            "<option value='4'>Approved</option>" & _
            "<option value='5'>Posted</option>"
        End If

    End Function

    ''' <summary>
    ''' Maps a status code to its label. Any code outside 1 to 5, including the 0 "All" value,
    ''' returns "???".
    ''' </summary>
    Public Function StatusName(ByVal iStatus As Short) As String

        Select Case iStatus
            Case 1
                Return "Not Sent For Approval"
            Case 2
                Return "Sent for Approval"
            Case 3
                Return "Rejected"
            Case 4
                Return "Approved"
            Case 5
                Return "Posted"
            Case Else
                Return "???"
        End Select

    End Function

    Public Function ActiveUserList(ByVal CompanyKey As Long, _
                                   Optional ByVal PromptText As String = "", _
                                   Optional ByVal PromptValue As String = "", _
                                   Optional ByVal UserKey As Long = 0, _
                                   Optional ByVal GLCompanyKey As Long = 0) As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        d.AddParameter("@Name", DBNull.Value, 0, 0)
        d.AddParameter("@Active", 1, 0, 0)
        d.AddParameter("@UserKey", UserKey, 0, 0)
        d.AddParameter("@GLCompanyKey", u.DBValue(GLCompanyKey, 0L), 0, 0)
        Return u.DDBuildDropDown(d.ExecuteDataView("sptUserGetCompanyList"), "UserName", "UserKey", PromptText, PromptValue)

    End Function

    Public Function RegisteredUserList(ByVal CompanyKey As Long) As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        Return u.DDBuildDropDown(d.ExecuteDataView("sptUserGetRegisteredList"), "UserName", "UserKey", "", "")

    End Function

    ''' <summary>
    ''' Only a return value of exactly 1 counts as registered. Every other value gives False.
    ''' </summary>
    Public Function RegisteredUser(ByVal UserKey As Long) As Boolean

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
        d.ExecNonQuery("sptUserRegistered")
        If d.ReturnValue = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Work types are called billing items here. iActive defaults to 1, and lWorkTypeKey goes
    ''' through u.DBValue with 0L before it is sent.
    ''' </summary>
    Public Function BillingItemList(ByVal CompanyKey As Long, Optional ByVal lWorkTypeKey As Long = 0, Optional ByVal iActive As Integer = 1) As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        d.AddParameter("@WorkTypeKey", u.DBValue(lWorkTypeKey, 0L), 0, 0)
        d.AddParameter("@Active", iActive, 0, 0)
        Return u.DDBuildDropDown(d.ExecuteDataView("sptWorkTypeGetList"), "WorkTypeName", "WorkTypeKey", "", "")

    End Function

    ''' <summary>
    ''' Turns a work type name or ID into its key. A blank input returns OverrideIfBlank (default
    ''' -1), which is kept separate from the 0 returned when nothing matches. WorkTypeNameOrID must
    ''' not be Nothing, because .Length is read directly.
    ''' </summary>
    Public Function ValidBillingItem(ByVal WorkTypeNameOrID As String, ByVal CompanyKey As Long, Optional ByVal OverrideIfBlank As Int32 = -1) As Long

        If WorkTypeNameOrID.Length = 0 Then Return OverrideIfBlank

        d.RemoveParameters(False)
        d.AddParameter("@WorkTypeNameOrID", SqlDbType.VarChar, WorkTypeNameOrID)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        Dim drWorkType As DataRow = d.ExecuteDataRow("sptWorkTypeValid")
        If d.Populated Then
            Return u.OverrideBlank(drWorkType("WorkTypeKey"))
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' ItemType defaults to Purchase, so callers that want print or broadcast items must pass the
    ''' type.
    ''' </summary>
    Public Function ActiveItemList(ByVal CompanyKey As Long, Optional ByVal ItemType As ItemType = ItemType.Purchase) As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        d.AddParameter("@ItemType", ItemType, 0, 0)
        Return u.DDBuildDropDown(d.ExecuteDataView("sptItemGetActiveList"), "ItemName", "ItemKey", "", "")

    End Function

    Public Function AssignedUserList(ByVal ProjectKey As Long) As String

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", ProjectKey, 0, 0)
        Return u.DDBuildDropDown(d.ExecuteDataView("sptAssignmentProjectAllList"), "UserName", "UserKey", "", "")

    End Function

    ''' <summary>
    ''' Returns the return value of spProjectOverBudget as it comes back. Each key goes through
    ''' u.DBValue with 0L before it is sent.
    ''' </summary>
    Public Function ProjectOverBudget(ByVal lProjectKey As Long, ByVal lTaskKey As Long, Optional ByVal lItemKey As Long = 0) As Integer

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", u.DBValue(lProjectKey, 0L), 0, 0)
        d.AddParameter("@TaskKey", u.DBValue(lTaskKey, 0L), 0, 0)
        d.AddParameter("@ItemKey", u.DBValue(lItemKey, 0L), 0, 0)
        d.ExecNonQuery("spProjectOverBudget")
        Return d.ReturnValue

    End Function

    ''' <summary>
    ''' A task key of 0 returns False without a database call. Otherwise only a return value of 1
    ''' counts as valid. checkTree is sent after conversion by u.DBBoolValue.
    ''' </summary>
    Public Function ValidTaskConstraint(ByVal TaskKey As Long, Optional ByVal checkTree As Boolean = False) As Boolean

        If TaskKey = 0 Then
            Return False
        End If
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", SqlDbType.Int, TaskKey)
        d.AddParameter("@CheckTree", u.DBBoolValue(checkTree), 0, 0)
        d.ExecNonQuery("spTaskConstraintValidate")
        If d.ReturnValue = 1 Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Turns a task ID into a task key within the project. The result is OverrideIfBlank when the
    ''' ID is blank, a positive key when found, and 0 otherwise. Len returns 0 for Nothing, so a
    ''' Nothing ID is treated as blank.
    ''' </summary>
    Public Function ValidTask(ByVal ProjectKey As Long, ByVal TaskID As String, Optional ByVal Restrict As TaskRestriction = TaskRestriction.NoRestrictions, Optional ByVal OverrideIfBlank As Long = -1) As Long

        If Len(TaskID) = 0 Then Return OverrideIfBlank

        d.RemoveParameters(False)
        ' The ID is trimmed and then cut to 30 characters, so "  T-01  " is sent as "T-01". An
        ' all-space ID passes the blank check and is sent as an empty string.
        d.AddParameter("@TaskID", Left(TaskID.Trim(), 30), 0, 0)
        d.AddParameter("@ProjectKey", ProjectKey, 0, 0)
        d.AddParameter("@Restrict", Restrict, 0, 0)
        d.ExecNonQuery("spTaskIDValidate")
        ' Zero or negative return values are folded into 0, so callers only have to test for 0.
        If d.ReturnValue > 0 Then
            Return d.ReturnValue
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Sends the entity, the new project and the task ID to spTaskValidatePercComp. Any of three
    ''' blank or invalid inputs returns OverrideIfBlank: an empty Entity, a ProjectKey of 0 or less,
    ''' or an empty TaskID. Unlike ValidTask, the return value is passed back unchanged rather than
    ''' folded into 0.
    ''' </summary>
    Public Function ValidTaskIDPercentComplete(ByVal Entity As String, _
                                    ByVal EntityKey As Long, _
                                    ByVal EntityGUID As String, _
                                    ByVal ProjectKey As Long, _
                                    ByVal TaskID As String, _
                                    ByVal UserKey As Long, _
                                    Optional ByVal OverrideIfBlank As Long = -1) As Long

        If Len(Entity) = 0 Then Return OverrideIfBlank
        If ProjectKey <= 0 Then Return OverrideIfBlank
        If Len(TaskID) = 0 Then Return OverrideIfBlank


        d.RemoveParameters(False)
        ' Entity is trimmed and cut to 50 characters, and TaskID is trimmed and cut to 30, below.
        d.AddParameter("@Entity", Left(Entity.Trim(), 50), 0, 0)
        d.AddParameter("@EntityKey", u.DBValue(EntityKey), 0, 0)
        ' An empty GUID string is sent as a DBNull uniqueidentifier. Any other string is passed
        ' through u.cGUID first.
        If Len(EntityGUID) = 0 Then
            d.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, DBNull.Value)
        Else
            d.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, u.cGUID(EntityGUID))
        End If
        d.AddParameter("@NewProjectKey", ProjectKey, 0, 0)
        d.AddParameter("@NewTaskID", Left(TaskID.Trim(), 30), 0, 0)
        ' @NewTaskKey is always sent as DBNull, so the task is identified by ProjectKey and TaskID
        ' alone.
        d.AddParameter("@NewTaskKey", DBNull.Value, 0, 0)
        d.AddParameter("@UserKey", UserKey, 0, 0)
        d.ExecNonQuery("spTaskValidatePercComp")
        Return d.ReturnValue


    End Function

End Class
