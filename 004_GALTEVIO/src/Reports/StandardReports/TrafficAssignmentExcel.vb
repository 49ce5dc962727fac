' Builds an Excel export of a traffic assignment listing with a Gantt block beside the data
' columns. runListing reruns the listing as data-only CSV with hidden fields included. It splits
' the CSV into a cleaned header row and per-row cell arrays, and records where the plan start,
' complete and duration fields sit among the hidden fields. buildSheet then reads that state to
' write headers, visible cells and one Gantt detail line per row, so it depends on runListing
' having parsed first.
Imports System.Xml
Imports Microsoft.VisualBasic
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

	Public Class TrafficAssignmentExcel
		Inherits GALTEVIO.Reports.Framework.ExcelBuilderBase

		Private rawData As Array
		Private csv As String
		Private csvRows() As String
		Private headerRow() As String
		Private dataColumnCount As Integer = 0
		Private dataRows As New ArrayList
		Private hiddenFields As String
		Private hiddenFieldList() As String
		Private hiddenFieldLength As Integer
		Private groupCount As Integer
		Private rptFields As XmlNode
		Private options As ASObject
		Private planStartCol As Integer
		Private planCompleteCol As Integer
		Private planDurationCol As Integer

		Public Function runListing(ByVal request As ASObject) As ASObject

			Dim r As ASObject

			If Not initReport(request) Then Return response

			options = parms("options")

			Dim s As New GALTEVIO.Reports.Framework.Services()
			Dim localRequest As New GALTEVIO.Framework.RemoteObjectRequest(request)

			With localRequest
				.addParam("exportType", ReportRunManager.exportType.CSV_DATA_ONLY)
				.addParam("includeHiddenFieldsInCSV", True)
			End With

			r = s.runListing(localRequest)

			If RemoteObjectRequest.responseErrorsExist(r) Then
				appendError(RemoteObjectRequest.getResponseErrorMessage(r))
				Return setResponse()
			End If

			rawData = localRequest.getArrayFromDataTable(r("data")("rawData"))
			rptFields = r("rptFields")
			csv = OverrideBlank(r("dataCSV"))
			' Rows are split on carriage return only; with CRLF line ends each later row starts
			' with a line feed, which the Trim calls below remove.
			csvRows = csv.Split(ControlChars.Cr)
			hiddenFields = OverrideBlank(r("hiddenFields"))
			hiddenFieldList = hiddenFields.Split(",")
			hiddenFieldLength = hiddenFieldList.Length
			Dim status As Integer
			Dim i As Integer
			' Positions are taken within the hidden-field list; buildSheet treats the first
			' hiddenFieldLength cells of each row as the hidden fields, so the same indices
			' address the plan columns in a row. A name not found leaves its index at 0.
			For i = 0 To hiddenFieldLength - 1
				If hiddenFieldList(i) = "PlanStart" Then planStartCol = i
				If hiddenFieldList(i) = "PlanComplete" Then planCompleteCol = i
				If hiddenFieldList(i) = "PlanDuration" Then planDurationCol = i
				If hiddenFieldList(i) = "TaskStatus" Then status = i
			Next
			groupCount = OverrideBlank(r("groupCount"), 0)


			If csvRows.Length > 0 Then
				headerRow = OverrideBlank(csvRows(0)).Trim.Split(",")
				dataColumnCount = headerRow.Length
				For i = 0 To headerRow.Length - 1
					headerRow(i) = OverrideBlank(headerRow(i)).Trim.Replace("""", "")
				Next
				If csvRows.Length > 1 Then
					For i = 1 To csvRows.Length - 1
						' Appending an empty quoted cell gives every row a trailing sentinel that
						' buildSheet skips: "a","b" becomes "a","b","" and splits on "," into "a,
						' b and ", which the quote trimming turns into a, b and an empty string.
						csvRows(i) = OverrideBlank(csvRows(i)) & ","""""
						Dim row() As String = OverrideBlank(csvRows(i)).Trim.Split(New String() {""","""}, StringSplitOptions.None)
						For j As Integer = 0 To row.Length - 1
							Dim cell As String = OverrideBlank(row(j)).Trim
							If j = 0 AndAlso cell.StartsWith(Chr(34)) Then cell = cell.Substring(1)
							If j = row.Length - 1 AndAlso cell.EndsWith(Chr(34)) Then cell = cell.Substring(0, cell.Length - 1)
							row(j) = cell.Replace(Chr(34) & Chr(34), Chr(34))
						Next j
						dataRows.Add(row)
					Next
				End If
				runExcelReport()
			End If

			Return setResponse()

		End Function

		Protected Overrides Sub buildSheet()

			reportName = "TrafficAssignmentExcel"

			Dim cell As GrapeCity.SpreadBuilder.Cells.DDCell

			Dim y As Integer = 0
			Dim c As Short = 0
            ' Maps each field's display heading to its display width; Hashtable.Add throws if two
            ' fields share a heading.
            Dim lookup As New Hashtable
            For Each f As XmlElement In rptFields.SelectNodes("field")
                lookup.Add(XMLGetAttrValue(f, "displayHeading"), XMLGetAttrValue(f, "displayWidth"))
            Next
            xl.globalFontSize = 8
			Dim i As Integer
			For i = 0 To headerRow.Length - 1
				Dim col As String = headerRow(i)
				cell = xl.addCell(1, i, col)
				cell.FontBold = True
				If lookup.Contains(col) Then
					xl.setColumnWidth(i, lookup(col))
				End If
			Next
			' After the header loop i equals headerRow.Length, so with six headings the headers
			' fill columns 0 to 5 and the Gantt block receives 6.
			Dim gc As New GANTTExcel(xl, 0, i, CDate(options("startDate")), CDate(options("endDate")), options("zoomLevel"), 1)
			gc.colorField = "SegmentColor"
			gc.createHeaders()
            ' Headers sit in row 1, so data starts at row 2.
            y += 2
            For i = 0 To dataRows.Count - 1
                Dim row() As String = CType(dataRows(i), String())
                c = 0
                ' Skips the leading hidden-field cells and stops before the trailing sentinel
                ' added in runListing, so visible cells start at column 0.
                For j As Integer = hiddenFieldLength To row.Length - 2
                    xl.addCell(y, c, row(j))
                    c += 1
                Next
                gc.createDetailLine(y, row, planStartCol, planCompleteCol, planDurationCol, 22, 25)
                y += 1
            Next

        End Sub

	End Class

End Namespace
