' Builds a multi-page Gantt chart report by splitting the requested date range into pages of fixed
' length and rendering one rptGANTT report per page. run reads the zoom level and dates from parms
' and works out how many intervals of that zoom fit on a page. It fills one data table through
' GANTTCore before the page loop. Each page then gets its own date window, the major and minor
' scale rows that fit that window's bounds, and the shared conditions; it is run, and its pages
' are appended to rpt. Export happens once after the loop, and only if errorsExist is False.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Enums
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
   Public Class GANTT
      Inherits StandardReportBase

      Public Overrides Function run(ByVal request As ASObject) As ASObject

         ' Registers localized text for string keys 35176 and 35177, the same keys embedded in the
         ' two conditions added on the first page.
         Me.loadLanguage("{'S_35177':{'text':'Zoom: ','DE':'Zoom: ','stringKey':35177,'ES':'Zoom: ','FR':'Zoom: '},'S_35176':{'text':'Date Range: ','DE':'Datumsbereich: ','stringKey':35176,'ES':'Intervalo de fechas: ','FR':'Plage de date: '}}")

         ' When initReport fails, the response is returned before any report object is created.
         If Not Me.initReport(request) Then Return Me.response

         rpt = New GrapeCity.ActiveReports.SectionReport()
         reportName = "GANTT"

         Dim dbUser As New DBSession
         dbUser.Load("user", userKey, False)

         Dim i

         Dim intNumberOfPages As Long = 0
         Dim intRecordsTotal As Long = 0
         Dim intRecordsIteration As Long = 0

         Dim strIntervalType As DateInterval
         Dim strZoom As String = u.OverrideBlank(parms("zoomLevel"), "WEEK")
         Dim datStartDate As Date = u.ShortDate(parms("startDate"), "MM/dd/yyyy") 'VIDEO-4123 modifed
         Dim datEndDate As Date = u.ShortDate(parms("endDate"), "MM/dd/yyyy") 'VIDEO-4123 modifed
         Dim datCurrentPageStart As Date
         Dim datCurrentPageEnd As Date
         ' Each scale row is read by its startDate and endDate fields, and both arrays are
         ' filtered again for every page.
         Dim majorScale As Array = parms("majorScale")
         Dim minorScale As Array = parms("minorScale")
         Dim arrMajorData As Array
         Dim arrMinorData As Array
         ' One scratch list serves both filters; it is cleared after each ToArray so the next
         ' filter starts empty.
         Dim arrThisSet As New ArrayList
         Dim intPageCount As Long = 0
         Dim datMajorStart As Date
         Dim datMajorEnd As Date
         Dim datMinorStart As Date
         Dim datMinorEnd As Date

         '===== determine the interval type (actually, display length) of each report page======================================
         Select Case strZoom

            Case "DAY"
               intRecordsTotal = DateDiff(DateInterval.Day, datStartDate, datEndDate)
               intRecordsIteration = 29
               ' Integer totals divide as Double and round up, so a partial last page still
               ' counts: 40 days / 29 = 1.38, giving 2 pages. If start and end fall in the same
               ' interval, the total is 0 and a single page is built.
               intNumberOfPages = Math.Ceiling(intRecordsTotal / intRecordsIteration)
               strIntervalType = DateInterval.Day

            Case "WEEK"
               ' Example: a 40-week range at 15 weeks per page gives Ceiling(2.67) = 3 pages.
               intRecordsTotal = DateDiff(DateInterval.WeekOfYear, datStartDate, datEndDate)
               intRecordsIteration = 15
               intNumberOfPages = Math.Ceiling(intRecordsTotal / intRecordsIteration)
               strIntervalType = DateInterval.WeekOfYear

            Case "MONTH"
               intRecordsTotal = DateDiff(DateInterval.Month, datStartDate, datEndDate)
               intRecordsIteration = 17
               intNumberOfPages = Math.Ceiling(intRecordsTotal / intRecordsIteration)
               strIntervalType = DateInterval.Month

            Case "QUARTER"
               intRecordsTotal = DateDiff(DateInterval.Quarter, datStartDate, datEndDate)
               intRecordsIteration = 12
               intNumberOfPages = Math.Ceiling(intRecordsTotal / intRecordsIteration)
               strIntervalType = DateInterval.Quarter

         End Select
         ' Requiring a positive iteration keeps an unrecognised zoom at zero pages; the page loop
         ' is then skipped and export still runs on the empty rpt.
         If intRecordsTotal = 0 AndAlso intRecordsIteration > 0 Then intNumberOfPages = 1

         ' The table is built and filled once, then handed to every page's report through
         ' setRptProperties.
         GANTTCore.createDataTable(dt)

         'pass all the data to the report
         GANTTCore.fillDataTable(dt, parms("data"), "")

         For iCount = 0 To intNumberOfPages - 1 Step 1
            i = Nothing
            i = New rptGANTT
            intPageCount += 1

            ' Conditions are added on the first page alone, because the same conditions collection
            ' is assigned to every page's report.
            If iCount = 0 Then
               datCurrentPageStart = datStartDate
               If intNumberOfPages = 1 Then
                  datCurrentPageEnd = datEndDate
               Else
                  datCurrentPageEnd = DateAdd(strIntervalType, intRecordsIteration, datCurrentPageStart)
               End If
               addCondition("|35176|Date Range: |" & u.FormatDate(datStartDate, runMgr.culture, 0) & " - " & u.FormatDate(datEndDate, runMgr.culture, 0), 100)
               addCondition("|35177|Zoom: |" & GANTTCore.getZoomText(strZoom), 100)
            Else
               ' Each later page starts at the previous page's end, so a boundary date appears on
               ' both pages. The end is clamped to datEndDate; with 40 weeks, page 3 covers weeks
               ' 30 to 40 rather than 30 to 45.
               datCurrentPageStart = datCurrentPageEnd
               datCurrentPageEnd = DateAdd(strIntervalType, intRecordsIteration, datCurrentPageStart)
               If datCurrentPageEnd > datEndDate Then datCurrentPageEnd = datEndDate
            End If

            ' The major-scale window is widened to whole units of the next larger scale: weeks for
            ' DAY, months for WEEK, quarters for MONTH and half-years for QUARTER.
            Select Case strZoom
               Case "DAY"
                  ' DayOfWeek counts Sunday as 0, so this moves to the Monday of the week:
                  ' Wednesday (3) steps back 2 days, while Sunday steps back 6. The end becomes
                  ' the Monday after the end date's week.
                  datMajorStart = datCurrentPageStart.AddDays(((datCurrentPageStart.DayOfWeek + 6) Mod 7) * -1)
                  ' Example: an end date of Wednesday the 10th has DayOfWeek 3, so AddDays(-2)
                  ' gives Monday the 8th, and the next line moves it to Monday the 15th.
                  datMajorEnd = datCurrentPageEnd.AddDays((datCurrentPageEnd.DayOfWeek - 1) * (-1))
                  datMajorEnd = datMajorEnd.AddDays(6 + 1)

               Case "WEEK"
                  ' Example: a page from 17 Mar to 30 Jun gets a major window from 1 Mar to 1 Jul.
                  datMajorStart = datCurrentPageStart.AddDays(-(datCurrentPageStart.Day - 1))
                  datMajorEnd = datCurrentPageEnd.AddDays(-(datCurrentPageEnd.Day - 1))
                  datMajorEnd = datMajorEnd.AddMonths(1)
               Case "MONTH"
                  ' Example: a page from 5 Feb to 20 May gets a major window from 1 Jan to 1 Jul.
                  datMajorStart = getFirstMonthOfAQuarter(datCurrentPageStart.Month, datCurrentPageStart)
                  datMajorEnd = getFirstMonthOfAQuarter(datCurrentPageEnd.Month, datCurrentPageEnd)
                  datMajorEnd = datMajorEnd.AddMonths(3)
               Case "QUARTER"
                  ' Months before July snap to 1 Jan and the rest snap to 1 Jul. Adding six months
                  ' to the end's half-year start gives 1 Jul, or 1 Jan of the next year.
                  Select Case datCurrentPageStart.Month
                     Case Is < 7
                        datMajorStart = New Date(datCurrentPageStart.Year, 1, 1)
                     Case Else
                        datMajorStart = New Date(datCurrentPageStart.Year, 7, 1)
                  End Select
                  Select Case datCurrentPageEnd.Month
                     Case Is < 7
                        datMajorEnd = New Date(datCurrentPageEnd.Year, 1, 1)
                        datMajorEnd = datMajorEnd.AddMonths(5 + 1)
                     Case Else
                        datMajorEnd = New Date(datCurrentPageEnd.Year, 7, 1)
                        datMajorEnd = datMajorEnd.AddMonths(5 + 1)
                  End Select
            End Select

            ' A row is kept when its start is not before the window start and its end is not after
            ' the window end. A blank endDate falls back to datMajorEnd, so only its start is
            ' tested.
            For I1 As Integer = 0 To majorScale.Length - 1 Step 1
               Dim htRow As Object = majorScale(I1)
               If u.ShortDate(htRow("startDate"), "MM/dd/yyyy") < datMajorStart Then Continue For
               If u.ShortDate(u.OverrideBlank(htRow("endDate"), datMajorEnd, ""), "MM/dd/yyyy") > datMajorEnd Then Continue For

               arrThisSet.Add(htRow)
            Next
            arrMajorData = arrThisSet.ToArray
            arrThisSet.Clear()

            ' The minor window start snaps back to the start of the zoom's own unit (Monday, first
            ' of month, first of quarter), while its end stays at the page end. DAY uses the page
            ' bounds unchanged.
            Select Case strZoom
               Case "DAY"
                  datMinorStart = datCurrentPageStart
                  datMinorEnd = datCurrentPageEnd
               Case "WEEK"
                  datMinorStart = datCurrentPageStart.AddDays(((datCurrentPageStart.DayOfWeek + 6) Mod 7) * -1)
                  datMinorEnd = datCurrentPageEnd
               Case "MONTH"
                  datMinorStart = datCurrentPageStart.AddDays(-(datCurrentPageStart.Day - 1))
                  datMinorEnd = datCurrentPageEnd
               Case "QUARTER"
                  datMinorStart = getFirstMonthOfAQuarter(datCurrentPageStart.Month, datCurrentPageStart)
                  datMinorEnd = datCurrentPageEnd
            End Select
            For I2 As Integer = 0 To minorScale.Length - 1 Step 1
               Dim htRow As Object = minorScale(I2)

               If u.ShortDate(htRow("startDate"), "MM/dd/yyyy") < datMinorStart Then Continue For
               ' Unlike the major filter, no fallback is applied here for a blank endDate.
               If u.ShortDate(htRow("endDate"), "MM/dd/yyyy") > datMinorEnd Then Continue For

               arrThisSet.Add(htRow)
            Next
            arrMinorData = arrThisSet.ToArray
            arrThisSet.Clear()

            ' The page window, the filtered scales and the shared table go to the page report;
            ' indentWidth falls back to 0.1 when blank.
            GANTTCore.setRptProperties(dt, i, datCurrentPageStart, datCurrentPageEnd, arrMajorData, arrMinorData, u.OverrideBlank(parms("indentWidth"), 0.1, "", 2), "WEEK", 1)
            With i
               .conditions = conditions
               .reportTitle = u.OverrideBlank(parms("reportTitle"))
               .labelHeading = u.OverrideBlank(parms("labelHeading"))
               .showID = u.OverrideBlank(parms("showID"), False, "")
               .idHeading = u.OverrideBlank(parms("idHeading"))
               ' These two values carry the page's position in the run, with the total taken from
               ' intNumberOfPages.
               .currentPageCount = intPageCount
               .totalPageCount = intNumberOfPages
               .useExpandPrintWidth = False
               .blockoutDays = parms("blockoutDays")
               ' A blank GLCompanyKey falls back to 0, so the company logo is looked up only for a
               ' positive key.
               If u.OverrideBlank(parms("GLCompanyKey"), 0L, "") > 0 Then
                  .glCompanyLogo = u.OverrideBlank(f.GetGLCompanyRow(parms("GLCompanyKey"))("ReportLogo"))
               End If
            End With
            ' After i is run, its pages are appended to rpt in loop order, so the combined
            ' document runs forward through the date range.
            runOnly(i)

            If Not i Is Nothing Then
               rpt.Document.Pages.AddRange(i.Document.Pages)
            End If
         Next

         If errorsExist = False Then
            exportOnly()
         End If

         Return Me.setResponse()

      End Function

      ''' <summary>
      ''' Returns the first day of the quarter that contains Month, in currentDate's year; every
      ''' caller passes currentDate.Month. A Month outside 1 to 12 matches no case and returns the
      ''' default Date value.
      ''' </summary>
      Function getFirstMonthOfAQuarter(ByVal Month As Integer, ByVal currentDate As Date) As Date
         Dim datMajorDateFirstDayMonth As Date
         Select Case Month
            Case 1
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 1, 1)
            Case 2
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 1, 1)
            Case 3
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 1, 1)
            Case 4
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 4, 1)
            Case 5
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 4, 1)
            Case 6
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 4, 1)
            Case 7
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 7, 1)
            Case 8
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 7, 1)
            Case 9
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 7, 1)
            Case 10
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 10, 1)
            Case 11
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 10, 1)
            Case 12
               datMajorDateFirstDayMonth = New Date(currentDate.Year, 10, 1)
         End Select

         Return datMajorDateFirstDayMonth
      End Function

   End Class

End Namespace
