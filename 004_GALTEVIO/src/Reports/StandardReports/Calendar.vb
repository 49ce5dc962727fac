' Builds a calendar printout in one of two layouts, chosen by parms("view"). A value of 0, the
' default when blank, gives the grid calendar, and any other value gives the to-do list. The grid
' report takes its content from properties copied straight from parms over a one-row placeholder
' table. The to-do report is bound to a table built from the parms("data") entries. Both paths
' finish with runReport and setEndTime.
Namespace Reports.StandardReports

  Public Class Calendar
    Inherits GALTEVIO.Reports.Framework.StandardReportBase

    Const VIEW_CALENDAR As Integer = 0
    Const VIEW_TODO As Integer = 1

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      'LOAD THE COMMON REPORT DEFINITION REQUIREMENTS
      ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      If Not initReport(request, False, False) Then
        Return response
      End If
      reportName = "Calendar"

      Dim view As Short = u.OverrideBlank(parms("view"), VIEW_CALENDAR, "")

      If view = VIEW_CALENDAR Then

        rpt = New rptCalendar()
        ' The placeholder table gives rptCalendar exactly one row to bind; nothing in this method
        ' reads its "filler" value.
        Dim oDT As DataTable = New DataTable
        oDT.Columns.Add(New DataColumn("filler"))
        Dim [oR] As DataRow = oDT.NewRow
        [oR]("filler") = "test"
        oDT.Rows.Add([oR])
        rpt.DataSource = oDT
        rpt.headerLabel = parms("headerLabel")
        rpt.includeColors = parms("includeColors")
        rpt.includeLegend = parms("includeLegend")
        rpt.colorTypes = parms("colorTypes")
        rpt.calendarColors = parms("calendarColors")
        rpt.events = parms("events")
        rpt.days = parms("days")
        rpt.headers = parms("headers")
        rpt.hourLabels = parms("hourLabels")
        rpt.calHeight = parms("calHeight")
        rpt.calWidth = parms("calWidth")
        rpt.allDayAreaHeight = parms("allDayAreaHeight")

      Else

        rpt = New rptCalendarToDo

        Dim dtSource As DataTable = New DataTable
        dtSource.Columns.Add(New DataColumn("name"))
        dtSource.Columns.Add(New DataColumn("dte", GetType(DateTime)))
        dtSource.Columns.Add(New DataColumn("start", GetType(DateTime)))
        dtSource.Columns.Add(New DataColumn("end", GetType(DateTime)))
        dtSource.Columns.Add(New DataColumn("color"))
        dtSource.Columns.Add(New DataColumn("allDay", GetType(Boolean)))
        dtSource.Columns.Add(New DataColumn("formattedDate"))
        dtSource.Columns.Add(New DataColumn("formattedStart"))
        dtSource.Columns.Add(New DataColumn("formattedEnd"))
        dtSource.Columns.Add(New DataColumn("toolTip"))

        Dim arr As Array = parms("data")

        Dim r As DataRow
        Dim d As DateTime

        ' Every element of parms("data") becomes one row and is indexed by the same keys, so each
        ' entry is expected to carry all of them.
        For i As Integer = 0 To arr.Length - 1
          r = dtSource.NewRow
          r("name") = arr(i)("name")
          d = arr(i)("date")
          r("dte") = d
          ' formattedDate uses the current culture's day and month names, e.g. a Tuesday in March
          ' on the 5th gives "Tuesday, March 5". Weekday and WeekdayName both count from Sunday,
          ' so the day index lines up.
          r("formattedDate") = WeekdayName(Weekday(d), False, FirstDayOfWeek.Sunday) & ", " & MonthName(d.Month) & " " & d.Day
          r("start") = arr(i)("start")
          r("end") = arr(i)("end")
          r("color") = arr(i)("color")
          r("allDay") = arr(i)("allDay")
          r("formattedStart") = arr(i)("formattedStart")
          r("formattedEnd") = arr(i)("formattedEnd")
          r("toolTip") = arr(i)("toolTip")

          dtSource.Rows.Add(r)
        Next

        Dim view2 = dtSource.DefaultView
        ' Entries sort by their full dte value. Among equal dte values, all-day entries come
        ' first, because descending order puts True before False.
        view2.Sort = "dte, allDay desc"

        rpt.DataSource = view2
        rpt.startDate = parms("startDate")
        rpt.endDate = parms("endDate")
        rpt.includeLegend = parms("includeLegend")
        rpt.calendarColors = parms("calendarColors")

        rpt.culture = culture

      End If

      runReport()

      setEndTime()
      Return response

    End Function

  End Class

End Namespace
