' Produces a print media buy calendar report. run reads the request parameters and calls a stored
' procedure that returns placement rows, premium rows and the final start and end dates, then
' turns that range into up to 13 month columns. SetGroup copies the status-filtered rows, merges
' matching placements from different purchase orders into groups, and puts each group's counts,
' publication dates, cost total, comments and sales tax IDs onto the group's first row. The fields
' dates, dtPremiums, startDate and endDate are shared, so run must fill them before SetGroup and
' its helper tables read them. getWorksheet is a separate request that returns one worksheet
' table.
Namespace Reports.StandardReports
Public Class MediaBuyCalendar
    Inherits Framework.StandardReportBase
    ''' <summary>
    ''' Second result table of the procedure; its rows attach to placements by matching
    ''' PurchaseOrderKey.
    ''' </summary>
    Dim dtPremiums As DataTable
    ''' <summary>
    ''' Hold the request's date strings first, then are overwritten with the procedure's output
    ''' values so the month columns follow the range the database settled on.
    ''' </summary>
    Dim startDate, endDate As String
    ''' <summary>
    ''' Maps column index 1 to 13 onto a month-year key built as month number, a dash, then year,
    ''' with no zero padding. The same format is rebuilt from each order date in SetGroup, so the
    ''' two must stay identical.
    ''' </summary>
    Dim dates As New Hashtable

#Region " run "
    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' When initReport fails, the base response is returned untouched and no query runs.
        If initReport(request, False) = False Then
            Return response
        End If

        reportName = "MediaPrintBuyCalendar"
        rpt = New rptMediaPrintBuyCalendar
        ' Blank parameters fall back to defaults: worksheet 0, report type 1, cost base 1. The two
        ' flags count as true for any non-zero value.
        Dim MediaWorksheetKey As Long = u.OverrideBlank(parms("MediaWorksheetKey"), 0)
        Dim RptType As Short = u.OverrideBlank(parms("RptType"), 1)
        startDate = u.OverrideBlank(parms("StartDate"), "")
        endDate = u.OverrideBlank(parms("EndDate"), "")
        Dim CostBase As Byte = u.OverrideBlank(parms("CostBase"), 1)
        Dim GroupByMarket As Boolean = (u.OverrideBlank(parms("GroupByMarket"), 0) <> 0)
        Dim SortByPubName As Boolean = (u.OverrideBlank(parms("SortByPubName"), 0) <> 0)
        Dim ds As DataSet
        Try
            d.RemoveParameters()
            d.AddParameter("@MediaWorksheetKey", MediaWorksheetKey)
            d.AddParameter("@CostBase", CostBase)
            ' The dates are InputOutput, so the procedure can send back the range it actually
            ' used; blank strings go through u.DBValue before reaching the database.
            d.AddParameter("@StartDate", SqlDbType.DateTime, ParameterDirection.InputOutput, 16, u.DBValue(Me.startDate))
            d.AddParameter("@EndDate", SqlDbType.DateTime, ParameterDirection.InputOutput, 16, u.DBValue(Me.endDate))
            ds = d.ExecuteDataset("spRptMediaBuyCalendar")
            ' An empty result records "No data found" and returns at once, skipping the rest of
            ' run.
            If d.Populated = False Then
                appendError("No data found")
                Return setResponse()
            End If
            ' Table 0 holds the placements that are filtered, grouped and shown; table 1 holds the
            ' premiums used by SetGroup.
            dv = ds.Tables(0).DefaultView
            dtPremiums = ds.Tables(1)

            ' Reread after execution; CDate below needs these to be parsable dates.
            startDate = d.GetParameterValue("@StartDate")
            endDate = d.GetParameterValue("@EndDate")
            Dim thisDate As Date = CDate(startDate)
            Dim month As String
            ' Caps the calendar at 13 months to match the 13 Count/PubDates column pairs. The date
            ' steps by AddMonths(1) and stops once it passes the end, so the day of month matters:
            ' a start on the 15th of January with an end on the 10th of March yields only January
            ' and February.
            For i As Integer = 1 To 13
                If thisDate > CDate(endDate) Then
                    Exit For
                End If
                month = CStr(thisDate.Month) & "-" & CStr(thisDate.Year)
                dates.Add(i, month)
                thisDate = thisDate.AddMonths(1)
            Next
        Catch ex As Exception
            appendError(ex.Message)
        End Try

        If errorsExist = False Then
            ' Any type other than 1 gives the estimated view.
            If RptType = 1 Then
                rpt.ReportType = "Scheduled"
                dv.RowFilter = "Status = 4" 'Accepted
            Else
                rpt.ReportType = "Estimated"
                dv.RowFilter = "Status <> 3" 'Not Canceled
            End If
            ' The status filter can empty a view the procedure did fill, so this is checked again.
            If dv.Count = 0 Then
                appendError("No data found")
            End If
        End If

        If errorsExist = False Then
            ' SetGroup replaces dv with a view over a new grouped table, so the filter set above
            ' no longer applies afterwards.
            dv = SetGroup()
        End If

        If errorsExist = False Then
            'Sort the data
            If SortByPubName = True Then
                dv.Sort = "PublicationName"
            Else
                dv.Sort = "PublicationID"
            End If

            rpt.CostBase = CostBase
            rpt.GroupByMarket = GroupByMarket
            rpt.DataSource = dv
            rpt.ReportStartDate = startDate
            rpt.ReportEndDate = endDate
            ' The report gets the same index-to-month map that named the MonthNCount values, so
            ' column N shows month N.
            rpt.ReportColumns = dates
        End If

        If errorsExist = False Then
            runReport()
        End If

        Return setResponse()
    End Function
#End Region

#Region " getWorksheet "
    Public Function getWorksheet(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' Uses initRequest, not initReport, since this returns data and no report.
        If initRequest(request, True) = False Then
            Return response
        End If
        Dim MediaWorksheetKey As Long = u.OverrideBlank(parms("MediaWorksheetKey"), 0)
        Try
            d.RemoveParameters()
            d.AddParameter("@MediaWorksheetKey", MediaWorksheetKey)
            ' Returns the single worksheet table as is.
            addTable(d.ExecuteDataTable("sptMediaWorksheetGet"))
        Catch ex As Exception
            appendError(ex.Message)

        End Try
        Return setResponse()
    End Function
#End Region

#Region " SetGroup "
    ''' <summary>
    ''' Works in four passes over a copy of the filtered rows: build descriptions and premium keys,
    ''' assign group keys, gather totals per group, then copy totals onto each group's first row and
    ''' mark the rest for removal.
    ''' </summary>
    Private Function SetGroup() As DataView
        Dim GroupKey As Integer = 1
        Dim Groups As New Hashtable
        Dim CostTotals As New Hashtable
        Dim row As DataRow
        Dim PremiumKeys As String
        Dim PremiumDescs As String
        Dim UsedGroupKeys As New Hashtable
        Dim GroupByLookup1 As New Hashtable
        Dim PubDatesLookup As New Hashtable
        Dim SalesTaxIDs As New Hashtable
        Dim Months As Hashtable
        Dim MonthPubDates As Hashtable
        Dim orderDate As DateTime
        Dim orderMonth As String
        Try
            ' ToTable copies only rows that passed the status filter set in run.
            dt = dv.ToTable
            'Add a GroupKey to each row in the table
            dt.Columns.Add("GroupKey", Type.GetType("System.Int32"))
            ' PremiumKeys is a comma list compared as a whole string when grouping, so the same
            ' premiums listed in another order do not match.
            dt.Columns.Add("PremiumKeys", Type.GetType("System.String"))
            dt.Columns.Add("SpaceDescription", Type.GetType("System.String"))
            ' Marks rows folded into an earlier row of the same group; they are hidden by the
            ' final filter.
            dt.Columns.Add("Remove", Type.GetType("System.Boolean"))
            dt.Columns.Add("TotalCount", Type.GetType("System.Int32"))
            ' The 13 Count/PubDates pairs match keys 1 to 13 in dates; unused months stay empty.
            dt.Columns.Add("Month1Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month1PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month2Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month2PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month3Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month3PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month4Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month4PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month5Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month5PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month6Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month6PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month7Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month7PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month8Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month8PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month9Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month9PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month10Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month10PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month11Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month11PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month12Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month12PubDates", Type.GetType("System.String"))
            dt.Columns.Add("Month13Count", Type.GetType("System.Int32"))
            dt.Columns.Add("Month13PubDates", Type.GetType("System.String"))
            dt.Columns.Add("SalesTaxLabel", Type.GetType("System.String"))
            dt.Columns.Add("TotalGross", Type.GetType("System.Double"))

            For Each row In dt.Rows
                PremiumKeys = ""
                PremiumDescs = ""
                'Build the space description:
                row("SpaceDescription") = u.OverrideBlank(row("SpaceID"))
                If u.OverrideBlank(row("PositionName"), "").Length > 0 Then
                    row("SpaceDescription") &= (ControlChars.NewLine & u.OverrideBlank(row("PositionName"), ""))
                End If
                If u.OverrideBlank(row("AdCaption"), "").Length > 0 Then
                    row("SpaceDescription") &= (ControlChars.NewLine & ControlChars.Tab & u.OverrideBlank(row("AdCaption"), ""))
                End If
                'Build the premium string for this row:
                For Each premRow As DataRow In dtPremiums.Rows
                    ' Premiums are scanned in dtPremiums order for every placement row, so each
                    ' row's key list follows that order.
                    If premRow("PurchaseOrderKey") = row("PurchaseOrderKey") Then
                        If PremiumKeys.Length > 0 Then
                            PremiumKeys &= ","
                            PremiumDescs &= ControlChars.NewLine
                        End If
                        PremiumKeys &= premRow("MediaPremiumKey").ToString()
                        PremiumDescs &= ControlChars.Tab & u.OverrideBlank(premRow("Description"))
                    End If
                Next
                row("PremiumKeys") = PremiumKeys
                If PremiumDescs.Length > 0 Then
                    row("SpaceDescription") &= (ControlChars.NewLine & PremiumDescs)
                End If
            Next

            ' Greedy grouping: each row still without a key opens a new group and pulls in
            ' later-unkeyed rows that match. Rows sharing the seed's purchase order are skipped,
            ' so if A and C are on one order and B on another, all identical, A and B share group
            ' 1 while C opens group 2.
            For Each row In dt.Rows
                ' GroupKey starts blank, and OverrideBlank maps that to 0, so 0 means not yet
                ' assigned; numbering therefore starts at 1.
                If u.OverrideBlank(row("GroupKey"), 0) > 0 Then
                    Continue For
                End If
                row("GroupKey") = GroupKey
                For Each row2 As DataRow In dt.Rows
                    If row("PurchaseOrderKey") = row2("PurchaseOrderKey") Then 'Same purchase order
                        Continue For
                    End If
                    If u.OverrideBlank(row2("GroupKey"), 0) > 0 Then 'Already part of another grouping
                        Continue For
                    End If
                    ' Every one of the six fields must be equal, with Cost compared exactly.
                    If u.OverrideBlank(row("SpaceID")) = u.OverrideBlank(row2("SpaceID")) And _
                       u.OverrideBlank(row("PositionName"), "") = u.OverrideBlank(row2("PositionName"), "") And _
                       u.OverrideBlank(row("AdCaption"), "") = u.OverrideBlank(row2("AdCaption"), "") And _
                       u.OverrideBlank(row("PremiumKeys")) = u.OverrideBlank(row2("PremiumKeys")) And _
                       u.OverrideBlank(row("CompanyMediaKey"), 0) = u.OverrideBlank(row2("CompanyMediaKey"), 0) And _
                       u.OverrideBlank(row("Cost"), 0) = u.OverrideBlank(row2("Cost"), 0) Then 'Group rows together
                        row2("GroupKey") = GroupKey
                    End If
                Next
                ' Incremented once per seed row, so keys run 1, 2, 3 with no gaps.
                GroupKey += 1
            Next

            ' Creates each group's accumulators the first time its key appears, then adds this row
            ' to them.
            For Each row In dt.Rows
                If Not Groups.ContainsKey(row("GroupKey")) Then
                    Groups.Add(row("GroupKey"), "")
                End If
                If Not CostTotals.ContainsKey(row("GroupKey")) Then
                    CostTotals.Add(row("GroupKey"), 0.0)
                End If
                If Not GroupByLookup1.ContainsKey(row("GroupKey")) Then
                    GroupByLookup1.Add(row("GroupKey"), GetCountsTable())
                End If
                If Not PubDatesLookup.ContainsKey(row("GroupKey")) Then
                    PubDatesLookup.Add(row("GroupKey"), GetPubDatesTable())
                End If
                If Not SalesTaxIDs.ContainsKey(row("GroupKey")) Then
                    SalesTaxIDs.Add(row("GroupKey"), "")
                End If
                If u.OverrideBlank(row("Comment")).Length > 0 Then
                    If Groups(row("GroupKey")).ToString.Length > 0 Then
                        Groups(row("GroupKey")) &= ControlChars.NewLine
                    End If
                    ' Comments are joined one per line, each prefixed with its purchase order
                    ' number.
                    Groups(row("GroupKey")) &= row("PurchaseOrderNumber") & ": " & row("Comment")
                End If
                ' Tax IDs are joined with commas here, duplicates included; the last pass removes
                ' repeats.
                If u.OverrideBlank(row("SalesTax1ID")).Length > 0 Then
                    If SalesTaxIDs(row("GroupKey")).ToString.Length > 0 Then
                        SalesTaxIDs(row("GroupKey")) &= ","
                    End If
                    SalesTaxIDs(row("GroupKey")) &= row("SalesTax1ID")
                End If
                If u.OverrideBlank(row("SalesTax2ID")).Length > 0 Then
                    If SalesTaxIDs(row("GroupKey")).ToString.Length > 0 Then
                        SalesTaxIDs(row("GroupKey")) &= ","
                    End If
                    SalesTaxIDs(row("GroupKey")) &= row("SalesTax2ID")
                End If

                ' Sums Cost across every row of the group.
                CostTotals(row("GroupKey")) += u.OverrideBlank(row("Cost"), 0.0, "", 2)
                ' The order date sets which month column the row counts toward, using the same key
                ' format as dates.
                orderDate = CDate(row("DetailOrderDate"))
                orderMonth = CStr(orderDate.Month) & "-" & CStr(orderDate.Year)
                Months = GroupByLookup1(row("GroupKey"))
                ' TotalCount counts every row, but a month count rises only when the order month
                ' is one of the calendar months, so the total can exceed the sum of the month
                ' counts.
                Months!TotalCount += 1
                If Months.ContainsKey(orderMonth) Then
                    Months(orderMonth) += 1
                End If

                MonthPubDates = PubDatesLookup(row("GroupKey"))
                If MonthPubDates.ContainsKey(orderMonth) Then
                    If CStr(MonthPubDates(orderMonth)).Length > 0 Then
                        MonthPubDates(orderMonth) &= ", "
                    End If
                    ' Daily papers show day abbreviation and day number, as M/5; other non-monthly
                    ' papers show ordinal days, so orders on the 5th and 12th give "5th, 12th".
                    ' Monthly papers add no day text.
                    Select Case u.OverrideBlank(row("PublicationFrequency").ToString.ToLower)
                        Case "daily"
                            MonthPubDates(orderMonth) &= GetDayAbbreviation(orderDate.DayOfWeek) & "/" & orderDate.Day
                        Case "monthly"
                            MonthPubDates(orderMonth) &= ""
                        Case Else
                            MonthPubDates(orderMonth) &= orderDate.Day.ToString & GetOrdinalSuffix(orderDate.Day)
                    End Select
                End If
            Next
            ' The first row seen for each GroupKey keeps its place and receives all the
            ' aggregates; later rows of that group are only flagged.
            For Each row In dt.Rows
                If UsedGroupKeys.ContainsKey(row("GroupKey")) Then
                    row("Remove") = True
                Else
                    row("Remove") = False
                    UsedGroupKeys.Add(row("GroupKey"), "")
                    ' Each lookup table is scanned in full for the matching key, which sets the
                    ' same value a direct lookup would.
                    For Each group As DictionaryEntry In Groups
                        If row("GroupKey") = group.Key Then
                            row("Comment") = group.Value
                        End If
                    Next
                    For Each costTotal As DictionaryEntry In CostTotals
                        If row("GroupKey") = costTotal.Key Then
                            row("TotalGross") = costTotal.Value
                        End If
                    Next
                    For Each month As DictionaryEntry In GroupByLookup1
                        If row("GroupKey") = month.Key Then
                            Months = month.Value
                            row("TotalCount") = Months("TotalCount")
                            For Each pair As DictionaryEntry In dates
                                ' Fills MonthNCount from the month key that dates holds for index
                                ' N.
                                row("Month" & pair.Key.ToString & "Count") = Months(pair.Value)
                            Next
                        End If
                    Next
                    For Each pair As DictionaryEntry In PubDatesLookup
                        If row("GroupKey") = pair.Key Then
                            MonthPubDates = pair.Value
                            For Each pair2 As DictionaryEntry In dates
                                row("Month" & pair2.Key.ToString & "PubDates") = MonthPubDates(pair2.Value)
                            Next
                        End If
                    Next
                    For Each pair As DictionaryEntry In SalesTaxIDs
                        If row("GroupKey") = pair.Key Then
                            Dim IDs As New Hashtable
                            Dim SalesTaxLabel As String
                            Dim allIDs As String = ""
                            ' Splits, drops repeats and rejoins with ", " in parentheses, so
                            ' "T1,T2,T1" becomes " (T1, T2)". An empty list splits into one empty
                            ' string and leaves the label empty.
                            For Each SalesTaxLabel In pair.Value.ToString.Split(","c)
                                If Not IDs.ContainsKey(SalesTaxLabel) Then
                                    IDs.Add(SalesTaxLabel, "")
                                    If allIDs.Length > 0 Then
                                        allIDs &= ", "
                                    End If
                                    allIDs &= SalesTaxLabel
                                End If
                            Next
                            If allIDs.Length > 0 Then
                                allIDs = " (" & allIDs & ")"
                            End If

                            row("SalesTaxLabel") = allIDs
                        End If
                    Next
                End If
            Next
            ' Hides the flagged rows so each group shows as one line.
            dt.DefaultView.RowFilter = "Remove = 0"
        Catch ex As Exception
            appendError(ex.Message)
        End Try

        ' The view is returned even after an error; run checks errorsExist before using it.
        Return dt.DefaultView
    End Function
