' Builds an accrued purchase/media order report by staging rows in two SQL Server temp tables on
' one open connection. run reads the report options, creates #tRpt (the output table) and
' #tAccruedOrderDetail (detail staging), and fills the detail table by executing
' spRptAccruedOrderDetail with option values written into the SQL text. It then builds a readable
' summary of the chosen filters and rolls the detail rows up into #tRpt before reading field
' definitions and checking the return value. getDateRangeConditions turns a date-range code and
' its begin/end strings into text for that summary. A failed statement records an error through
' rptSvc.appendError and stops the run.
Imports System.Text
Imports GALTEVIO.Common
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework
Imports GALTEVIO.Business

Namespace Reports.DynamicReports
''' <summary>
''' Report class derived from DynamicReportBase; its work happens in the run override and the text
''' helper below it.
''' </summary>
Public Class APAccruedOrder
    Inherits DynamicReportBase


#Region "Procedures"

    ''' <summary>
    ''' The result is left in #tRpt on the still-open connection rather than returned. SQL failures
    ''' become report errors via appendError, and the method exits early, so later steps never run
    ''' against a table that was not created or filled.
    ''' </summary>
    Public Overrides Sub run(ByRef rptSvc As Services, ByRef d As GALTEVIO.Framework.DAL)
        Dim sbConditions As New System.Text.StringBuilder

        ' Filter keys default to -1, which later becomes SQL NULL in the procedure call. Flags and
        ' UserKey default to 0.
        Dim CompanyKey As Long = Helper.OverrideBlank(rptSvc.rptOptions("CompanyKey"), 0, "")
        ' AsOfDate gets no default here. It goes into the procedure call as a quoted string, with
        ' embedded single quotes doubled.
        Dim AsOfDate As String = Helper.OverrideBlank(rptSvc.rptOptions("AsOfDate"))
        Dim showpurchaseorders As Long = Helper.OverrideBlank(rptSvc.rptOptions("ShowPurchaseOrders"), 0, "")
        Dim showmedia As Long = Helper.OverrideBlank(rptSvc.rptOptions("ShowMediaOrders"), 0, "")
        Dim paidinfull As Long = Helper.OverrideBlank(rptSvc.rptOptions("ShowOnlyPaidInFull"), 0, "")
        Dim clientkey As Long = Helper.OverrideBlank(rptSvc.rptOptions("ClientKey"), -1, "")
        Dim vendorkey As Long = Helper.OverrideBlank(rptSvc.rptOptions("VendorKey"), -1, "")
        Dim glcompanykey As Long = Helper.OverrideBlank(rptSvc.rptOptions("GLCompanyKey"), -1, "")
        Dim officekey As Long = Helper.OverrideBlank(rptSvc.rptOptions("OfficeKey"), -1, "")
        Dim userkey As Long = Helper.OverrideBlank(rptSvc.rptOptions("UserKey"), 0, "")
        Dim prebillaccrualaccountkey As Long = Helper.OverrideBlank(rptSvc.rptOptions("PrebillAccrualAccountKey"), -1, "")
        Dim iodaterange As Long = Helper.OverrideBlank(rptSvc.rptOptions("IODateRange"), 0, "")
        Dim iobegindate As String = Helper.OverrideBlank(rptSvc.rptOptions("IOBeginDate"), "")
        Dim ioenddate As String = Helper.OverrideBlank(rptSvc.rptOptions("IOEndDate"), "")
        Dim bcdaterange As Long = Helper.OverrideBlank(rptSvc.rptOptions("BCDateRange"), 0, "")
        Dim bcbegindate As String = Helper.OverrideBlank(rptSvc.rptOptions("BCBeginDate"), "")
        Dim bcenddate As String = Helper.OverrideBlank(rptSvc.rptOptions("BCEndDate"), "")
        Dim folderaccess As String() = New String() {}

        ' The same names serve as both fields and group-by columns. Each name is a column of
        ' #tRpt.
        rptSvc.userFields = New String() {
            "PurchaseOrderKey", "ASC_Selected", "PurchaseOrderNumber", "PODate", "POKind", "ProjectName", "VendorName", "EstimateName",
            "StationName", "CampaignName"}
        rptSvc.userGroupBy = New String() {
            "PurchaseOrderKey", "ASC_Selected", "PurchaseOrderNumber", "PODate", "POKind", "ProjectName", "VendorName", "EstimateName",
            "StationName", "CampaignName"}

        ' AutoCloseConnection must stay False because # temp tables belong to the session. If the
        ' connection closed between ExecNonQuery calls, #tRpt and #tAccruedOrderDetail would be
        ' dropped before the later statements use them.
        d.RemoveParameters(False)
        d.AutoCloseConnection = False

        sql = New StringBuilder
        ' #tRpt holds one summary row per order. POClosed is text because the rollup stores
        ' 'Yes'/'No' in it.
        sql.Append("create table #tRpt (")
        sql.Append("PurchaseOrderKey int null")
        sql.Append(",PurchaseOrderNumber VARCHAR(30) NULL")
        sql.Append(",PODate SMALLDATETIME NULL")
        sql.Append(",POKind INT NULL")
        sql.Append(",POClosed varchar(5) NULL")
        sql.Append(",DetailMinDate SMALLDATETIME NULL")
        sql.Append(",DetailMaxDate SMALLDATETIME NULL")
        sql.Append(",ASC_Selected INT NULL")
        sql.Append(",TotalCost MONEY NULL")
        sql.Append(",AccruedCost MONEY NULL")
        sql.Append(",PrebillAmount MONEY NULL")
        sql.Append(",AccruedBalance MONEY NULL ")
        sql.Append(",ProjectName nvarchar(300) NULL")
        sql.Append(",VendorName nvarchar(300) NULL")
        sql.Append(",CompanyName nvarchar(300) NULL")
        sql.Append(",EstimateName varchar(300) NULL")
        sql.Append(",StationName varchar(300) NULL")
        sql.Append(",CampaignName nvarchar(300) NULL")
        ' Called before the closing parenthesis so that whatever column definitions it appends end
        ' up inside the CREATE TABLE statement.
        rptSvc.addTempTableCalcFields(sql)
        sql.Append(")")
        ' If the table cannot be created, nothing after it can work, so the error is reported and
        ' the run stops.
        Try
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        Catch ex As Exception
            rptSvc.appendError("The report could not be run, error: " & ex.Message, "row", "", "")
            Exit Sub
        End Try

        sql = New StringBuilder
        ' INSERT ... EXEC without a column list maps the procedure's result set by position. These
        ' columns must therefore match spRptAccruedOrderDetail's output in count, order and
        ' compatible types.
        sql.Append("create table #tAccruedOrderDetail (")
        sql.Append("PurchaseOrderDetailKey int null")
        sql.Append(",TotalCost MONEY NULL")
        sql.Append(",AccruedCost MONEY NULL")
        sql.Append(",PrebillAmount MONEY NULL")
        sql.Append(",AccruedBalance MONEY NULL")
        sql.Append(",Closed INT NULL")
        sql.Append(",DetailMinDate SMALLDATETIME NULL")
        sql.Append(",DetailMaxDate SMALLDATETIME NULL")
        sql.Append(",PODate SMALLDATETIME NULL")
        sql.Append(",DetailOrderDate SMALLDATETIME NULL")
        sql.Append(",POKind INT NULL")
        sql.Append(",POClosed INT NULL")
        sql.Append(",PurchaseOrderNumber VARCHAR(30) NULL")
        sql.Append(",PurchaseOrderKey int null")
        sql.Append(",ProjectKey int null")
        sql.Append(",VendorKey int null")
        sql.Append(",CompanyMediaKey int null")
        sql.Append(",MediaEstimateKey int null")
        sql.Append(",ShortDescription NVARCHAR(max) NULL")
        sql.Append(",LineNumber VARCHAR(200) NULL")
        sql.Append(",InvoiceLineKey INT NULL")
        sql.Append(",InvoiceDate SMALLDATETIME NULL")
        sql.Append(",InvoiceNumber VARCHAR(35) NULL")
        sql.Append(",ClientKey INT NULL")
        sql.Append(",ProjectNumber VARCHAR(100) NULL")
        sql.Append(",ProjectName NVARCHAR(300) NULL")
        sql.Append(",EstimateName VARCHAR(500) NULL")
        sql.Append(",VendorID VARCHAR(50) NULL")
        sql.Append(",VendorName NVARCHAR(300) NULL")
        sql.Append(",CustomerID VARCHAR(50) NULL")
        sql.Append(",CompanyName NVARCHAR(300) NULL")
        sql.Append(",StationID VARCHAR(50) NULL ")
        sql.Append(",StationName VARCHAR(300) NULL")
        sql.Append(",NetAmount MONEY NULL ")
        sql.Append(",NetAmountInvoiced MONEY NULL")
        sql.Append(",LastVoucher TINYINT NULL")
        sql.Append(",CampaignName NVARCHAR(300) NULL")
        sql.Append(")")
        Try
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        Catch ex As Exception
            rptSvc.appendError("The report could not be run, error: " & ex.Message, "row", "", "")
            Exit Sub
        End Try

        sql = New StringBuilder
        ' The EXEC statement is assembled as text. Numeric options are appended directly, and
        ' string options are quoted with ' doubled to ''.
        sql.Append("INSERT #tAccruedOrderDetail EXEC spRptAccruedOrderDetail ")
        sql.Append("@CompanyKey = " & CompanyKey)
        sql.Append(", @AsOfDate = '" & Replace(AsOfDate, "'", "''") & "'")
        ' Only -1 maps to NULL. For example, clientkey 42 yields ", @ClientKey = 42", while a
        ' clientkey of 0 is sent as 0, not NULL.
        If clientkey = -1 Then
            sql.Append(", @ClientKey = NULL")
        Else
            sql.Append(", @ClientKey = " & clientkey)
        End If
        If vendorkey = -1 Then
            sql.Append(", @VendorKey = NULL")
        Else
            sql.Append(", @VendorKey = " & vendorkey)
        End If
        If glcompanykey = -1 Then
            sql.Append(", @GLCompanyKey = NULL")
        Else
            sql.Append(", @GLCompanyKey = " & glcompanykey)
        End If
        If officekey = -1 Then
            sql.Append(", @OfficeKey = NULL")
        Else
            sql.Append(", @OfficeKey = " & officekey)
        End If
        If prebillaccrualaccountkey = -1 Then
            sql.Append(", @PrebillAccrualAccountKey = NULL")
        Else
            sql.Append(", @PrebillAccrualAccountKey = " & prebillaccrualaccountkey)
        End If
        ' These four values are always sent, including when they are 0.
        sql.Append(", @ShowPurchaseOrders = " & showpurchaseorders)
        sql.Append(", @ShowMedia = " & showmedia)
        sql.Append(", @ShowOnlyPaidInFull = " & paidinfull)
        sql.Append(", @UserKey = " & userkey)
        ' Each IO date is sent only when the range code is not Blank and its string is non-empty.
        ' Otherwise that parameter is left out of the call entirely.
        If iodaterange <> DateRangeValues.Blank Then
            If iobegindate.Length > 0 Then
                sql.Append(", @IOBeginDate = '" & Replace(iobegindate, "'", "''") & "'")
            End If
            If ioenddate.Length > 0 Then
                sql.Append(", @IOEndDate = '" & Replace(ioenddate, "'", "''") & "'")
            End If
        End If

        ' The BC dates follow the same rule, independently of the IO dates and of the media flag.
        If bcdaterange <> DateRangeValues.Blank Then
            If bcbegindate.Length > 0 Then
                sql.Append(", @BCBeginDate = '" & Replace(bcbegindate, "'", "''") & "'")
            End If
            If bcenddate.Length > 0 Then
                sql.Append(", @BCEndDate = '" & Replace(bcenddate, "'", "''") & "'")
            End If
        End If

        Try
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        Catch ex As Exception
            rptSvc.appendError("The report could not be run, error: " & ex.Message, "row", "", "")
            Exit Sub
        End Try
        ' sbConditions is still empty here, so no separator is added. Every later append prefixes
        ' ", ", producing text such as "As Of Date = ..., All Clients, Vendor = ..., All Offices".
        sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                            & "As Of Date = " & u.FormatDate(AsOfDate, rptSvc.culture, 0))
        ' The test here is > 0, while the procedure call tests = -1. A key of 0 is therefore
        ' described as "All Clients" even though 0 was passed to the procedure. The vendor, office
        ' and company blocks below work the same way.
        If clientkey > 0 Then
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "Client = " & f.GetCompanyName(clientkey))
        Else
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "All Clients")
        End If
        If vendorkey > 0 Then
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "Vendor = " & f.GetCompanyName(vendorkey))
        Else
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "All Vendors")
        End If
        If officekey > 0 Then
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "Office = " & f.GetOfficeName(officekey))
        Else
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "All Offices")
        End If
        If glcompanykey > 0 Then
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "Company = " & f.GetGLCompanyName(glcompanykey))
        Else
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") _
                                & "All Companies")
        End If
        ' These strings are filled only when media orders are shown.
        Dim iobd As String = ""
        Dim bcbd As String = ""

        ' Only 0 and 1 add text; any other value leaves the purchase-order setting out of the
        ' summary. The paid-in-full line appears only when that flag is nonzero.
        Select Case showpurchaseorders
            Case 0
                sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") & "Show Purchase Orders = No")
            Case 1
                sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") & "Show Purchase Orders = Yes")
        End Select
        If paidinfull <> 0 Then
            sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") & "Show Only AR Paid in Full = Yes")
        End If
        ' Both date ranges are described only when showmedia is 1, although their dates were
        ' passed to the procedure whatever the media flag was. The BC values are labelled "BO Date
        ' Range".
        Select Case showmedia
            Case 0
                sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") & "Show Media Orders = No")
            Case 1
                sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") & "Show Media Orders = Yes")
                iobd = "IO Date Range: " & getDateRangeConditions(iodaterange, iobegindate, ioenddate, rptSvc.culture)
                sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") & iobd)
                bcbd = "BO Date Range: " & getDateRangeConditions(bcdaterange, bcbegindate, bcenddate, rptSvc.culture)
                sbConditions.Append(IIf(sbConditions.Length > 0, ", ", "") & bcbd)
        End Select
        ' The finished summary is handed to the report service as its conditions text.
        rptSvc.dynamicConditions = sbConditions.ToString

        ' Rolls detail rows up into #tRpt, summing the four money columns and grouping by the
        ' order key plus every descriptive column. Two detail rows of one order with TotalCost 50
        ' and 70 give a single row of 120 only if their dates, POClosed and names match. Otherwise
        ' they stay separate rows.
        sql = New StringBuilder
        sql.Append("insert #tRpt (")
        sql.Append("PurchaseOrderKey")
        sql.Append(",PurchaseOrderNumber")
        sql.Append(",PODate")
        sql.Append(",POKind")
        sql.Append(",POClosed")
        sql.Append(",DetailMinDate")
        sql.Append(",DetailMaxDate")
        sql.Append(",TotalCost")
        sql.Append(",AccruedCost")
        sql.Append(",PrebillAmount")
        sql.Append(",AccruedBalance ")
        sql.Append(",ProjectName")
        sql.Append(",VendorName ")
        sql.Append(",CompanyName ")
        sql.Append(",EstimateName")
        sql.Append(",StationName ")
        sql.Append(",CampaignName ")
        sql.Append(")")
        sql.Append("select PurchaseOrderKey, PurchaseOrderNumber, PODate, POKind")
        ' A POClosed of NULL or 0 becomes 'No', because NULL = 1 is not true.
        sql.Append(",case when POClosed = 1 then 'Yes' else 'No' end, DetailMinDate, DetailMaxDate ")
        sql.Append(",sum(TotalCost), sum(AccruedCost), sum(PrebillAmount), sum(AccruedBalance)")
        sql.Append(",ProjectName, VendorName, CompanyName, EstimateName, StationName, CampaignName")
        sql.Append(" from #tAccruedOrderDetail ")
        sql.Append(" group by PurchaseOrderKey, PurchaseOrderNumber, PODate, POKind, POClosed, DetailMinDate, DetailMaxDate")
        sql.Append(",ProjectName, VendorName, CompanyName, EstimateName, StationName, CampaignName")
        d.RemoveParameters(False)
        Try
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        Catch ex As Exception
            rptSvc.appendError("The report could not be run, error: " & ex.Message, "row", "", "")
            Exit Sub
        End Try
        'Retrieve the field definitions for the dataset.
        Dim errmsg As String

        ' getDBFields reads the field definitions of the data now in #tRpt. d.ReturnValue is then
        ' checked as it stands after that call.
        rptSvc.getDBFields()

        ' Non-negative values mean success. Values from -1 to -99 are reported as a plain error
        ' carrying the number, and -100 or lower signal a record limit.
        If d.ReturnValue < 0 Then
            If d.ReturnValue <= -100 Then
                Dim MaxRecords As Long
                ' The limit is the magnitude of the return value: -500 gives MaxRecords 500. An
                ' error is added only when tooManyRecordsMsg returns non-empty text.
                MaxRecords = d.ReturnValue * -1
                errmsg = rptSvc.tooManyRecordsMsg("project", "#tRpt", MaxRecords)
                If Len(errmsg) > 0 Then
                    rptSvc.appendError(errmsg, "row", "", "")
                End If
            Else
                rptSvc.appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps a date-range code to label text for the conditions summary. Only Between uses the
    ''' dates, which are formatted with the given culture; every other listed code returns a fixed
    ''' label.
    ''' </summary>
    Function getDateRangeConditions(ByVal DateRange As Long, ByVal StartDate As String, ByVal EndDate As String, ByVal Culture As Long) As String

        ' Codes not listed, such as Blank, keep this empty default, so the caller produces "IO
        ' Date Range: " with nothing after it.
        getDateRangeConditions = ""
        Select Case DateRange
            Case DateRangeValues.Between
                ' These three tests are mutually exclusive. With start only the result is
                ' "After/On <start>", with end only it is "Before/On <end>", and with neither it
                ' stays empty.
                If StartDate.Length > 0 And EndDate.Length > 0 Then _
                        getDateRangeConditions = "Between " & u.FormatDate(StartDate, Culture, 0) & " and " & u.FormatDate(EndDate, Culture, 0)
                If StartDate.Length > 0 And EndDate.Length = 0 Then _
                        getDateRangeConditions = "After/On " & u.FormatDate(StartDate, Culture, 0)
                If StartDate.Length = 0 And EndDate.Length > 0 Then _
                        getDateRangeConditions = "Before/On " & u.FormatDate(EndDate, Culture, 0)
            ' The remaining codes return fixed labels; the quarter and year labels name fiscal
            ' periods.
            Case DateRangeValues.All
                getDateRangeConditions = "All"
            Case DateRangeValues.Today
                getDateRangeConditions = "Today"
            Case DateRangeValues.ThisWeek
                getDateRangeConditions = "This Week"
            Case DateRangeValues.ThisWeekToDate
                getDateRangeConditions = "This Week-to-date"
            Case DateRangeValues.ThisMonth
                getDateRangeConditions = "This Month"
            Case DateRangeValues.ThisMonthToDate
                getDateRangeConditions = "This Month-to-date"
            Case DateRangeValues.ThisQuarter
                getDateRangeConditions = "This Fiscal Quarter"
            Case DateRangeValues.ThisQuarterToDate
                getDateRangeConditions = "This Fiscal Quarter-to-date"
            Case DateRangeValues.ThisYear
                getDateRangeConditions = "This Fiscal Year"
            Case DateRangeValues.ThisYearToDate
                getDateRangeConditions = "This Fiscal Year-to-date"
            Case DateRangeValues.Yesterday
                getDateRangeConditions = "Yesterday"
            Case DateRangeValues.LastWeek
                getDateRangeConditions = "Last Week"
            Case DateRangeValues.LastWeekToDate
                getDateRangeConditions = "Last Week-to-date"
            Case DateRangeValues.LastMonth
                getDateRangeConditions = "Last Month"
            Case DateRangeValues.LastMonthToDate
                getDateRangeConditions = "Last Month-to-date"
            Case DateRangeValues.LastQuarter
                getDateRangeConditions = "Last Fiscal Quarter"
            Case DateRangeValues.LastQuarterToDate
                getDateRangeConditions = "Last Fiscal Quarter-to-date"
            Case DateRangeValues.LastYear
                getDateRangeConditions = "Last Fiscal Year"
            Case DateRangeValues.LastYearToDate
                getDateRangeConditions = "Last Fiscal Year-to-date"
            Case DateRangeValues.NextWeek
                getDateRangeConditions = "Next Week"
            Case DateRangeValues.Next4Weeks
                getDateRangeConditions = "Next 4 Weeks"
            Case DateRangeValues.NextMonth
                getDateRangeConditions = "Next Month"
            Case DateRangeValues.NextQuarter
                getDateRangeConditions = "Next Fiscal Quarter"
            Case DateRangeValues.NextYear
                getDateRangeConditions = "Next Fiscal Year"
        End Select

    End Function

#End Region

End Class
End Namespace
