' Builds an Excel Gantt sheet from an array of task records passed in the report parameters. Start
' and end values in the array are first converted to dates in place. A label column and two
' plan-date columns are written, and a GANTTExcel helper draws the bars to their right. When
' timelines are used, the timeline rows for all listed projects are fetched once and cached per
' project in timelineData, and the output loop reads them back from there. Otherwise each record
' is drawn as its own bar. Headers are created before any detail line, and only records flagged
' for display produce a row.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.ProcessDescription
Imports GALTEVIO.Framework.functionSupport
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports.Drawing


Namespace Reports.StandardReports
Public Class GANTTExcelReport : Inherits GALTEVIO.Reports.Framework.ExcelBuilderBase

   ''' <summary>
   ''' Filled only when usingTimelines is set. Each key is a project key as a string, and each value
   ''' is an array of ASObject tasks for that project, read back by the output loop.
   ''' </summary>
   Dim timelineData As New Hashtable

   Protected Overrides Sub buildSheet()

      reportName = "GANTTExcel"

#Region "Read Parameters"

      ' ---------------------------------------------------------------------------------
      ' Read parameters passed into the report:
      ' ---------------------------------------------------------------------------------

      Dim usingTimelines As Boolean = OverrideBlank(parms("usingTimelines"), False)

      ' ---------------------------------------------------------------------------------
      ' Create the excel builder object and assign a page title (report title)
      ' ---------------------------------------------------------------------------------
      Dim dc As GrapeCity.SpreadBuilder.Cells.DDCell
      ' Column headers sit on row 1, and the data loop starts at row 2 after the increment below.
      Dim rowCursor As Integer = 0
      Dim indentLevel As Short = 0

#End Region

#Region "Setup initial spreadsheet properties"

      ' ---------------------------------------------------------------------------------
      ' Setup initial spreadsheet properties
      ' ---------------------------------------------------------------------------------

      Dim showId As Boolean = OverrideBlank(parms("showID"), False)
      ' Shifts the date columns and the chart one column right when IDs are shown. With showID
      ' true, Plan Start goes in column 2, Plan Complete in column 3, and the chart starts at
      ' column 4.
      Dim idOffset As Byte = IIf(showId, 1, 0)
      Dim data As Array = parms("data")   ' Array of summary records.  Each item in the array is an ASObject.

      ' The parameter is multiplied by 30 to give the number of spaces per outline level. For
      ' example, a width of 2 gives 60 spaces per level.
      Dim indent As Integer = OverrideBlank(parms("indentWidth"), 0R, "", 2) * 30R
      'bug in gantt object created in ~2009 using weird date format. reaload them
      For r As Integer = 0 To data.Length - 1
         ' Converting in place means the later IsDate and CDate checks and the Gantt helper
         ' receive Date values rather than strings.
         If IsDate(data(r)("start")) Then data(r)("start") = CDate(data(r)("start"))
         If IsDate(data(r)("end")) Then data(r)("end") = CDate(data(r)("end"))
      Next
      With xl
         .globalFontSize = 8S
         ' Column 0 holds the indented task label.
         .setColumnWidth(0, 150)
         dc = .addCell(1, 1 + idOffset, "Plan Start")
         dc.FontBold = True
         .setColumnWidth(1, 80)
         dc = .addCell(1, 2 + idOffset, "Plan Complete")
         dc.FontBold = True
         .setColumnWidth(2, 80)
      End With

