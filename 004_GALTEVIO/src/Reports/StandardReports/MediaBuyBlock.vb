' Builds a media buy block report that pivots a worksheet's insertions into one row per
' publication (and market, if grouped), with up to six monthly or weekly block columns side by
' side. `run` renders the result through `rptMediaPrintBuyBlock`, and `getData(request)` returns
' the pivoted table to the caller with its block keys and headers. Both call `setParms` first,
' then `getData()`. `getData()` queries `spRptMediaBuyBlock` once per block, slots each insertion
' into `pivotData` through `insertIntoPivotTable`, then fills the per-row totals in `setTotals`.
' Fields carry state between these steps, and the shared `d` helper has its parameters cleared
' before every query, so the call order matters.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
	Public Class MediaBuyBlock
		Inherits StandardReportBase

		Private mediaWorksheetKey As Long
		Private rptType As Short
		Private startDate As String
		Private endDate As String
		Private costBase As Byte = 1 ' 1 = Net, 2 = NetNet, 3 = Gross
		Private showInvoices As Boolean
		Private sortByPubName As Boolean ' True to sort by PubName; False to sort by PubID
		Private blockSpan As Byte = 1 ' 1 = Monthly Block; otherwise Weekly Block
		Private pivotData As DataTable				' Pivot table-formed data
		Private totalRecords As Integer				' Total number of records in Buys dataview
		Private groupByMarket As Boolean			' Flag to indicate whether insertions should be grouped by their associated media markets
		Private reportStartDate As DateTime			' Reporting start date
		Private reportEndDate As DateTime			' Reporting end date
		''' <summary>
		''' Keyed by block index starting at 1. Values are each block's start date: "M/1/yyyy"
		''' strings for monthly blocks, and a Date followed by date strings for weekly blocks.
		''' </summary>
		Private blocks As New Hashtable()			' Collection of Date ranges that correspond to each index (column) for the pivot table
		''' <summary>
		''' Column captions keyed like `blocks`, such as "Mar-2024" for monthly blocks or a
		''' culture-formatted start date for weekly blocks.
		''' </summary>
		Private columnHeaders As New Hashtable()		' Collection of MonthYear ranges that correspond to each index (column) for the pivot table
		''' <summary>
		''' Default labels, kept whenever `getMediaPrintStrings` finds no company-specific string.
		''' </summary>
		Private mediaPrint1 As String = "Order Close"
		Private mediaPrint2 As String = "Material Close"
		''' <summary>
		''' The length cap is applied only in `run`; `getData(request)` returns the labels uncut.
		''' </summary>
		Private mediaPrintMaxLen As Integer = 18

		Public Overrides Function run(ByVal request As ASObject) As ASObject
			' If report initialisation fails, the prepared response is returned at once and
			' nothing is queried.
			If initReport(request, False) = False Then Return response
			reportName = "MediaPrintBuyBlock"
			rpt = New rptMediaPrintBuyBlock
			rpt.culture = culture
			' Parameters must be loaded before `getData()`, which reads every one of these fields.
			setParms()
			dv = getData()
			' Runs after `getData()` because it clears and reuses the parameters of `d`.
			getMediaPrintStrings()
			If errorsExist = False Then
				' A `rptType` of 1 matches the "Status = 4" filter applied in `getData()`; any
				' other value uses the broader filter.
				If rptType = 1 Then
					rpt.ReportType = "Scheduled"
				Else
					rpt.ReportType = "Estimated"
				End If
				rpt.CostBase = costBase
				rpt.ShowInvoices = showInvoices
				rpt.GroupByMarket = groupByMarket
				rpt.BlockSpan = blockSpan
				rpt.DataSource = dv
				rpt.ReportStartDate = reportStartDate
				rpt.ReportEndDate = reportEndDate
				rpt.ReportColumns = blocks
				' A 20-character label is cut to its first 18 characters, and `RTrim` then drops
				' any trailing spaces the cut leaves exposed.
				If mediaPrint1.Length > mediaPrintMaxLen Then
					mediaPrint1 = mediaPrint1.Substring(0, mediaPrintMaxLen)
				End If
				mediaPrint1 = RTrim(mediaPrint1)
				rpt.MediaPrint1 = mediaPrint1

				If mediaPrint2.Length > mediaPrintMaxLen Then
					mediaPrint2 = mediaPrint2.Substring(0, mediaPrintMaxLen)
				End If
				mediaPrint2 = RTrim(mediaPrint2)
				rpt.MediaPrint2 = mediaPrint2
				runReport()
			End If
			Return setResponse()
		End Function

		''' <summary>
		''' Same data path as `run`, but instead of rendering, it adds the pivot view as "table"
		''' together with the block keys, headers and labels.
		''' </summary>
		Public Function getData(ByVal request As ASObject) As ASObject
			If initReport(request, False) = False Then Return response
			setParms()
			dv = getData()
			' `dv` stays Nothing when an exception occurs before the first query returns, so no
			' table is added in that case.
			If dv IsNot Nothing Then addTable(dv.ToTable, "table", "")
			data("blocks") = blocks
			data("columnHeaders") = columnHeaders
			getMediaPrintStrings()
			data("MediaPrint1") = mediaPrint1
			data("MediaPrint2") = mediaPrint2
			Return setResponse()
		End Function

		''' <summary>
		''' Queries one block at a time, fills `pivotData`, and returns its sorted view. As side
		''' effects it sets `reportStartDate`, `reportEndDate`, `blocks` and `columnHeaders`, and it
		''' overwrites `startDate` and `endDate`. Callers check `errorsExist` instead of relying on
		''' the return value.
		''' </summary>
		Private Function getData() As DataView
			Dim BuysTable As DataView = Nothing
			Dim currentEndDate As DateTime
			Dim BlockIndex As Byte = 1
			Dim worksheetStartDate As DateTime
			Dim worksheetEndDate As DateTime
			Dim tempDate As DateTime
			Try
				' The first query uses the caller's raw start and end dates, which may be empty.
				' Its rows become block 1, and it also returns the worksheet's date range.
				d.RemoveParameters(False)
				d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey, 0, 0)
				d.AddParameter("@StartDate", u.DBValue(startDate), 0, 0)
				d.AddParameter("@EndDate", u.DBValue(endDate), 0, 0)
				d.AddParameter("@CostBase", costBase, 0, 0)
				d.AddParameter("@BlockSpan", blockSpan, 0, 0)
				' These output parameters come back holding the worksheet's own start and end
				' dates, which are used below to clamp the report range.
				d.AddParameter("@WorksheetStartDate", SqlDbType.DateTime, ParameterDirection.InputOutput, 16, DBNull.Value)
				d.AddParameter("@WorksheetEndDate", SqlDbType.DateTime, ParameterDirection.InputOutput, 16, DBNull.Value)
				BuysTable = d.ExecuteDataView("spRptMediaBuyBlock")
				If rptType = 1 Then ' Scheduled
					BuysTable.RowFilter = "Status = 4"
				Else ' Estimated
					BuysTable.RowFilter = "Status <> 3" ' All, except void insertions
				End If
				' Output values can only be read after the stored procedure has executed.
				worksheetStartDate = d.GetParameterValue("@WorksheetStartDate")
				worksheetEndDate = d.GetParameterValue("@WorksheetEndDate")
				' An empty start date falls back to the worksheet start, and an earlier start is
				' raised to it, so the report never begins before the worksheet.
				If startDate.Length = 0 Then startDate = worksheetStartDate
				If CDate(startDate) < worksheetStartDate Then startDate = worksheetStartDate
				reportStartDate = startDate

				' Since the main sproc will return all available dates after BeginDate, we need to make sure
				' that EndDate returns the actual last date. Monthly blocks cover six months; otherwise
				' add 41 days to startDate to return six weeks worth of data.
				If blockSpan = 1 Then
					' Example: a start of 3/15 gives 9/15, then 9/1, then 8/31, so the monthly
					' range covers March through August.
					tempDate = reportStartDate.AddMonths(6)
					tempDate = CDate(tempDate.Month & "/1/" & tempDate.Year)
					currentEndDate = tempDate.AddDays(-1)
				Else
					' Six 7-day blocks span 42 days, so the last day is the start plus 41.
					' Example: 3/4 gives 4/14.
					currentEndDate = reportStartDate.AddDays(41)
				End If


				' The computed end may not run past the worksheet end.
				If currentEndDate > worksheetEndDate Then currentEndDate = worksheetEndDate
				If endDate.Length = 0 Then
					' The stored procedure will automatically calculate end date as six weeks from the beginning
					' Meaning, if there are 85 possible days from start to end, only the first 41 days will be available
					' So, we need to override endDate to a more accurate date
					reportEndDate = currentEndDate
				Else
					reportEndDate = endDate
				End If
				' A user-supplied end date later than the six-block limit is cut back to that
				' limit.
				If reportEndDate > currentEndDate Then
					reportEndDate = currentEndDate
				End If

				' Initialize Blocks and ColumnHeaders collection
				If blockSpan = 1 Then
					' Block 1 is keyed to the first of the start month, even when the start date
					' falls mid-month.
					blocks.Add(BlockIndex, CDate(startDate).Month.ToString & "/1/" & CDate(startDate).Year.ToString)
					columnHeaders.Add(BlockIndex, GetMonthAbv(CDate(blocks(BlockIndex)).Month) & "-" & CDate(blocks(BlockIndex)).Year.ToString)
					' From here on, `startDate` and `endDate` describe the next block to fetch,
					' not the block whose data is already in `BuysTable`.
					startDate = CStr(CDate(startDate).AddMonths(1).Month) & "/1/" & CStr(CDate(startDate).AddMonths(1).Year)
					endDate = CDate(CDate(startDate).AddMonths(1).Month & "/1/" & CDate(startDate).AddMonths(1).Year).AddDays(-1)
				Else
					' Weekly block 1 begins on the start date itself. Each later block begins 7
					' days after the previous one and ends 6 days after its own start.
					blocks.Add(BlockIndex, CDate(u.FormatDate(startDate, culture, 0)))
					columnHeaders.Add(BlockIndex, u.FormatDate(startDate, culture, 0))
					startDate = CDate(startDate).AddDays(7).ToString
					endDate = CDate(startDate).AddDays(6).ToString
				End If

				' Rebuilds `pivotData` empty before any block is inserted.
				setupPivotTable()
				' Each pass inserts the rows already fetched for `BlockIndex`, then fetches the
				' following block. The loop stops once the index passes 6 or the next block would
				' end after `reportEndDate`.
				Do Until BlockIndex > 6
					' Block data is inserted only when `d` reports that the last query returned
					' rows.
					If d.Populated Then insertIntoPivotTable(BuysTable, BlockIndex)
					' Monthly example with a report end of 6/10: the June block would end 6/30,
					' which is in the same month, so it is shortened to 6/10 and fetched. The July
					' block then ends 7/31 in a different month, so the loop exits. A weekly block
					' that would overrun always exits.
					If CDate(endDate) > reportEndDate Then
						If CDate(endDate).Month = reportEndDate.Month And blockSpan = 1 Then
							endDate = reportEndDate.ToString
						Else
							Exit Do
						End If
					End If
					' Same query as the first one, now bounded by the next block's dates, with the
					' same status filter reapplied.
					d.RemoveParameters(False)
					d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey, 0, 0)
					d.AddParameter("@StartDate", u.DBValue(startDate), 0, 0)
					d.AddParameter("@EndDate", u.DBValue(endDate), 0, 0)
					d.AddParameter("@CostBase", costBase, 0, 0)
					d.AddParameter("@BlockSpan", blockSpan, 0, 0)
					d.AddParameter("@WorksheetStartDate", SqlDbType.DateTime, ParameterDirection.InputOutput, 16, DBNull.Value)
					d.AddParameter("@WorksheetEndDate", SqlDbType.DateTime, ParameterDirection.InputOutput, 16, DBNull.Value)
					BuysTable = d.ExecuteDataView("spRptMediaBuyBlock")
					If rptType = 1 Then ' Scheduled
						BuysTable.RowFilter = "Status = 4"
					Else ' Estimated
						BuysTable.RowFilter = "Status <> 3" ' All, except void insertions
					End If
					' The index advances only after the fetch, so the next pass inserts these rows
					' under the block whose key and header are recorded just below.
					BlockIndex += 1
					If blockSpan = 1 Then
						blocks.Add(BlockIndex, CDate(startDate).Month.ToString & "/1/" & CDate(startDate).Year.ToString)
						columnHeaders.Add(BlockIndex, GetMonthAbv(CDate(blocks(BlockIndex)).Month) & "-" & CDate(blocks(BlockIndex)).Year.ToString)
						startDate = CStr(CDate(startDate).AddMonths(1).Month) & "/1/" & CStr(CDate(startDate).AddMonths(1).Year)
						endDate = CDate(CDate(startDate).AddMonths(1).Month & "/1/" & CDate(startDate).AddMonths(1).Year).AddDays(-1)
					Else
						blocks.Add(BlockIndex, startDate)
						columnHeaders.Add(BlockIndex, u.FormatDate(startDate, culture, 0))
						startDate = CDate(startDate).AddDays(7).ToString
						endDate = CDate(startDate).AddDays(6).ToString
					End If
				Loop
				' Totals are computed once, after every block has been placed.
				setTotals()
				If errorsExist = False Then
					' An empty pivot is reported as an error; `run` then skips rendering because
					' `errorsExist` is set.
					If pivotData.Rows.Count = 0 Then
						appendError("No data found", "row", "", "")
					Else
						' The returned view is the pivot, not the raw rows from the stored
						' procedure.
						BuysTable = pivotData.DefaultView
						If sortByPubName = True Then
							BuysTable.Sort = "PublicationName"
						Else
							BuysTable.Sort = "PublicationID"
						End If
					End If
				End If
			Catch ex As Exception
				' Any failure becomes a response error. `BuysTable` keeps whatever it last held.
				appendError(ex.Message, "row", "", "")
			End Try
			Return BuysTable
		End Function

		''' <summary>
		''' Defaults when a parameter is blank: worksheet key 0, Scheduled report, empty dates, Net
		''' cost base, invoices shown, no market grouping, sort by publication ID, and monthly
		''' blocks. These overwrite the field initialisers.
		''' </summary>
		Private Sub setParms()
			mediaWorksheetKey = u.OverrideBlank(parms("MediaWorksheetKey"), 0, "")
			rptType = u.OverrideBlank(parms("RptType"), 1, "")
			startDate = u.OverrideBlank(parms("StartDate"), "")
			endDate = u.OverrideBlank(parms("EndDate"), "")
			costBase = u.OverrideBlank(parms("CostBase"), 1, "")
			showInvoices = CBool(u.OverrideBlank(parms("ShowInvoices"), 1, ""))
			groupByMarket = CBool(u.OverrideBlank(parms("GroupByMarket"), 0, ""))
			sortByPubName = CBool(u.OverrideBlank(parms("SortByPubName"), 0, ""))
			blockSpan = u.OverrideBlank(parms("BlockSpan"), 1, "")
		End Sub

		''' <summary>
		''' Returns a single worksheet record by its key. It uses `initRequest` instead of
		''' `initReport`, so no report parameters are loaded.
		''' </summary>
		Public Function getWorksheet(ByVal request As ASObject) As ASObject
			Dim worksheetKey As Long
			If initRequest(request, True, False) = False Then Return response
			worksheetKey = u.OverrideBlank(parms("MediaWorksheetKey"), 0, "")
			Try
				d.RemoveParameters(False)
				d.AddParameter("@MediaWorksheetKey", worksheetKey, 0, 0)
				addTable(d.ExecuteDataTable("sptMediaWorksheetGet"), "table", "")
			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try
			Return setResponse()
		End Function

		' Initialize table that consumes pivot data
		Private Sub setupPivotTable()
			' One row per publication slot. Block-specific values live in columns suffixed 1 to 6,
			' matching `BlockIndex`.
			pivotData = New DataTable
			pivotData.Columns.Add("ClientName", Type.GetType("System.String"))
			pivotData.Columns.Add("ProductName", Type.GetType("System.String"))
			pivotData.Columns.Add("Campaign", Type.GetType("System.String"))
			pivotData.Columns.Add("Project", Type.GetType("System.String"))
			pivotData.Columns.Add("Worksheet", Type.GetType("System.String"))
			pivotData.Columns.Add("Revision", Type.GetType("System.String"))
			pivotData.Columns.Add("WorksheetStartDate", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("WorksheetEndDate", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("ProjectStartDate", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("ProjectEndDate", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("CompanyMediaKey", Type.GetType("System.Int64"))
			pivotData.Columns.Add("Publication", Type.GetType("System.String"))
			pivotData.Columns.Add("PublicationID", Type.GetType("System.String"))
			pivotData.Columns.Add("PublicationName", Type.GetType("System.String"))
			pivotData.Columns.Add("Circulation", Type.GetType("System.Int32"))
			pivotData.Columns.Add("PublicationFrequency", Type.GetType("System.String"))
			pivotData.Columns.Add("MediaMarketKey", Type.GetType("System.Int64"))
			pivotData.Columns.Add("Taxes", Type.GetType("System.String"))
			' Flags set to 1 or 0 by `setTotals`, depending on whether the matching Space column
			' holds a value.
			pivotData.Columns.Add("Ins1", Type.GetType("System.Byte"))
			pivotData.Columns.Add("Ins2", Type.GetType("System.Byte"))
			pivotData.Columns.Add("Ins3", Type.GetType("System.Byte"))
			pivotData.Columns.Add("Ins4", Type.GetType("System.Byte"))
			pivotData.Columns.Add("Ins5", Type.GetType("System.Byte"))
			pivotData.Columns.Add("Ins6", Type.GetType("System.Byte"))
			pivotData.Columns.Add("Market", Type.GetType("System.String"))
			' Each group of suffixed columns receives the unsuffixed column of the same name from
			' the query rows, via `setData`.
			pivotData.Columns.Add("IssueDate1", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("IssueDate2", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("IssueDate3", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("IssueDate4", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("IssueDate5", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("IssueDate6", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("Space1", Type.GetType("System.String"))
			pivotData.Columns.Add("Space2", Type.GetType("System.String"))
			pivotData.Columns.Add("Space3", Type.GetType("System.String"))
			pivotData.Columns.Add("Space4", Type.GetType("System.String"))
			pivotData.Columns.Add("Space5", Type.GetType("System.String"))
			pivotData.Columns.Add("Space6", Type.GetType("System.String"))
			pivotData.Columns.Add("Position1", Type.GetType("System.String"))
			pivotData.Columns.Add("Position2", Type.GetType("System.String"))
			pivotData.Columns.Add("Position3", Type.GetType("System.String"))
			pivotData.Columns.Add("Position4", Type.GetType("System.String"))
			pivotData.Columns.Add("Position5", Type.GetType("System.String"))
			pivotData.Columns.Add("Position6", Type.GetType("System.String"))
			pivotData.Columns.Add("Premiums1", Type.GetType("System.String"))
			pivotData.Columns.Add("Premiums2", Type.GetType("System.String"))
			pivotData.Columns.Add("Premiums3", Type.GetType("System.String"))
			pivotData.Columns.Add("Premiums4", Type.GetType("System.String"))
			pivotData.Columns.Add("Premiums5", Type.GetType("System.String"))
			pivotData.Columns.Add("Premiums6", Type.GetType("System.String"))
			pivotData.Columns.Add("AdCaption1", Type.GetType("System.String"))
			pivotData.Columns.Add("AdCaption2", Type.GetType("System.String"))
			pivotData.Columns.Add("AdCaption3", Type.GetType("System.String"))
			pivotData.Columns.Add("AdCaption4", Type.GetType("System.String"))
			pivotData.Columns.Add("AdCaption5", Type.GetType("System.String"))
			pivotData.Columns.Add("AdCaption6", Type.GetType("System.String"))
			pivotData.Columns.Add("Cost1", Type.GetType("System.Double"))
			pivotData.Columns.Add("Cost2", Type.GetType("System.Double"))
			pivotData.Columns.Add("Cost3", Type.GetType("System.Double"))
			pivotData.Columns.Add("Cost4", Type.GetType("System.Double"))
			pivotData.Columns.Add("Cost5", Type.GetType("System.Double"))
			pivotData.Columns.Add("Cost6", Type.GetType("System.Double"))
			pivotData.Columns.Add("Tax1", Type.GetType("System.Double"))
			pivotData.Columns.Add("Tax2", Type.GetType("System.Double"))
			pivotData.Columns.Add("Tax3", Type.GetType("System.Double"))
			pivotData.Columns.Add("Tax4", Type.GetType("System.Double"))
			pivotData.Columns.Add("Tax5", Type.GetType("System.Double"))
			pivotData.Columns.Add("Tax6", Type.GetType("System.Double"))
			pivotData.Columns.Add("CostAndTax1", Type.GetType("System.Double"))
			pivotData.Columns.Add("CostAndTax2", Type.GetType("System.Double"))
			pivotData.Columns.Add("CostAndTax3", Type.GetType("System.Double"))
			pivotData.Columns.Add("CostAndTax4", Type.GetType("System.Double"))
			pivotData.Columns.Add("CostAndTax5", Type.GetType("System.Double"))
			pivotData.Columns.Add("CostAndTax6", Type.GetType("System.Double"))
			' Because the source columns are named "UserDate1_" and "UserDate2_", the suffix
			' yields names such as "UserDate1_3".
			pivotData.Columns.Add("UserDate1_1", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate1_2", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate1_3", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate1_4", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate1_5", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate1_6", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate2_1", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate2_2", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate2_3", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate2_4", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate2_5", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("UserDate2_6", Type.GetType("System.DateTime"))
			pivotData.Columns.Add("ClientInvoices1", Type.GetType("System.String"))
			pivotData.Columns.Add("ClientInvoices2", Type.GetType("System.String"))
			pivotData.Columns.Add("ClientInvoices3", Type.GetType("System.String"))
			pivotData.Columns.Add("ClientInvoices4", Type.GetType("System.String"))
			pivotData.Columns.Add("ClientInvoices5", Type.GetType("System.String"))
			pivotData.Columns.Add("ClientInvoices6", Type.GetType("System.String"))
			pivotData.Columns.Add("VendorInvoices1", Type.GetType("System.String"))
			pivotData.Columns.Add("VendorInvoices2", Type.GetType("System.String"))
			pivotData.Columns.Add("VendorInvoices3", Type.GetType("System.String"))
			pivotData.Columns.Add("VendorInvoices4", Type.GetType("System.String"))
			pivotData.Columns.Add("VendorInvoices5", Type.GetType("System.String"))
			pivotData.Columns.Add("VendorInvoices6", Type.GetType("System.String"))
			' Row totals across all six blocks, zeroed on insert and recomputed in `setTotals`.
			pivotData.Columns.Add("InsTotal", Type.GetType("System.Byte"))
			pivotData.Columns.Add("CostTotal", Type.GetType("System.Double"))
			pivotData.Columns.Add("TaxTotal", Type.GetType("System.Double"))
			pivotData.Columns.Add("CostAndTaxTotal", Type.GetType("System.Double"))
		End Sub

		' Insert the Buys data into the pivot table
		Private Sub insertIntoPivotTable(Buys As DataView, BlockIndex As Byte)
			Dim PivotRow As DataRow
			Dim PivotRowFound As Boolean
			' Each query row is placed in the first existing pivot row that can take it; otherwise
			' a new row is created.
			For Each BuyRow As DataRowView In Buys
				PivotRowFound = False
				For Each PivotRow In pivotData.Rows
					' A row matches when it has the same `CompanyMediaKey`, the same market when
					' grouping is on (blank keys compare as 0), and an empty Space slot for this
					' block. Example: two insertions for one publication in block 2 fill two
					' separate rows, because the first one occupies Space2.
					If BuyRow("CompanyMediaKey") = PivotRow("CompanyMediaKey") _
						  And (Not groupByMarket Or (groupByMarket And u.OverrideBlank(BuyRow("MediaMarketKey"), 0, "") = u.OverrideBlank(PivotRow("MediaMarketKey"), 0, ""))) _
						  And u.OverrideBlank(PivotRow("Space" & BlockIndex.ToString)).Length = 0 Then
						PivotRowFound = True
						appendPivotRow(BuyRow, PivotRow, BlockIndex)
						Exit For
					End If
				Next
				' A new row takes its descriptive columns from this insertion, then its block
				' columns.
				If Not PivotRowFound Then
					PivotRow = pivotData.NewRow
					insertPivotRow(BuyRow, PivotRow)
					appendPivotRow(BuyRow, PivotRow, BlockIndex)
				End If
			Next
		End Sub

		' Adds a new pivot data table row initialized from a Buys record
		Private Sub insertPivotRow(BuyRow As DataRowView, ByRef PivotRow As DataRow)
			' Copies only the columns that are the same for every block. `BlockIndex` 0 means no
			' suffix is appended.
			setData(BuyRow, PivotRow, "ClientName", 0)
			setData(BuyRow, PivotRow, "ProductName", 0)
			setData(BuyRow, PivotRow, "Campaign", 0)
			setData(BuyRow, PivotRow, "Project", 0)
			setData(BuyRow, PivotRow, "Worksheet", 0)
			setData(BuyRow, PivotRow, "Revision", 0)
			setData(BuyRow, PivotRow, "WorksheetStartDate", 0)
			setData(BuyRow, PivotRow, "WorksheetEndDate", 0)
			setData(BuyRow, PivotRow, "ProjectStartDate", 0)
			setData(BuyRow, PivotRow, "ProjectEndDate", 0)
			setData(BuyRow, PivotRow, "CompanyMediaKey", 0)
			setData(BuyRow, PivotRow, "Publication", 0)
			setData(BuyRow, PivotRow, "PublicationID", 0)
			setData(BuyRow, PivotRow, "PublicationName", 0)
			setData(BuyRow, PivotRow, "Circulation", 0)
			setData(BuyRow, PivotRow, "PublicationFrequency", 0)
			setData(BuyRow, PivotRow, "MediaMarketKey", 0)
			setData(BuyRow, PivotRow, "Market", 0)
			setData(BuyRow, PivotRow, "Taxes", 0)
			' Totals start at zero so that the new row is complete before `setTotals` overwrites
			' them.
			PivotRow("InsTotal") = 0
			PivotRow("CostTotal") = 0
			PivotRow("TaxTotal") = 0
			PivotRow("CostAndTaxTotal") = 0
			' The row is added to the table before its block columns are filled. `appendPivotRow`
			' then writes into the same row object.
			pivotData.Rows.Add(PivotRow)
		End Sub

		' Appends a Buys table row's data to the block columns of a pivot table row
		Private Sub appendPivotRow(BuyRow As DataRowView, ByRef PivotRow As DataRow, BlockIndex As Byte)
			' Fills every block-suffixed column for one block index from the single insertion row.
			setData(BuyRow, PivotRow, "IssueDate", BlockIndex)
			setData(BuyRow, PivotRow, "Space", BlockIndex)
			setData(BuyRow, PivotRow, "Position", BlockIndex)
			setData(BuyRow, PivotRow, "Premiums", BlockIndex)
			setData(BuyRow, PivotRow, "AdCaption", BlockIndex)
			setData(BuyRow, PivotRow, "Cost", BlockIndex)
			setData(BuyRow, PivotRow, "Tax", BlockIndex)
			setData(BuyRow, PivotRow, "CostAndTax", BlockIndex)
			setData(BuyRow, PivotRow, "UserDate1_", BlockIndex)
			setData(BuyRow, PivotRow, "UserDate2_", BlockIndex)
			setData(BuyRow, PivotRow, "ClientInvoices", BlockIndex)
			setData(BuyRow, PivotRow, "VendorInvoices", BlockIndex)
		End Sub

		' Sets a single column in the pivot table
		Private Sub setData(BuyRow As DataRowView, ByRef PivotRow As DataRow, ColumnName As String, Optional BlockIndex As Byte = 0)
			Dim BlockIndexString As String = ""
			If BlockIndex > 0 Then BlockIndexString = BlockIndex.ToString
			' The target column is the name plus the index, while the source is the bare name. For
			' example, "Cost" with block 4 writes `Cost4` from the row's `Cost`.
			PivotRow(ColumnName & BlockIndexString) = BuyRow(ColumnName)
		End Sub

		' Calculate totals per Buys row, i.e. column cost/tax data, number of insertions
		Private Sub setTotals()
			' Locals are reassigned for every row, so no sum carries over from one row to the
			' next.
			Dim InsTotal As Byte = 0
			Dim CostTotal As Double = 0
			Dim TaxTotal As Double = 0
			Dim CostAndTaxTotal As Double = 0

			For Each PivotRow As DataRow In pivotData.Rows

				' A block counts as an insertion whenever its Space text is non-blank, whether or
				' not it has a cost.
				PivotRow("Ins1") = IIf(u.OverrideBlank(PivotRow("Space1")).Length > 0, 1, 0)
				PivotRow("Ins2") = IIf(u.OverrideBlank(PivotRow("Space2")).Length > 0, 1, 0)
				PivotRow("Ins3") = IIf(u.OverrideBlank(PivotRow("Space3")).Length > 0, 1, 0)
				PivotRow("Ins4") = IIf(u.OverrideBlank(PivotRow("Space4")).Length > 0, 1, 0)
				PivotRow("Ins5") = IIf(u.OverrideBlank(PivotRow("Space5")).Length > 0, 1, 0)
				PivotRow("Ins6") = IIf(u.OverrideBlank(PivotRow("Space6")).Length > 0, 1, 0)

				' Equals the sum of the six flags above. Example: Space1 and Space3 filled gives
				' 2.
				InsTotal = IIf(u.OverrideBlank(PivotRow("Space1")).Length > 0, 1, 0) _
						 + IIf(u.OverrideBlank(PivotRow("Space2")).Length > 0, 1, 0) _
						 + IIf(u.OverrideBlank(PivotRow("Space3")).Length > 0, 1, 0) _
						 + IIf(u.OverrideBlank(PivotRow("Space4")).Length > 0, 1, 0) _
						 + IIf(u.OverrideBlank(PivotRow("Space5")).Length > 0, 1, 0) _
						 + IIf(u.OverrideBlank(PivotRow("Space6")).Length > 0, 1, 0)

				' Blank or null costs count as 0, so a row filled in only some blocks still sums
				' cleanly.
				CostTotal = u.OverrideBlank(PivotRow("Cost1"), 0.0, "", 2) _
						  + u.OverrideBlank(PivotRow("Cost2"), 0.0, "", 2) _
						  + u.OverrideBlank(PivotRow("Cost3"), 0.0, "", 2) _
						  + u.OverrideBlank(PivotRow("Cost4"), 0.0, "", 2) _
						  + u.OverrideBlank(PivotRow("Cost5"), 0.0, "", 2) _
						  + u.OverrideBlank(PivotRow("Cost6"), 0.0, "", 2)


				TaxTotal = u.OverrideBlank(PivotRow("Tax1"), 0.0, "", 2) _
						 + u.OverrideBlank(PivotRow("Tax2"), 0.0, "", 2) _
						 + u.OverrideBlank(PivotRow("Tax3"), 0.0, "", 2) _
						 + u.OverrideBlank(PivotRow("Tax4"), 0.0, "", 2) _
						 + u.OverrideBlank(PivotRow("Tax5"), 0.0, "", 2) _
						 + u.OverrideBlank(PivotRow("Tax6"), 0.0, "", 2)


				CostAndTaxTotal = u.OverrideBlank(PivotRow("CostAndTax1"), 0.0, "", 2) _
								+ u.OverrideBlank(PivotRow("CostAndTax2"), 0.0, "", 2) _
								+ u.OverrideBlank(PivotRow("CostAndTax3"), 0.0, "", 2) _
								+ u.OverrideBlank(PivotRow("CostAndTax4"), 0.0, "", 2) _
								+ u.OverrideBlank(PivotRow("CostAndTax5"), 0.0, "", 2) _
								+ u.OverrideBlank(PivotRow("CostAndTax6"), 0.0, "", 2)

				' Written back only after all three sums are complete.
				PivotRow("InsTotal") = InsTotal
				PivotRow("CostTotal") = CostTotal
				PivotRow("TaxTotal") = TaxTotal
				PivotRow("CostAndTaxTotal") = CostAndTaxTotal
			Next
		End Sub

		''' <summary>
		''' Returns an English three-letter month name for 1 to 12, independent of the report
		''' culture. Any other value yields an empty string.
		''' </summary>
		Private Function GetMonthAbv(MonthIndex As Short) As String
			Dim MonthString As String = ""
			Select Case MonthIndex
				Case 1
					MonthString = "Jan"
				Case 2
					MonthString = "Feb"
				Case 3
					MonthString = "Mar"
				Case 4
					MonthString = "Apr"
				Case 5
					MonthString = "May"
				Case 6
					MonthString = "Jun"
				Case 7
					MonthString = "Jul"
				Case 8
					MonthString = "Aug"
				Case 9
					MonthString = "Sep"
				Case 10
					MonthString = "Oct"
				Case 11
					MonthString = "Nov"
				Case 12
					MonthString = "Dec"
			End Select
			Return MonthString
		End Function

		''' <summary>
		''' Looks up the company's two label strings by `StringID`. Each one keeps its current value
		''' unless a result is returned.
		''' </summary>
		Private Sub getMediaPrintStrings()
			' Get current media print string
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@StringID", "MediaPrint1", 0, 0)
			Dim results As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptStringCompanyGetByStringID")
			' Row 0 is read only when `d` reports results, and a null `StringSingular` leaves the
			' existing label in place.
			If d.Populated Then
				mediaPrint1 = u.OverrideNull(results.Rows(0)("StringSingular"), mediaPrint1)
			End If

			' Parameters are cleared again because `d` still holds the first lookup's `StringID`.
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@StringID", "MediaPrint2", 0, 0)
			results = d.ExecuteDataTable(CommandType.StoredProcedure, "sptStringCompanyGetByStringID")
			If d.Populated Then
				mediaPrint2 = u.OverrideNull(results.Rows(0)("StringSingular"), mediaPrint2)
			End If
		End Sub


	End Class

End Namespace
