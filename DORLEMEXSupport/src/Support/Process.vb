Namespace Support
    ''' <summary>The Task Manager's jobs: one run of a job for one configured site.</summary>
    Public Class Process
        ''' <summary>The jobs; the number is the one a service host passes to JobInit.</summary>
        Public Enum enService
            Calendar = 1
            ScheduleUpdate = 2
            DailyTasks = 3
            BelvoDor = 4
            GoogleSync = 11
        End Enum

        ''' <summary>
        ''' Flag: for ScheduleUpdate, usage (project rollup) only; for DailyTasks, the .NET
        ''' Framework version only. CalendarKey limits the Calendar job to one calendar.
        ''' </summary>
        Public Shared Sub Run(ByVal Service As enService, ByVal Site As Config, ByVal Flag As Boolean, ByVal CalendarKey As String, ByVal Helper As ServiceHelper)
            Select Case Service
                Case enService.ScheduleUpdate
                    Dim sm As New ScheduleMgr(Site.DBConnectionString, Site)
                    If Flag Then
                        sm.ProjectRollup()
                    Else
                        sm.ScheduleAll()
                    End If
                Case enService.DailyTasks
                    Helper.LogError(".NET Framework version " & Environment.Version.ToString, Site.SiteID, True)
                    If Not Flag Then Helper.LogError("DailyTasks: no daily task is held in this build.", Site.SiteID, True)
                Case enService.GoogleSync
                    Dim g As New GALTEVIO.Framework.Sync.GoogleSyncEngine(Site)
                    g.synchronize()
                Case enService.Calendar
                    Helper.LogError("Calendar" & If(CalendarKey = "", "", " " & CalendarKey) & ": the calendar reminder/report job is not held in this build.", Site.SiteID, True)
            End Select
        End Sub
    End Class
End Namespace
