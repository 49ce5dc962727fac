' Builds an Excel project listing that pairs each listed project with a Gantt timeline drawn to
' the right of its columns. runListing asks the reporting manager for a CSV-only export that
' includes hidden fields, then parses the CSV into a header row and cell arrays. It looks up
' timelines for the listed project keys and stores one timeline array per project in timelineData.
' runExcelReport then leads to buildSheet, which writes the visible columns and draws each row's
' Gantt line from that table, so the fields that runListing fills must be set before buildSheet
' runs.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports XL = GrapeCity.SpreadBuilder

Namespace Reports.StandardReports
    Public Class ProjectListingExcel
        Inherits GALTEVIO.Reports.Framework.ExcelBuilderBase


        ''' <summary>
        ''' Result rows as ASObject records, keyed by field name. Timeline building walks these, not
        ''' the parsed CSV rows.
        ''' </summary>
        Private rawData As Array
        Private csv As String
        ''' <summary>
        ''' CSV text split on carriage returns only. A trailing line feed stays on the next row
        ''' until that row is trimmed.
        ''' </summary>
        Private csvRows() As String


        Dim headerRow() As String
        Private dataColumnCount As Integer = 0

        Dim dataRows As New ArrayList
        Private hiddenFields As String
        ''' <summary>
        ''' Hidden field names in CSV column order. buildSheet treats them as the leading cells of
        ''' every data row.
        ''' </summary>
        Private hiddenFieldList() As String
        Private hiddenFieldLength As Integer
        ''' <summary>
        ''' Lookup of hidden names, set to True, so buildSheet can skip those headings. An empty
        ''' hiddenFields still adds one empty-string key.
        ''' </summary>
        Private objHiddenFields As New ASObject
        Private groupCount As Integer
        ''' <summary>
        ''' Maps a project key string, such as "42", to that project's array of timeline ASObjects.
        ''' </summary>
        Private timelineData As New Hashtable

        Dim rptFields As ASObject
        Dim options As ASObject

        ''' <summary>
        ''' Position of "ProjectKey" among the hidden fields, which is also its cell index in each
        ''' data row. It stays 0 when that name is not listed.
        ''' </summary>
        Private projectKeyColIndex As Integer

        ''' <summary>
        ''' Returns early with the error response when init fails, the listing reports errors or no
        ''' rawData comes back. Otherwise it parses the CSV, builds timelines and runs the Excel
        ''' build.
        ''' </summary>
        Function runListing(ByVal request As ASObject) As ASObject
            If Not initReport(request) Then
                Return response
            End If
            options = CType(parms("options"), ASObject)

            ' Name of the timeline column whose value becomes each segment's DisplayName. When it
            ' is blank, DisplayName is empty.
            Dim labelCol As String = u.OverrideBlank(options("SegmentLabelField"))

            Dim rm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
            Dim rptRequest As New GALTEVIO.Framework.RemoteObjectRequest(request)
            With rptRequest
                ' Only CSV data is requested, and hidden fields are included so ProjectKey is
                ' present in each row even though it is not shown.
                .addParam("ExportType", Framework.ReportRunManager.exportType.CSV_DATA_ONLY)
                .addParam("includeHiddenFieldsInCSV", True)

            End With

            Dim rptResponse As ASObject = rm.runListing(rptRequest)
            If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(rptResponse) Then
                appendError(GALTEVIO.Framework.RemoteObjectRequest.getResponseErrorMessage(rptResponse))
                Return setResponse()
            End If

            If rptResponse("data")("rawData") Is Nothing Then
                appendError("No Data Found")
                Return setResponse()
            End If

            rawData = rptRequest.getArrayFromDataTable(rptResponse("data")("rawData"))
            rptFields = rptResponse("rptFields")
            csv = u.OverrideBlank(rptResponse("dataCSV"))
            csvRows = csv.Split(Chr(13))

            hiddenFields = u.OverrideBlank(rptResponse("hiddenFields"))
            ' Splitting an empty string still gives one empty entry, so hiddenFieldLength is at
            ' least 1.
            hiddenFieldList = hiddenFields.Split(",")
            hiddenFieldLength = hiddenFieldList.Length
            For Each s As String In hiddenFieldList
                objHiddenFields(s) = True
            Next

            groupCount = u.OverrideBlank(rptResponse("groupCount"), 0)

            If csvRows.Length > 0 Then
                ' Header cells are split on plain commas and then stripped of quotes.
                headerRow = u.OverrideBlank(csvRows(0)).Trim.Split(",")
                dataColumnCount = headerRow.Length

                For ix As Integer = 0 To headerRow.Length - 1
                    headerRow(ix) = u.OverrideBlank(headerRow(ix)).Trim.Replace(Chr(34), "")
                Next

                If csvRows.Length > 1 Then
                    For ix As Integer = 1 To csvRows.Length - 1
                        ' Data cells are split on the quote-comma-quote sequence, so commas inside
                        ' quoted values survive. The outer quotes are then removed from the first
                        ' and last cells, and doubled quotes are unescaped. For example,
                        ' "12","Acme, Inc","Say ""hi""" gives 12 / Acme, Inc / Say "hi".
                        Dim thisRow() As String = u.OverrideBlank(csvRows(ix)).Trim.Split(New String() {"""" & "," & """"}, StringSplitOptions.None)
                        For cx As Integer = 0 To thisRow.Length - 1
                            Dim cell As String = u.OverrideBlank(thisRow(cx)).Trim
                            If cx = 0 AndAlso cell.StartsWith(Chr(34)) Then cell = cell.Substring(1)
                            If cx = thisRow.Length - 1 AndAlso cell.EndsWith(Chr(34)) Then cell = cell.Substring(0, cell.Length - 1)
                            thisRow(cx) = cell.Replace(Chr(34) & Chr(34), Chr(34))
                        Next
                        dataRows.Add(thisRow)
                    Next
                End If

                ' The project key's cell position is its index in the hidden field list, because
                ' hidden fields come first in each row.
                For cx As Integer = 0 To hiddenFieldLength - 1
                    If hiddenFieldList(cx) = "ProjectKey" Then
                        projectKeyColIndex = cx
                        Exit For
                    End If
                Next

                Dim keyList As New ArrayList
                ' Only rows that have a positive project key in that cell are collected. The keys
                ' are joined as "42,57" for a single timeline lookup.
                For px As Integer = 0 To dataRows.Count - 1
                    If dataRows(px).Length > projectKeyColIndex Then
                        If u.OverrideBlank(dataRows(px)(projectKeyColIndex), 0) > 0 Then
                            keyList.Add(u.OverrideBlank(dataRows(px)(projectKeyColIndex)))
                        End If
                    End If
                Next

                Dim projectKeys As String = Join(keyList.ToArray, ",")
                Dim timeline As New ArrayList
                Dim fx As New GALTEVIO.Framework.Functions
                Dim dtTimelines As DataTable = fx.getProjectTimelines(projectKeys)
                Dim viewTimelines As DataView = Nothing
                ' With no timeline table, every project falls back to its own start and complete
                ' dates.
                If Not dtTimelines Is Nothing Then viewTimelines = dtTimelines.DefaultView

                For ix As Integer = 0 To rawData.Length - 1
                    Dim useProjectDates As Boolean = False
                    timeline.Clear()
                    Dim thisRecord As ASObject = rawData(ix)
                    Dim projectKey As Long = u.OverrideBlank(thisRecord("ProjectKey"), 0)
                    If viewTimelines Is Nothing Then
                        useProjectDates = True
                    Else
                        ' The shared view is re-filtered for each record, so the rows enumerated
                        ' below belong to this project only.
                        viewTimelines.RowFilter = "ProjectKey=" & projectKey.ToString
                        If viewTimelines.Count = 0 Then useProjectDates = True
                    End If

                    ' Fallback builds one bar from the project's own dates. The bar is added only
                    ' when the record has both StartDate and CompleteDate; otherwise an empty
                    ' timeline is stored.
                    If useProjectDates Then
                        If thisRecord.Contains("StartDate") And thisRecord.Contains("CompleteDate") Then
                            Dim dr As New ASObject
                            dr("ProjectKey") = projectKey
                            ' Negated project key, so project 42 gets TaskKey -42.
                            dr("TaskKey") = projectKey * -1
                            dr("TaskID") = u.OverrideBlank(thisRecord("ProjectNumber"))
                            dr("TaskName") = u.OverrideBlank(thisRecord("ProjectName"))
                            dr("DisplayName") = u.OverrideBlank(thisRecord("DisplayName"))
                            dr("TaskType") = 2
                            dr("PlanStart") = thisRecord("StartDate")
                            dr("PlanComplete") = thisRecord("CompleteDate")
                            dr("PlanDuration") = 2

                            Try
                                Dim c As String = u.OverrideBlank(thisRecord("ProjectColor"))
                                If c.Length = 0 Then c = "#5fa2dd"
                                ' A hex colour is parsed as base 16. For example, the default
                                ' "#5fa2dd" gives 6267613. Text that cannot be parsed sets the
                                ' colour to 0.
                                dr("TaskColor") = Convert.ToInt32(c.Replace("#", ""), 16)
                            Catch ex As Exception
                                dr("TaskColor") = 0
                            End Try

                            timeline.Add(dr)
                        End If
                    Else
                        If Not viewTimelines Is Nothing Then
                            For Each drv As DataRowView In viewTimelines
                                Dim cols As DataColumnCollection = drv.Row.Table.Columns
                                Dim dr As New ASObject
                                For Each col As DataColumn In cols
                                    ' Plan dates are copied as is. Other columns pass through
                                    ' OverrideNull, and the SegmentName column is replaced by
                                    ' DisplayName taken from labelCol.
                                    If col.ColumnName = "PlanStart" Or col.ColumnName = "PlanComplete" Then
                                        dr(col.ColumnName) = drv(col.ColumnName)
                                    ElseIf col.ColumnName = "SegmentName" Then
                                        If labelCol.Length > 0 Then
                                            dr("DisplayName") = u.OverrideNull(drv(labelCol))
                                        Else
                                            dr("DisplayName") = ""
                                        End If
                                    Else
                                        dr(col.ColumnName) = u.OverrideNull(drv(col.ColumnName))
                                    End If
                                Next
                                timeline.Add(dr)
                            Next
                        End If
                    End If

                    ' ToArray stores a copy, so clearing timeline for the next record leaves this
                    ' entry intact. A repeated project key replaces the earlier entry.
                    timelineData(projectKey.ToString) = timeline.ToArray
                Next
                ' This runs the Excel build, which calls buildSheet using the fields filled above.
                runExcelReport()
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' The header goes on row 1, data rows start at row 2, and the legend follows the last data
        ''' row.
        ''' </summary>
        Protected Overrides Sub buildSheet()
            reportName = "ProjectListingExcel"

            Dim newCell As XL.Cells.DDCell

            Dim xRow As Integer = 0
            Dim xCol As Short = 0

            Dim colHeader As String

            ' The first display width seen for each heading wins when headings repeat in
            ' rptFields.
            Dim colWidths As New Hashtable
            Dim flds As Array = rptFields("children")
            For Each f As ASObject In flds
                If Not colWidths.ContainsKey(f("displayHeading")) Then
                    colWidths.Add(f("displayHeading"), f("displayWidth"))
                End If
            Next

            xl.globalFontSize = 8

            For colIndex As Integer = 0 To headerRow.Length - 1
                colHeader = headerRow(colIndex)
                ' Hidden fields get no column. xCol counts only visible columns, so the Gantt area
                ' starts right after them.
                If objHiddenFields(colHeader) Is Nothing Then
                    newCell = xl.addCell(1, xCol, colHeader, False)
                    newCell.FontBold = True
                    If colWidths.Contains(colHeader) Then
                        xl.setColumnWidth(xCol, colWidths(colHeader))
                    End If
                    xCol += 1
                End If
            Next

            ' The chart is placed at column xCol, past the visible columns, using the option dates
            ' and the upper-cased zoom name. The field names below match the keys that runListing
            ' set on each timeline ASObject.
            Dim gantt As New GANTTExcel(xl, 0, xCol, options("StartDate"), options("EndDate"), u.OverrideBlank(options("ZoomLevelName")).ToUpper, 1)
            With gantt
                .startField = "PlanStart"
                .endField = "PlanComplete"
                .durationField = "PlanDuration"
                .colorField = "TaskColor"
                .createHeaders()
            End With

            xRow += 2

            Dim cellValue As String

            For ix As Integer = 0 To dataRows.Count - 1
                Dim thisRow() As String = dataRows(ix)
                xCol = 0
                ' Skips the leading hidden cells so that the values line up with the visible
                ' headers written above.
                For cx As Integer = hiddenFieldLength To thisRow.Length - 1
                    cellValue = thisRow(cx)
                    xl.addCell(xRow, xCol, cellValue, False)
                    xCol += 1
                Next

                If thisRow.Length > projectKeyColIndex Then
                    ' The key text from the CSV must equal projectKey.ToString from rawData, for
                    ' example "42", for the timeline to be found.
                    Dim key As String = u.OverrideBlank(thisRow(projectKeyColIndex))
                    If timelineData.Contains(key) Then
                        gantt.createDetailLine(xRow, timelineData(key))
                    End If
                End If

                xRow += 1

            Next

            If options.Contains("showLegend") Then
                If options("showLegend") = 1 Then  ' 2018-05-29 ticket 1616
                    newCell = xl.addCell(xRow, 0, "Legend", False)
                    newCell.FontBold = True
                End If
            End If
            ' Advances past the legend label row even when no label was written.
            xRow += 1

            If options.Contains("legend") Then
                ' Each legend entry writes its name in column 0 and fills column 1 with the
                ' entry's colour, converted from an integer with 0 as the default.
                Dim l As Array = options("legend")
                If options.Contains("showLegend") Then
                    If options("showLegend") = 1 Then  ' 2018-05-07 ticket 1616
                        For lx As Integer = 0 To l.Length - 1
                            xl.addCell(xRow, 0, u.OverrideBlank(l(lx)("SegmentName")), False)
                            newCell = xl.addCell(xRow, 1, "", False)
                            newCell.FillColor = Framework.ReportDesigner.ReportDesignerUtils.intToColor(u.OverrideBlank(l(lx)("SegmentColor"), 0))
                            xRow += 1
                        Next
                    End If
                End If


            End If
        End Sub

    End Class
End Namespace
