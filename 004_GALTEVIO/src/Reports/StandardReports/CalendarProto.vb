' Renders a calendar mostly from data the request carries, in one of two views picked by the
' request's view value. The calendar view turns the weeks array into one row per week via
' getWeekDataView. It loads the colour type list from spInitLoad only when the request omits that
' list. The to-do view flattens the data array of events into a table sorted by day, with all-day
' events first. The trafficCalendar flag changes only reportName, and runReport is called without
' an error check once initReport succeeds.
Imports GALTEVIO.Common
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
  Public Class CalendarProto : Inherits Framework.StandardReportBase
    ''' <summary>
    ''' These are the values of the request's view parameter; any value other than VIEW_CALENDAR
    ''' takes the to-do branch.
    ''' </summary>
    Private CONST VIEW_CALENDAR as Integer = 0
    Private CONST VIEW_TODO as Integer = 1
#Region " Public Methods "

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides Function run(ByVal request As ASObject) As ASObject
      If Not initReport(request) Then Return response

      ' Unless trafficCalendar compares equal to True, which includes when it is absent, the
      ' report is named Calendar.
      If Not parms("trafficCalendar") = True Then
        reportName = "Calendar"
      Else
        reportName = "TrafficCalendar"
      End If

      ' A blank view falls back to VIEW_CALENDAR (0).
      Dim view as Short = u.OverrideBlank(parms("view"), VIEW_CALENDAR)

      If view = VIEW_CALENDAR Then
        ' A colorTypes list supplied by the request is reused. Otherwise spInitLoad is asked for
        ' the tCalendarType list with a null CheckTime, and the resulting array is stored back
        ' into parms so that rpt.colorTypes below receives it.
        If parms("colorTypes") Is Nothing
          d.RemoveParameters()
          d.AddParameter("@List", "tCalendarType")
          d.AddParameter("@CheckTime", DBNull.Value)
          d.AddParameter("@CompanyKey", companyKey)
          d.AddParameter("@UserKey", userKey)
          parms("colorTypes") = u.getArrayFromDataTable(d.ExecuteDataTable("spInitLoad"))
        End If


        rpt = New rptCalendarProto : rpt.DataSource = getWeekDataView(parms("weeks")) : rpt.headerLabel = parms("headerLabel") : rpt.reportName = reportName
        rpt.includeColors = parms("includeColors")
        rpt.includeLegend = parms("includeLegend")
        rpt.colorTypes = parms("colorTypes")
        rpt.calendarColors = parms("calendarColors")
        ' weekCount equals the number of entries in weeks, which matches the row count of the data
        ' source built from the same array.
        rpt.weekCount = parms("weeks").Length
      Else
        'Consolidate all events to 1 datatable
        rpt = New rptCalendarToDo
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("name"))
        dt.Columns.Add(New DataColumn("dte", GetType(DateTime)))
        dt.Columns.Add(New DataColumn("start", GetType(DateTime)))
        dt.Columns.Add(New DataColumn("end", GetType(DateTime)))
        dt.Columns.Add(New DataColumn("color"))
        dt.Columns.Add(New DataColumn("allDay", GetType(Boolean)))
        dt.Columns.Add(New DataColumn("formattedDate"))
        dt.Columns.Add(New DataColumn("formattedStart"))
        dt.Columns.Add(New DataColumn("formattedEnd"))
        dt.Columns.Add(New DataColumn("toolTip"))

        Dim data As Array = parms("data")
        Dim dr As DataRow

        ' Each event is read by key. Its date is kept in dte and also formatted with Sunday as the
        ' first weekday, for example "Monday, January 5", with the day number not zero-padded.
        For i As Integer = 0 To data.Length - 1
          dr = dt.NewRow
          dr("name") = data(i)("name")
          Dim dte As Date = data(i)("date")
          dr("dte") = dte
          dr("formattedDate") = Microsoft.VisualBasic.WeekdayName(Weekday(dte, FirstDayOfWeek.Sunday), False, FirstDayOfWeek.Sunday) & ", " & MonthName(dte.Month, False) & " " & dte.Day
          dr("start") = data(i)("start")
          dr("end") = data(i)("end")
          dr("color") = data(i)("color")
          dr("allDay") = data(i)("allDay")
          dr("formattedStart") = data(i)("formattedStart")
          dr("formattedEnd") = data(i)("formattedEnd")
          dr("toolTip") = data(i)("toolTip")
          dt.Rows.Add(dr)
        Next

        Dim dv As DataView = dt.DefaultView
        ' Boolean columns sort False before True, so allDay descending places all-day events ahead
        ' of timed ones on the same date.
        dv.Sort = "dte, allDay desc"
        rpt.DataSource = dv
        rpt.startDate = parms("startDate")
        rpt.endDate = parms("endDate")
        rpt.includeLegend = parms("includeLegend")
        rpt.calendarColors = parms("calendarColors")
      End If

      runReport()

      setEndTime()
      Return response
    End Function

#End Region

    ''' <summary>
    ''' Copies each week object into a typed row. minHour and maxHour are renamed to startHour and
    ''' endHour, and days and hours are stored whole as arrays. An empty input array gives an empty
    ''' view.
    ''' </summary>
    Private Function getWeekDataView(ByRef data As Array) As DataView
      Dim dt As New DataTable
      dt.Columns.Add(New DataColumn("dayHeight", GetType(Single)))
      dt.Columns.Add(New DataColumn("allDayHeight", GetType(Single)))
      dt.Columns.Add(New DataColumn("mode", GetType(String)))
      dt.Columns.Add(New DataColumn("selectedDay", GetType(Single)))
      dt.Columns.Add(New DataColumn("days", GetType(System.Array)))
      dt.Columns.Add(New DataColumn("hours", GetType(System.Array)))
      dt.Columns.Add(New DataColumn("startHour", GetType(Single)))
      dt.Columns.Add(New DataColumn("endHour", GetType(Single)))

      Dim dr As DataRow

      For i As Integer = 0 To data.Length - 1
        dr = dt.NewRow
        dr("dayHeight") = data(i)("dayHeight")
        dr("allDayHeight") = data(i)("allDayHeight")
        dr("mode") = data(i)("mode")
        dr("selectedDay") = data(i)("selectedDay")
        dr("days") = data(i)("days")
        dr("hours") = data(i)("hours")
        dr("startHour") = data(i)("minHour")
        dr("endHour") = data(i)("maxHour")
        dt.Rows.Add(dr)
      Next


      Return dt.DefaultView
    End Function

  End Class
End Namespace