#End Region

    ''' <summary>
    ''' Starts each group's counters at zero: TotalCount plus one entry per month key in dates, so
    ''' dates must be filled first.
    ''' </summary>
    Private Function GetCountsTable() As Hashtable
        Dim returnVal As New Hashtable
        returnVal.Add("TotalCount", 0)
        For Each row As DictionaryEntry In dates
            returnVal.Add(row.Value, 0)
        Next
        Return returnVal
    End Function

    ''' <summary>
    ''' Starts each group's publication-date text as empty strings keyed by the same month keys.
    ''' </summary>
    Private Function GetPubDatesTable() As Hashtable
        Dim returnVal As New Hashtable
        For Each row As DictionaryEntry In dates
            returnVal.Add(row.Value, "")
        Next
        Return returnVal
    End Function

    ''' <summary>
    ''' Saturday, Sunday, Tuesday and Thursday get two letters because they share first letters; the
    ''' other days get one.
    ''' </summary>
    Private Function GetDayAbbreviation(ByVal dayIndex As System.DayOfWeek) As String
        Dim returnVal As String = ""
        Select Case dayIndex
            Case DayOfWeek.Sunday : returnVal = "SU"
            Case DayOfWeek.Monday : returnVal = "M"
            Case DayOfWeek.Tuesday : returnVal = "TU"
            Case DayOfWeek.Wednesday : returnVal = "W"
            Case DayOfWeek.Thursday : returnVal = "TH"
            Case DayOfWeek.Friday : returnVal = "F"
            Case DayOfWeek.Saturday : returnVal = "SA"
        End Select
        Return returnVal
    End Function

    ''' <summary>
    ''' Zero returns nothing; two-digit numbers starting with 1 (10 to 19) take "th"; all others
    ''' follow their last digit, so 1 gives "st", 11 "th", 22 "nd" and 23 "rd".
    ''' </summary>
    Private Function GetOrdinalSuffix(ByVal cardinalNum As Integer) As String
        Dim returnVal As String = ""
        Dim digits As Byte = cardinalNum.ToString().Length

        If cardinalNum = 0 Then
            Return ""
        ElseIf digits = 2 And cardinalNum.ToString.Substring(0, 1) = "1" Then
            returnVal = "th"
        Else
            Select Case cardinalNum.ToString.Substring(digits - 1, 1)
                Case "1" : returnVal = "st"
                Case "2" : returnVal = "nd"
                Case "3" : returnVal = "rd"
                Case "0", "4", "5", "6", "7", "8", "9" : returnVal = "th"
            End Select
        End If


        Return returnVal
    End Function

End Class
End Namespace