#End Region

      ' Bars begin at column 3 + idOffset, just after the date columns. The field-name settings
      ' tell the helper which keys of each task object hold start, end, duration, color and
      ' display text.
      Dim g As New GANTTExcel(xl, 0%, 3 + idOffset, CDate(parms("startDate")), CDate(parms("endDate")), CStr(parms("zoomLevel")), 1S) With {
            .startField = "start", .endField = "end", .durationField = "duration", .colorField = "color", .displayNameField = "display"
          }
      g.createHeaders()


      rowCursor += 2  'Add 2 rows for gl coloring and custom tasks

      If usingTimelines Then
         Dim a As ArrayList = New ArrayList
         For i As Integer = 0 To data.Length - 1
            ' Only positive keys go into the comma-separated list, so records without a project
            ' key add nothing to the timeline query.
            Dim pk As Long = OverrideBlank(data(i)("projectKey"), 0L)
            If pk > 0 Then a.Add(OverrideBlank(data(i)("projectKey"), 0L))
         Next
         Dim projKeys As String = Join(a.ToArray(), ",")

         ' --------------------------------------------------
         ' Get Timeline Tasks
         ' --------------------------------------------------
         Dim selectArray As ArrayList = New ArrayList()
         Dim func As New GALTEVIO.Framework.Functions
         ' A single call fetches timelines for every collected key. A Nothing result sends every
         ' project down the fallback path below.
         Dim timelineTable As DataTable = func.getProjectTimelines(projKeys)
         Dim tlView As DataView = Nothing
         If timelineTable IsNot Nothing Then tlView = timelineTable.DefaultView


         For i As Integer = 0 To data.Length - 1
            Dim missing As Boolean = False
            selectArray.Clear()
            Dim proj As ASObject = data(i)
            Dim projKey As Long = OverrideBlank(proj("projectKey"), 0L)

            If tlView Is Nothing Then
               missing = True
            Else
               ' The shared view is re-filtered on each pass, so it only ever shows the current
               ' project's rows.
               tlView.RowFilter = "ProjectKey=" & projKey.ToString
               If tlView.Count = 0 Then missing = True
            End If

            ' With no timeline rows, one summary bar is built from the project's own start and
            ' end. TaskKey is the negated project key, so project 42 gives -42.
            If missing Then
               If proj.Contains("start") And proj.Contains("end") Then
                  Dim tlask As New ASObject
                  tlask("ProjectKey") = projKey
                  tlask("TaskKey") = -projKey
                  tlask("TaskID") = OverrideBlank(proj("projectNumber"))
                  tlask("TaskName") = OverrideBlank(proj("projectName"))
                  tlask("DisplayName") = OverrideBlank(proj("projectName"))
                  tlask("TaskType") = CInt(GeminiTaskType.gtSummaryTask)
                  tlask("start") = proj("start")
                  tlask("end") = proj("end")
                  tlask("duration") = GeminiDurationType.gdtUnknown
                  Try
                     Dim projColor As String = OverrideBlank(proj("color"))
                     If projColor.Length = 0 Then projColor = "#5fa2dd"
                     ' The hex color is parsed as base 16, so the default "#5fa2dd" becomes
                     ' 6267613. Any value that fails to parse falls back to 0.
                     tlask("color") = System.Convert.ToInt32(projColor.Replace("#", ""), 16)
                  Catch ex As Exception
                     tlask("color") = 0
                  End Try
                  selectArray.Add(tlask)
               End If
            Else
               If tlView IsNot Nothing Then
                  For Each row As DataRowView In tlView
                     Dim col As DataColumnCollection = row.Row.Table.Columns
                     Dim tlask As New ASObject
                     For Each column As DataColumn In col
                        ' Timeline columns are renamed to the field names configured on the Gantt
                        ' helper (for example, PlanStart becomes start). All other columns are
                        ' copied under their own names.
                        If column.ColumnName = "PlanStart" Then
                           tlask("start") = row.Item(column.ColumnName)
                        ElseIf column.ColumnName = "PlanComplete" Then
                           tlask("end") = row.Item(column.ColumnName)
                        ElseIf column.ColumnName = "SegmentName" Then
                           tlask("display") = OverrideNull(row("SegmentName"))
                        ElseIf column.ColumnName = "TaskColor" Then
                           tlask("color") = OverrideNull(row("TaskColor"))
                        ElseIf column.ColumnName = "PlanDuration" Then
                           tlask("duration") = OverrideNull(row("PlanDuration"))
                        Else
                           tlask(column.ColumnName) = OverrideNull(row.Item(column.ColumnName))
                        End If
                     Next

                     selectArray.Add(tlask)
                  Next
               End If
            End If
            ' A repeated projectKey replaces the earlier entry. This includes several projects
            ' that default to key 0.
            timelineData(projKey.ToString) = selectArray.ToArray
         Next
      End If


      For r As Integer = 0 To data.Length - 1
         Dim task As ASObject = data(r)

         ' Records without a true display flag are skipped without advancing rowCursor, so no
         ' blank rows appear.
         If OverrideBlank(task.Item("display"), False) Then
            ' Level times indent width gives the leading spaces. For example, level 2 with an
            ' indent of 60 gives 120 spaces.
            Dim indentSpaces As Integer = OverrideBlank(task.Item("level"), 0&) * indent
            Dim label As String = New String(" "c, indentSpaces) & OverrideBlank(task.Item("label"))
            xl.addCell(rowCursor, 0, label, OverrideBlank(task.Item("showSummaryTails"), False))
            If showId Then xl.addCell(rowCursor, 1, task.Item("id"))

            ' Dates are written as text in the short date pattern of the report culture.
            If IsDate(task.Item("start")) Then xl.addCell(rowCursor, 1 + idOffset, CDate(task.Item("start")).ToString("d", ci(culture)), False)
            If IsDate(task.Item("end")) Then xl.addCell(rowCursor, 2 + idOffset, CDate(task.Item("end")).ToString("d", ci(culture)), False)

            If usingTimelines Then
               Dim projKey As String = OverrideBlank(task.Item("projectKey"))
               ' The cached array for this project is looked up by its string key. A key with no
               ' cache entry yields Nothing from the Hashtable.
               g.createDetailLine(rowCursor, timelineData(projKey))
            Else
               ' Without timelines, the record itself is the single bar, read through the field
               ' names set when the helper was created.
               g.createDetailLine(rowCursor, task)
            End If


            rowCursor += 1
         End If
      Next

   End Sub

End Class
End Namespace
