' Server-side request handlers for project setup. They recalculate labor rates on unbilled time
' entries, set an assignment's hourly rate and push service estimates onto task assignments, and
' helper methods build label-to-value tables for validation. Each public handler first calls
' initRequest and checks a right, returning early if either fails, then reads inputs from parms.
' Every stored procedure call goes through the shared d object, whose parameter list is cleared
' before each call, so the order of clear, add, then execute matters.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Setup
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation
    
    ''' <summary>
    ''' Loads the project's unbilled time entries, filters them by posting state, and computes a
    ''' fresh rate for each remaining row. It writes the rate back through one of two update
    ''' procedures and finally rolls the project totals up from task level.
    ''' </summary>
    Public Function recalcLaborRates(ByVal request As ASObject) As ASObject
        If (MyBase.initRequest(request, True, False) = False) Then
            Return MyBase.response
        End If
        
        If (MyBase.hasRight("prjrecalclaborrates", True) = False) Then Return MyBase.setResponseAccessDenied()
        
        ' Inputs
        Dim vProjectKey As Long = u.OverrideBlank(parms("projectKey"), 0L, "")
        Dim options As ASObject = parms("options")
        ' Zero keeps only entries with neither a WIP posting-in key nor a posting-out key. Any
        ' other value also admits entries that have been posted in but not posted out.
        Dim vRecalcPostedToWIP As Integer = u.OverrideBlank(options("RecalcPostedToWIP"), 0L, "")
        ' A nonzero key narrows the query to the StartDate and EndDate supplied in options, and a
        ' zero key queries the whole project.
        Dim vDateRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 0L, "")
        
        ' --- processing ---
        
        ' Set variables for tracking purposes
        Dim bErrorOnTransferredEntry As Boolean = False
        ' These flags let the loop carry on past rows the transfer update rejects, so each kind of
        ' problem is reported once after the loop, however many rows hit it.
        Dim bErrorOnLockedEntry As Boolean = False
        
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", vProjectKey, 0S, 0S)
        d.AddParameter("@OnlyUnbilled", 1L, 0S, 0S)
        If (vDateRangeKey <> 0) Then
            d.AddParameter("@StartDate", options("StartDate"), 0S, 0S)
            d.AddParameter("@EndDate", options("EndDate"), 0S, 0S)
        End If
        Dim dv As DataView = d.ExecuteDataView("spvWIP_TimeGetProject")
        If (vRecalcPostedToWIP = 0) Then
            ' RowFilter narrows the view in memory after the query has returned, so the procedure
            ' still fetches every unbilled row.
            dv.RowFilter = "WIPPostingInKey = 0 And WIPPostingOutKey = 0"
        Else
            dv.RowFilter = "WIPPostingOutKey = 0"
        End If
        
        Dim rv As DataRowView
        Dim vWIPPostKey As Long
        For Each rv In dv
            Dim vActualRate As Double
            ' A null WIPPostingInKey becomes 0, and that value decides which update path the row
            ' takes below.
            vWIPPostKey = u.OverrideNull(rv("WIPPostingInKey"), 0L)
            
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", rv("UserKey"), 0S, 0S)
            d.AddParameter("@ProjectKey", rv("ProjectKey"), 0S, 0S)
            d.AddParameter("@TaskKey", rv("TaskKey"), 0S, 0S)
            d.AddParameter("@ServiceKey", rv("ServiceKey"), 0S, 0S)
            d.AddParameter("@RateLevel", rv("RateLevel"), 0S, 0S)
            ' The rate lookup hands back its result through this output parameter, which is read
            ' once ExecNonQuery completes.
            d.AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)
            d.ExecNonQuery("sptTimeGetRate")
            ' If no rate is returned, the null becomes 0 and that zero rate is still written to
            ' the entry.
            vActualRate = u.OverrideNull(d.GetParameterValue("@oHourlyRate"), 0#, 2S)
            ' Entries that were never posted in are updated directly, with their project and task
            ' keys passed alongside the new rate.
            If (vWIPPostKey = 0) Then
                d.RemoveParameters(False)
                d.AddParameter("@TimeKey", rv("TimeKey"), 0S, 0S)
                d.AddParameter("@ProjectKey", rv("ProjectKey"), 0S, 0S)
                d.AddParameter("@TaskKey", rv("TaskKey"), 0S, 0S)
                d.AddParameter("@ServiceKey", rv("ServiceKey"), 0S, 0S)
                d.AddParameter("@RateLevel", rv("RateLevel"), 0S, 0S)
                d.AddParameter("@ActualRate", vActualRate, 0S, 0S)
                d.ExecNonQuery("sptTimeUpdate")
            Else
                ' Entry is in transfer worksheet, update via sptTimeUpdateTransfer
                d.RemoveParameters(False)
                ' Posted-in entries go through the transfer procedure instead, which takes no
                ' project or task keys but receives the TransferDate from options and a
                ' RecalcLaborRate flag of 1.
                d.AddParameter("@TimeKey", rv("TimeKey"), 0S, 0S)
                d.AddParameter("@ServiceKey", rv("ServiceKey"), 0S, 0S)
                d.AddParameter("@RateLevel", rv("RateLevel"), 0S, 0S)
                d.AddParameter("@ActualRate", vActualRate, 0S, 0S)
                d.AddParameter("@TransferDate", u.DBValue(options("TransferDate")), 0S, 0S)
                d.AddParameter("@Comments", System.DBNull.Value, 0S, 0S)
                d.AddParameter("@RecalcLaborRate", 1L, 0S, 0S)
                d.ExecNonQuery("sptTimeUpdateTransfer")
                ' A return value of -1 sets the transferred-or-adjusted flag and -2 sets the
                ' billing-worksheet flag. Any other negative value is ignored.
                If (d.ReturnValue < 0) Then
                    Select Case d.ReturnValue
                        Case -1
                            bErrorOnTransferredEntry = True
                            Exit Select
                        Case -2
                            bErrorOnLockedEntry = True
                            Exit Select
                    End Select
                End If
            End If
        Next
        
        If bErrorOnTransferredEntry = True Then
            appendError("Labor rates recalculated but some time entries had been already transferred Or adjusted", "row", "", "")
        End If
        
        If bErrorOnLockedEntry = True Then
            appendError("Labor rates recalculated but some time entries are On a billing worksheet", "row", "", "")
        End If
        
        ' Get the functions object
        Dim functions As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions
        ' The rollup runs after every row has been processed, whether or not any errors were
        ' flagged.
        Call functions.ProjectRollup(0L, CStr(vProjectKey), GALTEVIO.Framework.ProjectRollupTranType.rollupFromTask, 1, 1, 1, 1, 1, 0)
        
        ' Send response
        setEndTime()
        
        Return response
        
    End Function

    ''' <summary>
    ''' Updates the hourly rate of a single assignment. When AssignmentKey is blank or not positive,
    ''' nothing is written, but the response is still returned.
    ''' </summary>
    Public Function updateStaffRates(ByVal request As ASObject) As ASObject
        If (MyBase.initRequest(request, True, False) = False) Then
            Return MyBase.response
        End If
        
        If (MyBase.hasRight("prjEditTeam", True) = False) Then Return MyBase.setResponseAccessDenied()
                
        ' --- processing ---
        
        Dim vAssignmentKey As Integer = u.OverrideBlank(parms("AssignmentKey"), 0L, "")
        If (vAssignmentKey > 0) Then
            d.RemoveParameters(False)
            d.AddParameter("@AssignmentKey", CLng(vAssignmentKey), 0S, 0S)
            ' A blank HourlyRate is sent as 0, so it clears the rate rather than leaving it
            ' unchanged.
            d.AddParameter("@HourlyRate", u.OverrideBlank(parms("HourlyRate"), 0#, "", 2S), 0S, 0S)
            d.ExecNonQuery("sptAssignmentUpdate")
        End If
        
        Return Me.setResponse()
        
    End Function
    
    ''' <summary>
    ''' Creates task assignments from the project's service estimates, refreshes the assigned-names
    ''' rollup on every task of the project, and then signals that the schedule was updated.
    ''' </summary>
    Public Function pushToSchedule(ByVal request As ASObject) As ASObject
        If (MyBase.initRequest(request, True, False) = False) Then
            Return MyBase.response
        End If
        
        If (MyBase.hasRight("prjEditTeam", True) = False) Then Return MyBase.setResponseAccessDenied()
        
        Dim vProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0L, "")
        Dim vAllEstimates As Integer = u.OverrideBlank(parms("AllEstimates"), 0L, "")
        Dim vAutoAssignUsers As Integer = u.OverrideBlank(parms("AutoAssignUsers"), 0L, "")
        
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", vProjectKey, 0S, 0S)
        ' The BreakServicesDownToUsers parameter is added only when AutoAssignUsers is 0.
        ' Otherwise it is omitted and the procedure falls back on its own default.
        If (vAutoAssignUsers = 0) Then
            d.AddParameter("@BreakServicesDownToUsers", 0L, 0S, 0S)
        End If
        d.ExecNonQuery(CommandType.StoredProcedure, "sptTaskAssignFromService", True)
        
        ' Do roll up on assignments on all affected tasks
        d.RemoveParameters(False)
        d.AddParameter("ProjectKey", vProjectKey, 0S, 0S)
        Dim dr As DataRow
        ' The rollup procedure is run once per task row loaded for the project, so its cost grows
        ' with the number of tasks.
        For Each dr In d.ExecuteDataTable("spProjectLoadTasks").Rows
            d.RemoveParameters(False)
            d.AddParameter("@TaskKey", dr("TaskKey"), 0S, 0S)
            d.ExecNonQuery("sptTaskRollupAssignedNames")
        Next
        
        ' The schedule is told about the change using the company and user of the current request.
        Schedule.scheduleUpdatedRTN(companyKey, userKey, vProjectKey, "")
        
        Return setResponse()
        
    End Function
    
    ''' <summary>
    ''' Builds one key-mapping entry for the "lines" table that pairs an old key with its
    ''' replacement.
    ''' </summary>
    Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject
        Dim mapItem As New ASObject
        mapItem("table") = "lines"
        mapItem("NewKey") = newKey
        mapItem("OldKey") = oldKey
        Return mapItem
    End Function
    
    Private Sub setupScheduleDirectionValues(ByRef validation As GALTEVIO.Framework.Validation)
        
        ' The table is built on the first call only and reused afterward, so the validation
        ' argument matters only on that first call.
        If htScheduleDirections Is Nothing = False Then Exit Sub
        htScheduleDirections = New Hashtable
        With validation
            .addStaticValue(htScheduleDirections, "From Project Start", 1s)
            .addStaticValue(htScheduleDirections, "From Project Completion", 2s)
            
            ' alternate numeric values are allowed too
            .addStaticValue(htScheduleDirections, "1", 1s)
            .addStaticValue(htScheduleDirections, "2", 2s)
        End With

    End Sub
    
    ''' <summary>
    ''' Builds a new table on each call. The label stored under value 0 depends on the schedule
    ''' direction: direction 1 gives "As Soon As Possible", and any other value, such as 2, gives
    ''' "As Late As Possible". Values 1 through 7 are the same for both directions.
    ''' </summary>
    Private Function getConstraintTypeValues(ByRef validation As GALTEVIO.Framework.Validation, ByVal scheduleDirection As Short) As Hashtable
        
        Dim htCon As New Hashtable
        
        With validation
            If scheduleDirection = 1 Then
                .addStaticValue(htCon, "As Soon As Possible", 0s)
            Else
                .addStaticValue(htCon, "As Late As Possible", 0s)
            End If
            .addStaticValue(htCon, "Must Start On", 1s)
            .addStaticValue(htCon, "Must Finish On", 2s)
            .addStaticValue(htCon, "Finish No Earlier Than", 3s)
            .addStaticValue(htCon, "Finish No Later Than", 4s)
            .addStaticValue(htCon, "Start No Earlier Than", 5s)
            .addStaticValue(htCon, "Start No Later Than", 6s)
            .addStaticValue(htCon, "Duration of Project", 7s)
        End With
        
        Return htCon
        
    End Function
    
    ''' <summary>
    ''' Maps day labels to values, where 0 means any day and Sunday through Saturday run from 1 to
    ''' 7.
    ''' </summary>
    Private Function getConstraintDayOfWeek(ByRef validation As GALTEVIO.Framework.Validation) As Hashtable
        
        Dim htDow As New Hashtable
        
        With validation
            .addStaticValue(htDow, "Any Day", 0S)
            .addStaticValue(htDow, "Sunday", 1S)
            .addStaticValue(htDow, "Monday", 2S)
            .addStaticValue(htDow, "Tuesday", 3S)
            .addStaticValue(htDow, "Wednesday", 4S)
            .addStaticValue(htDow, "Thursday", 5S)
            .addStaticValue(htDow, "Friday", 6S)
            .addStaticValue(htDow, "Saturday", 7S)
        End With
        
        Return htDow
        
    End Function
    
End Class
End Namespace
