' Builds the retainer monthly-hours report in two layouts. run gives actual hours only, and
' runWithBudget gives the budget layout with a printed-date stamp. Both methods follow the same
' order. initReport must succeed first. Then the filter text is built from the request parms, the
' shared db parameter list is cleared and refilled, and a stored procedure fills dv. The report
' object then gets its conditions, start period, option and data source. Any appendError call
' stops runReport, but setEndTime still runs whenever initialization succeeded.
Imports GALTEVIO.Framework.Utils3
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO.Modules.ProjectMgt
Imports GALTEVIO.Modules.Reports.SourceFiles

Namespace Reports.StandardReports

    Public Class ProjectRetainer
        Inherits Framework.StandardReportBase
        ''' <summary>
        ''' Shared by both methods on this instance, so each call clears its parameters before
        ''' adding new ones.
        ''' </summary>
        Private db As GALTEVIO.Framework.DAL = d

        ''' <summary>
        ''' Produces the actual-hours layout from rptPNMonthlyHours and spRptPNMonthlyActualHours.
        ''' </summary>
        Public Overrides Function run(ByVal request As ASObject) As ASObject
            If Me.initReport(request, False, False) Then
                Dim newConditions As String = ""
                Dim blnNotToWrap As Boolean = False
                Dim exportType As Integer = CInt(parms.Item("exportType"))
                reportName = "PNMonthlyHours"
                rpt = New rptPNMonthlyHours
                ' Excel exports switch off text wrapping, and the flag reaches the report through
                ' notToWrap.
                If exportType = Framework.ReportRunManager.exportType.EXCEL Then
                    blnNotToWrap = True
                End If
                ' Retainer number and client ID are listed in the conditions only when they are
                ' non-blank, while month and year are always listed.
                If OverrideBlank(parms.Item("RetainerNumber")).Length > 0 Then
                    newConditions = newConditions & "Retainer Number: " & parms.Item("RetainerNumber") & vbCrLf
                End If
                If OverrideBlank(parms.Item("ClientID")).Length > 0 Then
                    newConditions = newConditions & "Client ID: " & parms.Item("ClientID") & vbCrLf
                End If
                ' MonthName turns the month number into its full name, for example 3 becomes
                ' March, and False asks for the unabbreviated form.
                newConditions = newConditions & "Starting Month: " & MonthName(OverrideBlank(parms.Item("StartingMonth"), 0, ""), False) & vbCrLf
                newConditions = newConditions & "Starting Year: " & OverrideBlank(parms.Item("StartingYear"), 0, "") & vbCrLf

                ' Without this call, parameters left from an earlier run on the same db would be
                ' sent again with the new ones.
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@RetainerKey", DBValue(parms.Item("RetainerKey")))
                db.AddParameter("@ClientKey", DBValue(parms.Item("ClientKey")))
                db.AddParameter("@StartingYear", parms.Item("StartingYear"))
                db.AddParameter("@StartingMonth", parms.Item("StartingMonth"))
                dv = db.ExecuteDataView("spRptPNMonthlyActualHours")

                If db.Populated Then
                    ' The row cap applies only when calendarReportKey is positive, which the
                    ' message treats as a scheduled run. With 5001 rows a scheduled run gets an
                    ' error and no output, while an unscheduled run of any size continues.
                    If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                        appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
                    Else
                        rpt.txtConditions.Text = newConditions
                        rpt.conditions = newConditions
                        rpt.miStartingMonth = OverrideBlank(parms.Item("StartingMonth"), 0, "")
                        rpt.miStartingYear = OverrideBlank(parms.Item("StartingYear"), 0, "")
                        ' A blank ReportOption falls back to 1.
                        rpt.miReportOption = OverrideBlank(parms.Item("ReportOption"), 1, "")
                        rpt.notToWrap = blnNotToWrap
                        rpt.DataSource = dv
                    End If
                Else
                    appendError("No Data Found", "row")
                End If

                ' Any error added above, whether no data or too many rows, skips rendering, but
                ' the end time is still recorded.
                If Not errorsExist Then
                    runReport()
                End If
                setEndTime()
            End If
            Return response
        End Function

        ''' <summary>
        ''' Same flow as run, with three differences: it uses the budget report class and stored
        ''' procedure, adds a date-printed line, and has no 5000-row limit for scheduled runs.
        ''' </summary>
        Public Function runWithBudget(ByVal request As ASObject) As ASObject
            If initReport(request, False, False) Then
                Dim newConditions As String = ""
                Dim blnNotToWrap As Boolean = False
                Dim exportType As Integer = CInt(parms.Item("exportType"))
                reportName = "PNMonthlyHoursBudget"
                rpt = New rptPNMonthlyHoursBudget
                If exportType = Framework.ReportRunManager.exportType.EXCEL Then
                    blnNotToWrap = True
                End If
                ' Converts the current UTC time to the user's time zone index, or to the
                ' TimeZoneIndex app setting when the user has none.
                Dim datePrinted As Date = ToLocalTime(Now.ToUniversalTime, CInt(OverrideBlank(permissions.TimeZoneIndex, GetAppSetting("TimeZoneIndex"))))
                ' Uses the culture's short date ("d") and short time ("t") patterns, so the layout
                ' follows the report culture.
                Dim datePrintedMsg As String = "Date Printed: " & datePrinted.ToString("d", ci(culture)) & " " & datePrinted.ToString("t", ci(culture))
                If OverrideBlank(parms.Item("RetainerNumber")).Length > 0 Then
                    newConditions = newConditions & "Retainer Number: " & parms.Item("RetainerNumber") & vbCrLf
                End If
                If OverrideBlank(parms.Item("ClientID")).Length > 0 Then
                    newConditions = newConditions & "Client ID: " & parms.Item("ClientID") & vbCrLf
                End If
                newConditions = newConditions & "Starting Month: " & MonthName(OverrideBlank(parms.Item("StartingMonth"), 0, ""), False) & vbCrLf
                newConditions = newConditions & "Starting Year: " & OverrideBlank(parms.Item("StartingYear"), 0, "") & vbCrLf

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@RetainerKey", DBValue(parms.Item("RetainerKey")))
                db.AddParameter("@ClientKey", DBValue(parms.Item("ClientKey")))
                db.AddParameter("@StartingYear", parms.Item("StartingYear"))
                db.AddParameter("@StartingMonth", parms.Item("StartingMonth"))
                ' Takes the same five parameters as run, sent to the budget procedure.
                dv = db.ExecuteDataView("spRptPNMonthlyActualHoursBudget")

                If db.Populated Then
                    rpt.txtConditions.Text = newConditions
                    rpt.conditions = newConditions
                    rpt.txtDatePrinted.Text = datePrintedMsg
                    rpt.notToWrap = blnNotToWrap
                    rpt.miStartingMonth = OverrideBlank(parms.Item("StartingMonth"), 0, "")
                    rpt.miStartingYear = OverrideBlank(parms.Item("StartingYear"), 0, "")
                    rpt.miReportOption = OverrideBlank(parms.Item("ReportOption"), 1, "")
                    rpt.DataSource = dv
                Else
                    appendError("No Data Found", "row")
                End If

                ' As in run, rendering happens only without errors, and the end time is always set
                ' after a successful init.
                If Not errorsExist Then
                    runReport()
                End If
                setEndTime()
            End If
            Return response
        End Function


    End Class
End Namespace
