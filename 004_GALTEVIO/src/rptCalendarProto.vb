' Lays out one calendar row per detail record: an optional hour gutter followed by up to seven day
' subreports, each with a background shape behind it. At report start the detail height is split
' across weekCount rows, the gutter and day subreports are created once for reuse, and the legend
' subreports are attached if requested. For each record, Detail1_Format reads the hour range,
' selected day and mode, then calls setMode, which fills the shared dayHeight, dayWidth,
' allDayHeight and dayCount fields. Only after that are the gutter and day subreports positioned
' and given DataViews built from the record's arrays.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing

Public Class rptCalendarProto
    ''' <summary>
    ''' The available page height is divided among this many rows, so it must be set before the
    ''' report starts.
    ''' </summary>
    Public weekCount As Single

    Private dayCount As Single


    ''' <summary>
    ''' Accepts "day", "work", "week" or "month"; any other value is laid out like "month".
    ''' </summary>
    Private mode As String = "month"
    Private selectedDay As Single


    ''' <summary>
    ''' Page size in report units; at start, 1 is taken off the width and 2 off the height before
    ''' the detail is sized.
    ''' </summary>
    Public pageWidth As Single = 11
    Public pageHeight As Single = 8.5
    Public hourLabels As Array
    Public headerLabel As String = ""
    Public reportName As String = ""

    Public includeColors As Boolean = True
    Public includeLegend As Boolean = False
    Public colorTypes As Array
    Public calendarColors As Array

    Private dayHeight As Single
    Private dayWidth As Single
    Private allDayHeight As Single

    ''' <summary>
    ''' Defaults used whenever a record's start and end hours are equal.
    ''' </summary>
    Private startHour As Single = 8
    Private endHour As Single = 18
    Private totalhours As Single = 10

    ''' <summary>
    ''' Unit height of one event row; allDayHeight and the month-mode dayHeight are both multiples
    ''' of it.
    ''' </summary>
    Public eventHeight As Single = 0.15
    Public headerHeight As Single = 0.175
    Private detailWidth As Single
    Private detailHeight As Single
    ''' <summary>
    ''' Width of the hour label column. setMode sets it to 0 in month mode, and it keeps that value
    ''' for later records of the same report.
    ''' </summary>
    Public gutterWidth As Single = 0.4
    Public hourHeight As Single = 0.6


    ''' <summary>
    ''' Example with the defaults and weekCount 5: detailHeight = (8.5 - 2) / 5 = 1.3 and
    ''' detailWidth = 10.
    ''' </summary>
    Private Sub rptCalendarPlus_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        showLogo = False
        setLayout(Nothing, reportName, 1, headerLabel, 1, Nothing, "")

        detailHeight = (pageHeight - 2) / weekCount
        detailWidth = pageWidth - 1
        Me.Gutter.Report = New rptCalendarGutterProto
        Me.Day0.Report = New rptCalendarDayProto
        Me.Day1.Report = New rptCalendarDayProto
        Me.Day2.Report = New rptCalendarDayProto
        Me.Day3.Report = New rptCalendarDayProto
        Me.Day4.Report = New rptCalendarDayProto
        Me.Day5.Report = New rptCalendarDayProto
        Me.Day6.Report = New rptCalendarDayProto

        ' When includeLegend is set, calendarColors and colorTypes must already be assigned,
        ' because both legend views loop over them.
        If includeLegend Then
            ReportFooter1.Visible = True

            Dim srCalendarsReport As New rptCalendarLegend
            srCalendarsReport.DataSource = getCalendarColorDataView()
            srCalendarsReport.title = "Calendar Colors"
            srCalendars.Report = srCalendarsReport

            Dim srTypesReport As New rptCalendarLegend
            srTypesReport.DataSource = getColorTypeDataView()
            srTypesReport.title = "Calendar Type Colors"
            srColorTypes.Report = srTypesReport
        End If

    End Sub


    ''' <summary>
    ''' Runs once per detail record and rebuilds every subreport's settings from that record's
    ''' fields.
    ''' </summary>
    Private Sub Detail1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail1.Format

        startHour = CType(Me.Fields.Item("startHour").Value, Single)
        endHour = CType(Me.Fields.Item("endHour").Value, Single)
        ' Equal hours would make totalhours zero, and setMode divides by it when stretching
        ' hourHeight.
        If startHour = endHour Then
            startHour = 8
            endHour = 18
        End If

        totalhours = endHour - startHour
        selectedDay = CType(Me.Fields.Item("selectedDay").Value, Single)
        ' setMode must run before the band height and subreport layout are set, since it computes
        ' dayHeight, dayWidth and allDayHeight.
        setMode(CType(Me.Fields.Item("mode").Value, String))
        Detail1.Height = dayHeight

        setGutterSubReport()

        ' The days array is indexed by day number 0 to 6. getDayIndex turns that number into the
        ' column slot for the current mode.
        Dim days As Array = Me.Fields.Item("days").Value
        setDaySubReport(Me.Day0, Me.BgDay0, days, 0, getDayIndex(0))
        setDaySubReport(Me.Day1, Me.BgDay1, days, 1, getDayIndex(1))
        setDaySubReport(Me.Day2, Me.BgDay2, days, 2, getDayIndex(2))
        setDaySubReport(Me.Day3, Me.BgDay3, days, 3, getDayIndex(3))
        setDaySubReport(Me.Day4, Me.BgDay4, days, 4, getDayIndex(4))
        setDaySubReport(Me.Day5, Me.BgDay5, days, 5, getDayIndex(5))
        setDaySubReport(Me.Day6, Me.BgDay6, days, 6, getDayIndex(6))
    End Sub

    ''' <summary>
    ''' Month mode hides the gutter. Other modes stretch it across the whole detail and pass it the
    ''' same metrics the day columns use, so hour lines align.
    ''' </summary>
    Private Sub setGutterSubReport()
        If mode = "month" Then
            Me.Gutter.Visible = False
        Else
            Me.Gutter.Visible = True
            Me.Gutter.Left = 0
            Me.Gutter.Top = 0
            Me.Gutter.Width = detailWidth
            Me.Gutter.Height = dayHeight


            Dim gutterReport As rptCalendarGutterProto = Gutter.Report
            gutterReport.gutterWidth = gutterWidth
            gutterReport.allDayHeight = allDayHeight
            gutterReport.hourHeight = hourHeight
            gutterReport.headerHeight = headerHeight
            gutterReport.detailWidth = detailWidth
            gutterReport.DataSource = getHourDataView()
        End If
    End Sub

    ''' <summary>
    ''' Left is the gutter width plus one dayWidth per column slot. In week mode, slot 2 gives 0.4 +
    ''' 2 × 1.3714 ≈ 3.143. The subreport width runs to the right edge of the detail, while the
    ''' background gets exactly one dayWidth.
    ''' </summary>
    Private Sub setDaySubReport(ByRef DaySR As SubReport, ByRef Bg As Shape, ByRef days As Array, ByVal day As Single, ByVal index As Single)
        If isValidDay(day) Then
            DaySR.Height = dayHeight
            DaySR.Left = gutterWidth + (dayWidth * index)
            DaySR.Width = detailWidth - DaySR.Left

            ' Each day entry is read by string key for title, colors, events, dayEvents and
            ' slotCount.
            Dim EventDay As Object = days(day)

            Dim dayReport As rptCalendarDayProto = DaySR.Report
            dayReport.dayWidth = dayWidth

            dayReport.title = EventDay("title")
            dayReport.color = EventDay("color")
            dayReport.textColor = EventDay("textColor")
            dayReport.bgColor = EventDay("bgColor")
            dayReport.DataSource = getEventDataView(EventDay("events"))
            dayReport.rowHeight = eventHeight


            dayReport.includeColors = includeColors
            dayReport.events = EventDay("dayEvents")
            dayReport.mode = mode
            dayReport.allDayHeight = allDayHeight
            dayReport.slotCount = EventDay("slotCount")
            dayReport.headerHeight = headerHeight
            dayReport.hourHeight = hourHeight
            dayReport.startHour = startHour
            dayReport.endHour = endHour


            Bg.Left = DaySR.Left
            Bg.Width = dayWidth
            Bg.Height = dayHeight
            ' bgColor is an HTML color string. Without colors, the background is transparent.
            Bg.BackColor = If(includeColors, ColorTranslator.FromHtml(dayReport.bgColor), Color.Transparent)
        Else
            DaySR.Visible = False
            Bg.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' "day" keeps only the selected day, "work" drops days 0 and 6, and every other mode shows all
    ''' seven.
    ''' </summary>
    Private Function isValidDay(ByVal day As Single) As Boolean
        Select Case mode
            Case "day"
                Return (selectedDay = day)
            Case "work"
                Return (Not (day = 0 Or day = 6))
            Case "week", "month"
                Return True
            Case Else
                Return True
        End Select

    End Function

    ''' <summary>
    ''' In "work" mode, day 1 goes to slot 0 and day 5 to slot 4. In "day" mode, the single visible
    ''' day always takes slot 0.
    ''' </summary>
    Private Function getDayIndex(ByVal day As Single) As Single
        Select Case mode
            Case "day"
                Return 0
            Case "work"
                Return day - 1
            Case "week", "month"
                Return day
            Case Else
                Return day
        End Select
    End Function

    Private Sub setMode(ByVal newMode As String)

        mode = newMode
        ' The record's allDayHeight field counts event rows. For example, 2 rows × 0.15 = 0.3.
        allDayHeight = Me.Fields.Item("allDayHeight").Value * eventHeight


        ' With defaults this gives 10 × 0.6 + 0.175 + 0.3 = 6.475, which exceeds detailHeight 1.3.
        ' The day is at least tall enough for every hour row.
        dayHeight = Math.Max(detailHeight, totalhours * hourHeight + (headerHeight + allDayHeight))
        ' When detailHeight wins, hour rows stretch to fill the leftover height. The result never
        ' drops below 4 event rows or below the current hourHeight, so hourHeight never shrinks
        ' across records.
        hourHeight = Math.Max(hourHeight, Math.Max(4 * eventHeight, (dayHeight - headerHeight - allDayHeight) / totalhours))

        Select Case mode
            Case "day"
                dayCount = 1
                hourLabels = Fields.Item("hours").Value
            Case "work"
                dayCount = 5
                hourLabels = Fields.Item("hours").Value
            Case "week"
                dayCount = 7
                hourLabels = Fields.Item("hours").Value
            Case "month"
                dayCount = 7
                gutterWidth = 0
                ' Month height comes from the record's event row count plus one extra row. For
                ' example, 5 rows give 0.175 + 6 × 0.15 = 1.075, which is lifted to detailHeight
                ' 1.3.
                dayHeight = Math.Max(detailHeight, headerHeight + (Me.Fields.Item("dayHeight").Value + 1) * eventHeight)
            Case Else
                dayCount = 7
                gutterWidth = 0
                dayHeight = Math.Max(detailHeight, headerHeight + (Me.Fields.Item("dayHeight").Value + 1) * eventHeight)
        End Select

        ' Example: week mode gives (10 - 0.4) / 7 ≈ 1.371; month mode gives 10 / 7 ≈ 1.429.
        dayWidth = (detailWidth - gutterWidth) / dayCount
    End Sub


    ''' <summary>
    ''' Builds one row per array element, keeping order. An Int32 or Int64 element marks an empty
    ''' slot, with blank text and no geometry. Any other element is read by key for its position,
    ''' size, text and colors.
    ''' </summary>
    Private Function getEventDataView(ByRef data As Array) As DataView
        Dim objDT As New DataTable()
        objDT.Columns.Add(New DataColumn("empty", GetType(Boolean)))
        objDT.Columns.Add(New DataColumn("x", GetType(Single)))
        objDT.Columns.Add(New DataColumn("y", GetType(Single)))
        objDT.Columns.Add(New DataColumn("width", GetType(Single)))
        objDT.Columns.Add(New DataColumn("height", GetType(Single)))
        objDT.Columns.Add(New DataColumn("title"))
        objDT.Columns.Add(New DataColumn("detail"))
        objDT.Columns.Add(New DataColumn("textColor"))
        objDT.Columns.Add(New DataColumn("color"))
        objDT.Columns.Add(New DataColumn("color2"))

        Dim objDR As DataRow
        For i As Integer = 0 To data.Length - 1

            objDR = objDT.NewRow
            Select Case data(i).GetType.Name
                Case "Int32", "Int64"
                    objDR("empty") = True
                    objDR("title") = ""
                    objDR("detail") = ""
                Case Else
                    objDR("empty") = False
                    objDR("x") = data(i)("x")
                    objDR("y") = data(i)("y")
                    objDR("width") = data(i)("width")
                    objDR("height") = data(i)("height")
                    objDR("title") = data(i)("title")
                    objDR("detail") = data(i)("detail")
                    objDR("textColor") = data(i)("textColor")
                    objDR("color") = data(i)("color")
                    objDR("color2") = data(i)("color2")


            End Select
            objDT.Rows.Add(objDR)
        Next

        Return objDT.DefaultView
    End Function

    ''' <summary>
    ''' One legend row per calendar, copied from its color and label keys.
    ''' </summary>
    Private Function getCalendarColorDataView() As DataView
        Dim objDT As New DataTable()
        objDT.Columns.Add(New DataColumn("color"))
        objDT.Columns.Add(New DataColumn("label"))

        Dim objDR As DataRow
        For i As Integer = 0 To calendarColors.Length - 1

            objDR = objDT.NewRow
            objDR("color") = calendarColors(i)("color")
            objDR("label") = calendarColors(i)("label")
            objDT.Rows.Add(objDR)
        Next
        Return objDT.DefaultView
    End Function

    ''' <summary>
    ''' Maps TypeColor and TypeName onto the same color and label columns, so both legends can use
    ''' the rptCalendarLegend layout.
    ''' </summary>
    Private Function getColorTypeDataView() As DataView
        Dim objDT As New DataTable()
        objDT.Columns.Add(New DataColumn("color"))
        objDT.Columns.Add(New DataColumn("label"))

        Dim objDR As DataRow
        For i As Integer = 0 To colorTypes.Length - 1

            objDR = objDT.NewRow
            objDR("color") = colorTypes(i)("TypeColor")
            objDR("label") = colorTypes(i)("TypeName")
            objDT.Rows.Add(objDR)
        Next

        Return objDT.DefaultView
    End Function

    ''' <summary>
    ''' One row per hour label. hourLabels is filled by setMode only in day, work and week modes,
    ''' which are the only modes that show the gutter.
    ''' </summary>
    Private Function getHourDataView() As DataView
        Dim objDT As New DataTable()
        objDT.Columns.Add(New DataColumn("label"))

        Dim objDR As DataRow
        For i As Integer = 0 To hourLabels.Length - 1

            objDR = objDT.NewRow
            objDR("label") = hourLabels(i)
            objDT.Rows.Add(objDR)
        Next

        Return objDT.DefaultView
    End Function


End Class
