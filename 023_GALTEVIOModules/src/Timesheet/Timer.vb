' Handles remote calls for a user's timers, each backed by stored procedures run through d. Every
' public method first calls initRequest and returns response untouched if it fails. Update and
' Toggle send the same field set to sptTimerUpdate and take its return value as the timer key;
' Update then reads the row back and may delete it, while Toggle sets the pause state.
Imports com.TheSilentGroup.Fluorine

Namespace Timesheet
Public Class Timer
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	
	Public Function getTimers(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False)
			Return response
		End If
		
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", userKey, 0, 0)
		Dim dt As DataTable = d.ExecuteDataTable("sptTimerGetList")
		' An empty list adds no timers table, so the client must cope with its absence.
		If dt.Rows.Count > 0
			addTable(dt, "timers", "")
		End If
		
		Me.setEndTime()
		Return response
	End Function
	
	Public Function Update(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If
		
		d.RemoveParameters(False)
		' A missing TimerKey is sent as 0; the return value of sptTimerUpdate below is then the
		' key used for the read-back and the delete.
		d.AddParameter("@TimerKey", u.OverrideBlank(parms("TimerKey"), 0, ""), 0, 0)
		d.AddParameter("@CompanyKey", companyKey, 0, 0)
		d.AddParameter("@UserKey", userKey, 0, 0)
		d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(parms("ProjectKey"), 0, ""), 0), 0, 0)
		d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(parms("TaskKey"), 0, ""), 0), 0, 0)
		d.AddParameter("@DetailTaskKey", u.DBValue(u.OverrideBlank(parms("DetailTaskKey"), 0, ""), 0), 0, 0)
		d.AddParameter("@TaskUserKey", u.DBValue(u.OverrideBlank(parms("TaskUserKey"), 0, ""), 0), 0, 0)
		d.AddParameter("@ServiceKey", u.DBValue(u.OverrideBlank(parms("ServiceKey"), 0, ""), 0), 0, 0)
		' RateLevel is given 1 as its fallback argument, where the key fields are given 0.
		d.AddParameter("@RateLevel", u.OverrideBlank(parms("RateLevel"), 1, ""), 0, 0)
		d.AddParameter("@Comments", u.DBValue(parms("Comments")), 0, 0)
		d.AddParameter("@Paused", u.DBValue(parms("Paused")), 0, 0)
		
		d.ExecNonQuery("sptTimerUpdate")
		Dim timerKey As Long = d.ReturnValue
		
		d.RemoveParameters(False)
		d.AddParameter("@TimerKey", timerKey, 0, 0)
		Dim dt As DataTable = d.ExecuteDataTable("sptTimerGet")
		' The saved row is read back and added before the optional delete, so the client still
		' receives the timer's final state when DeleteTimer is 1.
		addTable(dt, "table", "")
		
		If u.OverrideBlank(parms("DeleteTimer"), 0, "") = 1
			d.RemoveParameters(False)
			d.AddParameter("@TimerKey", timerKey, 0, 0)
			d.ExecNonQuery("sptTimerDelete")
		End If
		
		Me.setEndTime()
		Return response
	End Function

	Public Function Delete(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If
		
		d.RemoveParameters(False)
		d.AddParameter("@TimerKey", parms("TimerKey"), 0, 0)
		d.ExecNonQuery("sptTimerDelete")

		' Unlike the other methods, this one ends through setResponse rather than setEndTime.
		Return setResponse()
		
	End Function
	
	Public Function Toggle(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If
		
		' With no TimerKey, the timer is first created through sptTimerUpdate and the new key is
		' then paused; otherwise the existing timer's pause state is set directly.
		If u.OverrideBlank(parms("TimerKey"), 0, "") = 0
			d.RemoveParameters(False)
			d.AddParameter("@TimerKey", u.OverrideBlank(parms("TimerKey"), 0, ""), 0, 0)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(parms("ProjectKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(parms("TaskKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@DetailTaskKey", u.DBValue(u.OverrideBlank(parms("DetailTaskKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@TaskUserKey", u.DBValue(u.OverrideBlank(parms("TaskUserKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@ServiceKey", u.DBValue(u.OverrideBlank(parms("ServiceKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@RateLevel", u.OverrideBlank(parms("RateLevel"), 1, ""), 0, 0)
			d.AddParameter("@Comments", u.DBValue(parms("Comments")), 0, 0)
			d.AddParameter("@Paused", u.DBValue(parms("Paused")), 0, 0)
			d.ExecNonQuery("sptTimerUpdate")
			Dim timerKey As Long = d.ReturnValue
			
			d.RemoveParameters(False)
			d.AddParameter("@TimerKey", timerKey, 0, 0)
			' Paused goes to sptTimerPause as sent, not through u.DBValue as in the update call.
			d.AddParameter("@Paused", parms("Paused"), 0, 0)
			d.ExecNonQuery("sptTimerPause")
		Else
			d.RemoveParameters(False)
			d.AddParameter("@TimerKey", parms("TimerKey"), 0, 0)
			d.AddParameter("@Paused", parms("Paused"), 0, 0)
			d.ExecNonQuery("sptTimerPause")
		End If
		Me.setEndTime()
		Return response
	End Function
End Class
End Namespace
