' Turns one company's time, expense, voucher, invoice, customer, vendor or GL balance rows into a
' text file and saves it in a report folder. The file uses a comma-separated (.csv), IIF (.iif) or
' tab-separated (.txt) layout. GetData() runs a fixed sequence: a loader runs a stored procedure
' through the shared DAL into dvHeader, plus dvDetail for vouchers and invoices, and sets
' mbHasRecords; a formatter walks those views and appends text to the shared StringBuilder; an
' optional procedure flags the rows as downloaded; and the buffer is written under a timestamped
' name. The formatters read what the loader left in the same call, and the IIF voucher and invoice
' formatters also load dvAccounts so FormatAccount can build parent-prefixed account names. The
' constructor fixes the output folder before any property is set.
Imports GALTEVIO.Framework
Imports System
Imports System.Data
Imports System.Web
Imports System.Text
Imports System.IO

Namespace DataExchange
''' <summary>
''' Exports one data set for a company as a Peachtree CSV, QuickBooks IIF or MYOB text file. Set s,
''' CompanyKey, DataSet, ExportFormat and, where used, the dates and download flags, then call GetData().
''' FileName then names the written file.
''' </summary>
Public Class Export

#Region " Declarations "

	''' <summary>
	''' Assigned only by GetData() from SetName(); it keeps its initial "" when no rows came back or
	''' the data set matched no branch.
	''' </summary>
	Private msFileName As String = ""
	''' <summary>
	''' Output directory chosen once in the constructor; GetData() appends the file name straight
	''' onto it, so the value must already end with a backslash.
	''' </summary>
	Private msFolderPath As String
	''' <summary>
	''' Start and end of the date range, held as strings rather than dates; loaders and mark
	''' procedures pass them through u.DBValue, and FormatGLBalances writes the end value verbatim
	''' into every row.
	''' </summary>
	Private mdteStartDate As String = ""
	Private mdteEndDate As String = ""
  Private miIncludeDownloaded As Short = 0
  ''' <summary>
  ''' GetData() runs the matching mark-downloaded procedure only when this equals exactly 1; any
  ''' other value skips that step.
  ''' </summary>
  Private miMarkDownloaded As Short = 0
	Private mlCompanyKey As Long
	''' <summary>
	''' Matched against three literal values in GetData() to pick both the formatter and the file
	''' extension. For every data set except GL Balances, an unmatched value runs no formatter, so
	''' sb stays empty and no file is written, although the mark-downloaded step still runs.
	''' </summary>
	Private msExportFormat As String
	''' <summary>
	''' Chooses the loader and formatter pair in GetData() and the file-name prefix in SetName(); an
	''' unmatched value loads nothing and writes no file.
	''' </summary>
	Private msDataSet As String
	Private msExportString As String
	''' <summary>
	''' One DAL instance serves every query; each loader first clears the previous call's parameters
	''' with RemoveParameters(False) so they do not pile up across calls.
	''' </summary>
	Private d As New DAL
	Public s As DBSession 'Do not make new, set by creating class
	Private u As New Utilities
	''' <summary>
	''' dvHeader holds the main rows of the current data set; dvDetail holds every voucher or
	''' invoice line for the range at once and is narrowed to one header at a time through its
	''' RowFilter.
	''' </summary>
	Private dvHeader, dvDetail As DataView
	''' <summary>
	''' Class-level loop variables shared by every formatter's For Each loop; after a loop ends they
	''' still point at the last row visited.
	''' </summary>
	Private rHeader, rDetail As DataRowView
	''' <summary>
	''' sb and mbHasRecords are never reset, so each instance serves one call of GetData(); a second call
	''' appends to the first export's text.
	''' </summary>
	Private sb As New System.Text.StringBuilder
	''' <summary>
	''' Set from d.Populated by the header loaders only, since detail loaders leave it alone;
	''' GetData() and every formatter test it before reading rows.
	''' </summary>
	Private mbHasRecords As Boolean
  ''' <summary>
  ''' Account list for the company, filled by GetAccounts() only in the two IIF formatters that need
  ''' it; FormatAccount() rewrites its RowFilter on each lookup.
  ''' </summary>
  Dim dvAccounts As DataView

#End Region

#Region " Properties "

	''' <summary>
	''' Empty until GetData() writes a file.
	''' </summary>
	Public ReadOnly Property FileName() As String
		Get
			Return msFileName
		End Get
	End Property

	''' <summary>
	''' Stored as given with no checking; the string reaches the procedures only after u.DBValue
	''' converts it.
	''' </summary>
	Public WriteOnly Property StartDate() As String
		Set(ByVal Value As String)
			mdteStartDate = Value
		End Set
	End Property

	Public WriteOnly Property EndDate() As String
		Set(ByVal Value As String)
			mdteEndDate = Value
		End Set
	End Property

	Public WriteOnly Property CompanyKey() As Long
		Set(ByVal Value As Long)
			mlCompanyKey = Value
		End Set
	End Property

  Public WriteOnly Property IncludeDownloaded() As Short
    Set(ByVal Value As Short)
      miIncludeDownloaded = Value
    End Set
  End Property

  Public WriteOnly Property MarkDownloaded() As Short
    Set(ByVal Value As Short)
      miMarkDownloaded = Value
    End Set
  End Property

	''' <summary>
	''' Read only inside GetData(), where it decides both the formatter and the extension of the
	''' written file.
	''' </summary>
	Public WriteOnly Property ExportFormat() As String
		Set(ByVal Value As String)
			msExportFormat = Value
		End Set
	End Property

	Public WriteOnly Property DataSet() As String
		Set(ByVal Value As String)
			msDataSet = Value
		End Set
	End Property


#End Region

#Region " Public "

  ''' <summary>
  ''' Runs load, format, optional mark and write, in that order, for one data set. It has no return
  ''' value of its own, so callers read FileName to learn whether and where a file was written.
  ''' </summary>
  Public Function GetData()
    ' u gets the session here, so s must be set before GetData() is called.
    u.s = s

    ' Each branch calls its loader first, because the formatter reads the dvHeader, dvDetail and
    ' mbHasRecords values that the loader has just set.
    Select Case msDataSet
      Case "Time"
        GetTime()
        Select Case msExportFormat
          Case "Peachtree"
            FormatTimePeachTree()
          Case "Quickbooks"
            FormatTimeQuickbooks()
          Case "MYOB"
            FormatTimeMYOB()
        End Select
        ' The mark step receives only the company, plus dates for dated sets, and it runs even
        ' when the load returned no rows.
        If miMarkDownloaded = 1 Then
          TimeMarkDownloaded()
        End If
      Case "Expenses"
        GetExpenses()
        Select Case msExportFormat
          Case "Peachtree"
            FormatExpensesPeachtree()
          Case "Quickbooks"
            FormatExpensesQuickbooks()
          Case "MYOB"
            FormatExpensesMYOB()
        End Select
        If miMarkDownloaded = 1 Then
          ExpensesMarkDownloaded()
        End If
      Case "Vouchers"
        GetVouchers()
        Select Case msExportFormat
          Case "Peachtree"
            FormatVouchersPeachtree()
          Case "Quickbooks"
            FormatVouchersQuickbooks()
          Case "MYOB"
            FormatVouchersMYOB()
        End Select
        If miMarkDownloaded = 1 Then
          VouchersMarkDownloaded()
        End If
      Case "Invoices"
        GetInvoices()
        Select Case msExportFormat
          Case "Peachtree"
            FormatInvoicesPeachtree()
          Case "Quickbooks"
            FormatInvoicesQuickbooks()
          Case "MYOB"
            FormatInvoicesMYOB()
        End Select
        If miMarkDownloaded = 1 Then
          InvoicesMarkDownloaded()
        End If
      Case "Customers"
        GetCustomers()
        Select Case msExportFormat
          Case "Peachtree"
            FormatCustomersPeachTree()
          Case "Quickbooks"
            FormatCustomersQuickbooks()
          Case "MYOB"
            FormatCustomersMYOB()
        End Select
        If miMarkDownloaded = 1 Then
          CustomersMarkDownloaded()
        End If
      Case "Vendors"
        GetVendors()
        Select Case msExportFormat
          Case "Peachtree"
            FormatVendorsPeachTree()
          Case "Quickbooks"
            FormatVendorsQuickbooks()
          Case "MYOB"
            FormatVendorsMYOB()
        End Select
        If miMarkDownloaded = 1 Then
          VendorsMarkDownloaded()
        End If
      ' GL balances use one comma-separated layout whatever ExportFormat says and are never marked
      ' downloaded; ExportFormat still picks the extension below.
      Case "GL Balances"
        GetGLBalances()
        FormatGLBalances()
    End Select

    ' The .csv and .iif formatters write header lines even with no data, so sb can be non-empty
    ' while mbHasRecords is False; this test keeps a header-only file from being written.
    If sb.Length > 0 And mbHasRecords = True Then
      Select Case msExportFormat
        Case "Quickbooks"
          ' The extension follows the format: .iif, .csv or .txt; SetName() adds the data-set
          ' prefix and a timestamp.
          msFileName = SetName("iif")
        Case "Peachtree"
          msFileName = SetName("csv")
        Case "MYOB"
          msFileName = SetName("txt")
      End Select
      ' StreamWriter(path) creates or overwrites the file with UTF-8 encoding; WriteLine adds one
      ' more line break after the buffer, which already ends with one.
      Dim sw As New System.IO.StreamWriter(msFolderPath & msFileName)
      sw.WriteLine(sb.ToString())
      sw.Close()
      sw = Nothing
    End If

  End Function

  ''' <summary>
  ''' Loads the company's GL accounts for FormatAccount(). It clears the DAL parameters, so it runs
  ''' only after the voucher or invoice detail has been fetched, as both IIF formatters do.
  ''' </summary>
  Private Sub GetAccounts()
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    dvAccounts = d.ExecuteDataView("sptGLAccountGetList")
  End Sub

	''' <summary>
	''' Customers are not limited by date; only the company and the include flag go to the
	''' procedure.
	''' </summary>
	Private Sub GetCustomers()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvHeader = d.ExecuteDataView("spvExport_Customers")
		mbHasRecords = d.Populated
  End Sub

	''' <summary>
	''' Called after formatting when MarkDownloaded is 1; the company key is the only parameter.
	''' </summary>
	Private Sub CustomersMarkDownloaded()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.ExecNonQuery("spvExport_CustomersMarkDownloaded")
  End Sub

	''' <summary>
	''' Same shape as GetCustomers(), run against the vendor procedure.
	''' </summary>
	Private Sub GetVendors()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvHeader = d.ExecuteDataView("spvExport_Vendors")
		mbHasRecords = d.Populated
  End Sub

	Private Sub VendorsMarkDownloaded()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.ExecNonQuery("spvExport_VendorsMarkDownloaded")
  End Sub

	''' <summary>
	''' Time rows are limited by the date range; u.DBValue converts each date string before it
	''' becomes a parameter.
	''' </summary>
	Private Sub GetTime()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvHeader = d.ExecuteDataView("spvExport_Time")
		mbHasRecords = d.Populated
  End Sub

	''' <summary>
	''' Receives the same date range as GetTime() but not the include flag.
	''' </summary>
	Private Sub TimeMarkDownloaded()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.ExecNonQuery("spvExport_TimeMarkDownloaded")
  End Sub

	''' <summary>
	''' Expense rows carry envelope fields that the IIF and .txt formatters group on, so one query
	''' serves both the grouping and the lines.
	''' </summary>
	Private Sub GetExpenses()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvHeader = d.ExecuteDataView("spvExport_Expenses")
		mbHasRecords = d.Populated
  End Sub

	Private Sub ExpensesMarkDownloaded()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.ExecNonQuery("spvExport_ExpensesMarkDownloaded")
  End Sub

	''' <summary>
	''' Header rows come first; the detail query runs only when headers exist, so dvDetail stays
	''' unset for an empty result and the formatters' mbHasRecords test keeps them from touching it.
	''' </summary>
	Private Sub GetVouchers()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvHeader = d.ExecuteDataView("spvExport_Voucher")
		mbHasRecords = d.Populated
		If d.Populated Then
			GetVoucherDetail()
		End If
  End Sub

	''' <summary>
	''' Fetches the lines of every voucher in the range in one query with the same parameters; the
	''' formatters then filter it by VoucherKey instead of querying once per voucher.
	''' </summary>
	Private Function GetVoucherDetail()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvDetail = d.ExecuteDataView("spvExport_VoucherDetail")
	End Function

	Private Function VouchersMarkDownloaded()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.ExecNonQuery("spvExport_VoucherMarkDownloaded")
  End Function

	''' <summary>
	''' Same two-step load as GetVouchers(): invoice headers first, then all invoice lines when any
	''' header came back.
	''' </summary>
	Private Function GetInvoices()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvHeader = d.ExecuteDataView("spvExport_Invoice")
		mbHasRecords = d.Populated
		If d.Populated Then
			GetInvoiceDetail()
		End If
  End Function

	''' <summary>
	''' All lines for the range arrive together; each formatter narrows them with an InvoiceKey
	''' filter per header.
	''' </summary>
	Private Function GetInvoiceDetail()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.AddParameter("@IncludeDownloaded", miIncludeDownloaded, 0, 0)
    dvDetail = d.ExecuteDataView("spvExport_InvoiceDetail")
	End Function

	Private Function InvoicesMarkDownloaded()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    d.ExecNonQuery("spvExport_InvoiceMarkDownloaded")
  End Function

	''' <summary>
	''' GL balances take the date range but no include flag, and have no detail query.
	''' </summary>
	Private Function GetGLBalances()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@StartDate", u.DBValue(mdteStartDate), 0, 0)
    d.AddParameter("@EndDate", u.DBValue(mdteEndDate), 0, 0)
    dvHeader = d.ExecuteDataView("spvExport_GLBalances")
		mbHasRecords = d.Populated
	End Function

#End Region

#Region " Output Formats "

	''' <summary>
	''' Writes a 23-column header, then one record per time row. Each record fills only the first 20
	''' columns, through Billing Status, and leaves out Unit Duration, Billing Amount and the
	''' description.
	''' </summary>
	Private Sub FormatTimePeachTree()
		sb.Append("Employee/Vendor")
		sb.Append(",Recorded by ID")
		sb.Append(",Ticket Number")
		sb.Append(",Ticket Date")
		sb.Append(",Has been used in Sales/Invoicing")
		sb.Append(",Invoice Number Used")
		sb.Append(",Activity Item ID")
		sb.Append(",Customer/Job/Adm")
		sb.Append(",Completed for ID")
		sb.Append(",Pay Level")
		sb.Append(",Has been used in Payroll")
		sb.Append(",Manual/Timed Option")
		sb.Append(",Start Time")
		sb.Append(",End Time")
		sb.Append(",Break")
		sb.Append(",Duration")
		sb.Append(",Internal Memo")
		sb.Append(",Billing Type")
		sb.Append(",Billing Rate")
		sb.Append(",Billing Status")
		sb.Append(",Unit Duration")
		sb.Append(",Billing Amount")
		sb.Append(",Ticket Description for Invoicing" & vbNewLine)

		If mbHasRecords = True Then
			For Each rHeader In dvHeader
				sb.Append("0," & rHeader("SystemID") & ",")
				' The ticket number goes through u.cGUID and loses its hyphens, so a GUID's
				' 36-character text form becomes 32 characters.
				sb.Append(Replace(u.cGUID(rHeader("TicketNumber")), "-", "") & ",")
				' FALSE fills Has been used in Sales/Invoicing, and the empty field after it is
				' Invoice Number Used.
				sb.Append(u.ToLocalDate(rHeader("WorkDate"), -1) & ",FALSE,,")
				sb.Append(AddQuotes(rHeader("ServiceCode")) & ",")
				' With a customer, Customer/Job/Adm gets 1 and the ID follows in Completed for ID;
				' without one it gets 3 and Completed for ID stays empty.
				If Not IsDBNull(rHeader("CustomerID")) Then
					sb.Append("1," & AddQuotes(rHeader("CustomerID")) & ",")
				Else
					sb.Append("3,,")
				End If
				' Fixed values for Pay Level, Has been used in Payroll and Manual/Timed Option,
				' then empty Start Time, End Time and Break, so the duration lands in the Duration
				' column.
				sb.Append("1,FALSE,1,,,,")
				' ActualHours becomes H:MM text through FormatHHMM, e.g. 1.5 gives 1:30; CStr
				' cannot convert a null field, so the procedure has to return a number here.
				sb.Append(FormatHHMM(CStr(rHeader("ActualHours"))) & ",")
        If Not IsDBNull(rHeader("Comments")) Then
          ' Internal double quotes become apostrophes and CR+LF pairs become spaces, so the memo
          ' stays one quoted field on one line; the 3 after it fills Billing Type.
          sb.Append("""" & AddQuotes(Replace(Replace(CStr(rHeader("Comments")), """", "'"), vbNewLine, " ")) & """,3,")
        Else
          sb.Append(",3,")
        End If
				' ActualRate fills Billing Rate; Billing Status is 1 for customer work and 2
				' otherwise, repeating the earlier CustomerID test.
				sb.Append(rHeader("ActualRate") & ",")
				If Not IsDBNull(rHeader("CustomerID")) Then
					sb.Append("1")
				Else
					sb.Append("2")
				End If
				sb.Append(vbNewLine)
			Next
		End If
  End Sub

	''' <summary>
	''' Writes a 16-column header, then one row per expense that fills or leaves empty all 16
	''' columns, ending with the ticket description.
	''' </summary>
	Private Sub FormatExpensesPeachtree()
		sb.Append("Employee/Vendor")
		sb.Append(",Recorded by ID")
		sb.Append(",Ticket Number")
		sb.Append(",Ticket Date")
		sb.Append(",Has been used in Sales/Invoicing")
		sb.Append(",Invoice Number Used")
		sb.Append(",Charge Item ID")
		sb.Append(",Customer/Job/Adm")
		sb.Append(",Completed for ID")
		sb.Append(",Reimbursable to Employee")
		sb.Append(",Internal Memo")
		sb.Append(",Billing Status")
		sb.Append(",Quantity")
		sb.Append(",Unit Price")
		sb.Append(",Billing Amount")
		sb.Append(",Ticket Description for Invoicing" & vbNewLine)

		If mbHasRecords = True Then
			For Each rHeader In dvHeader
				' Column 1 is 0 when the row's UserCompanyKey equals its CompanyKey and 1
				' otherwise; the comparison is made on the raw field values.
				If rHeader("UserCompanyKey") = rHeader("CompanyKey") Then
					sb.Append("0," & rHeader("SystemID") & ",")
				Else
					sb.Append("1," & rHeader("SystemID") & ",")
				End If
				sb.Append(Replace(u.cGUID(rHeader("TicketNumber")), "-", "") & ",")
				sb.Append(u.ToLocalDate(rHeader("ExpenseDate"), -1) & ",")
				sb.Append("FALSE,,")
				sb.Append(AddQuotes(rHeader("ExpenseID")) & ",")
				' Fixed values: 3 for Customer/Job/Adm, an empty Completed for ID, and TRUE for
				' Reimbursable to Employee.
				sb.Append("3,,TRUE,")
				' u.OverrideNull turns a null Comments into an empty string before the length
				' test, so a null memo and an empty one both leave Internal Memo blank.
				If Len(u.OverrideNull(rHeader("Comments"))) > 0 Then
          sb.Append("""" & AddQuotes(Replace(Replace(CStr(rHeader("Comments")), """", "'"), vbNewLine, " ")) & """,")
				Else
					sb.Append(",")
        End If
				' 2 fills Billing Status, Quantity and Unit Price stay empty, and ActualCost goes
				' to Billing Amount.
				sb.Append("2,,,")
				sb.Append(rHeader("ActualCost") & ",")
				' A non-empty description is quoted and cleaned like the memo; an empty one ends
				' the row right after the last comma.
				If Len(rHeader("Description")) > 0 Then
          sb.Append("""" & AddQuotes(Replace(Replace(CStr(rHeader("Description")), """", "'"), vbNewLine, " ")) & """")
        Else
          sb.Append("")
        End If
        sb.Append(vbNewLine)
      Next
    End If

  End Sub

  ''' <summary>
  ''' Writes a 36-column header, then one row per voucher line, with the voucher's header fields
  ''' repeated on every line. Vouchers without lines are skipped. The counter i rises once per
  ''' exported voucher and fills Transaction Number, so voucher A with two lines, B with none and C
  ''' with one give rows numbered 1, 1 and 2.
  ''' </summary>
  Private Sub FormatVouchersPeachtree()
    msExportString = ""
    Dim i As Integer = 0
    sb.Append("Vendor ID")
    sb.Append(",Invoice #")
    sb.Append(",Date")
    sb.Append(",Drop Ship")
    sb.Append(",Waiting on Bill")
    sb.Append(",Drop Ship Customer ID")
    sb.Append(",Ship to Invoice #")
    sb.Append(",Ship to Name")
    sb.Append(",Ship to Address-Line One")
    sb.Append(",Ship to Address-Line Two")
    sb.Append(",Ship to City")
    sb.Append(",Ship to State")
    sb.Append(",Ship to Zipcode")
    sb.Append(",Ship to Country")
    sb.Append(",Date Due")
    sb.Append(",Discount Date")
    sb.Append(",Discount Amount")
    sb.Append(",Accounts Payable Account")
    sb.Append(",Ship Via")
    sb.Append(",P.O. Note")
    sb.Append(",Note Prints After Line Items")
    sb.Append(",Beginning Balance Transaction")
    sb.Append(",Applied To Purchase Order")
    sb.Append(",Number of Distributions")
    sb.Append(",PO Number")
    sb.Append(",PO Distribution")
    sb.Append(",Quantity")
    sb.Append(",Item ID")
    sb.Append(",Description")
    sb.Append(",G/L Account")
    sb.Append(",Unit Price")
    sb.Append(",Amount")
    sb.Append(",Job ID")
    sb.Append(",Used for Reimbursable Expense")
    sb.Append(",Transaction Period")
    sb.Append(",Transaction Number" & vbNewLine)

    i = 0
    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        ' The key is concatenated into a DataView filter expression such as VoucherKey = 42, so it
        ' must render as a numeric literal.
        dvDetail.RowFilter = "VoucherKey = " & rHeader("VoucherKey")
        If dvDetail.Count > 0 Then
          i = i + 1
          For Each rDetail In dvDetail
            sb.Append(AddQuotes(rHeader("VendorID")) & ",")
            sb.Append(AddQuotes(rHeader("InvoiceNumber")) & ",")
            ' After the invoice date, FALSE fills Drop Ship and Waiting on Bill, and the run of
            ' commas leaves the nine drop-ship and ship-to columns empty up to Date Due.
            sb.Append(AddQuotes(u.ToLocalDate(rHeader("InvoiceDate"), -1)) & ",FALSE,FALSE,,,,,,,,,,")
            sb.Append(AddQuotes(u.ToLocalDate(rHeader("DueDate"), -1)) & ",,,")
            sb.Append(AddQuotes(rHeader("APAccount")) & ",,,,FALSE,FALSE,")
            ' The header's LineCount fills Number of Distributions; the rows actually written come
            ' from dvDetail, not from this count.
            sb.Append(rHeader("LineCount") & ",,,,,")
            ' Line descriptions are cut to 160 characters before quoting.
            sb.Append(AddQuotes(Left(u.OverrideNull(rDetail("ShortDescription")), 160)) & ",")
            sb.Append(AddQuotes(rDetail("ExpenseAccount")) & ",,")
            ' TotalCost fills Amount after an empty Unit Price; then Job ID stays empty, FALSE
            ' fills Used for Reimbursable Expense and Transaction Period stays empty.
            sb.Append(AddQuotes(rDetail("TotalCost")) & ",,FALSE,,")
            sb.Append(CStr(i) & vbNewLine)
          Next
        End If
      Next
    End If
  End Sub

	''' <summary>
	''' For each invoice that has lines, writes one row per line, then an optional Sales Tax row and
	''' an optional Advance Billing row. All rows of one invoice share Transaction Number i and the
	''' same Number of Distributions value.
	''' </summary>
	Private Sub FormatInvoicesPeachtree()
		Dim i As Integer = 0
		sb.Append("Customer ID")
		sb.Append(",Invoice #")
		sb.Append(",Date")
		sb.Append(",Quote")
		sb.Append(",Quote #")
    sb.Append(",Quote Good Thru Date")
    sb.Append(",Drop Ship")
		sb.Append(",Ship to Name")
		sb.Append(",Ship to Address-Line One")
		sb.Append(",Ship to Address-Line Two")
		sb.Append(",Ship to City")
		sb.Append(",Ship to State")
		sb.Append(",Ship to Zip code")
		sb.Append(",Ship to Country")
		sb.Append(",Customer PO")
		sb.Append(",Ship Via")
		sb.Append(",Ship Date")
		sb.Append(",Date Due")
		sb.Append(",Discount Amount")
		sb.Append(",Discount Date")
    sb.Append(",Displayed Terms")
    sb.Append(",Sales Representative ID")
    sb.Append(",Accounts Receivable Account")
    sb.Append(",Sales Tax Code")
    sb.Append(",Invoice Note")
    sb.Append(",Internal Note")
    sb.Append(",Note Prints After Line Items")
    sb.Append(",Beginning Balance Transaction")
    sb.Append(",Number of Distributions")
    sb.Append(",Apply To Sales Order")
    sb.Append(",Quantity")
    sb.Append(",SO Number")
    sb.Append(",Item ID")
    sb.Append(",SO Distribution")
    sb.Append(",Description")
    sb.Append(",G/L Account")
    sb.Append(",Unit Price")
    sb.Append(",Tax Type")
    sb.Append(",Amount")
    sb.Append(",Job ID")
    sb.Append(",Sales Tax Authority")
    sb.Append(",Transaction Period")
    sb.Append(",Transaction Number" & vbNewLine)

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        dvDetail.RowFilter = "InvoiceKey = " & rHeader("InvoiceKey")
        If dvDetail.Count > 0 Then
          i = i + 1
          ' fvLC counts distributions: the header's LineCount, plus one for a tax row and one for
          ' a retainer row. E.g. LineCount 3 with TaxableAmount 12.50 and no retainer gives 4,
          ' written on all four rows of that invoice.
          Dim fvLC As Integer
          fvLC = CInt(rHeader("LineCount"))
          If u.OverrideNull(rHeader("TaxableAmount"), 0, 2) > 0 Then
            fvLC = fvLC + 1
          End If
          If u.OverrideNull(rHeader("RetainerAmount"), 0, 2) > 0 Then
            fvLC = fvLC + 1
          End If
          For Each rDetail In dvDetail
            sb.Append(AddQuotes(rHeader("CustomerID")) & ",")
            sb.Append(AddQuotes(Trim(rHeader("InvoiceNumber"))) & ",")
            sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & ",")
            ' FALSE fills Quote, and the thirteen empty fields that follow run up to Date Due.
            sb.Append("FALSE,,,,,,,,,,,,,,")
            ' 0 fills Discount Amount, and the invoice date is reused as Discount Date.
            sb.Append(rHeader("DueDate") & ",0,")
            sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & ",")
            sb.Append(AddQuotes(rHeader("PaymentTerms")) & ",,")
            sb.Append(AddQuotes(rHeader("ARAccount")) & ",")
            sb.Append(AddQuotes(rHeader("SalesTaxID")) & ",,,FALSE,FALSE,")
            sb.Append(CStr(fvLC) & ",FALSE,,,,,")
            sb.Append(AddQuotes(rDetail("LineSubject")) & ",")
            sb.Append(AddQuotes(rDetail("SalesAccount")) & ",,")

            ' Tax Type is 1 for a line whose Taxable equals 1 and 2 for anything else.
            If rDetail("Taxable") = 1 Then
              sb.Append("1,")
            Else
              sb.Append("2,")
            End If

            ' Amounts are negated by putting a minus sign in front of the text, so a line total of
            ' 150.00 is written as -150.00.
            sb.Append("-" & u.OverrideNull(rDetail("TotalAmount")) & ",,,,")
            sb.Append(CStr(i) & vbNewLine)
          Next

          ' The tax row is one more distribution with description Sales Tax, the tax GL account,
          ' Tax Type 0, the negated TaxableAmount, and SalesTaxVendorID as Sales Tax Authority.
          If u.OverrideNull(rHeader("TaxableAmount"), 0, 2) > 0 Then
            sb.Append(AddQuotes(rHeader("CustomerID")) & ",")
            sb.Append(AddQuotes(Trim(rHeader("InvoiceNumber"))) & ",")
            sb.Append(AddQuotes(u.ToLocalDate(rHeader("InvoiceDate"), -1)) & ",")
            sb.Append("FALSE,,,,,,,,,,,,,,")
            sb.Append(AddQuotes(u.ToLocalDate(rHeader("DueDate"), -1)) & ",0,")
            sb.Append(AddQuotes(u.ToLocalDate(rHeader("InvoiceDate"), -1)) & ",")
            sb.Append(AddQuotes(rHeader("PaymentTerms")) & ",,")
            sb.Append(AddQuotes(rHeader("ARAccount")) & ",")
            sb.Append(AddQuotes(rHeader("SalesTaxID")) & ",,,FALSE,FALSE,")
            sb.Append(CStr(fvLC) & ",FALSE,,,,,")
            sb.Append("Sales Tax,")
            sb.Append(AddQuotes(rHeader("SalesTaxGLAccount")) & ",,0,")
            sb.Append("-" & rHeader("TaxableAmount") & ",,")
            sb.Append(AddQuotes(rHeader("SalesTaxVendorID")) & ",,")
            sb.Append(CStr(i) & vbNewLine)
          End If

          ' The retainer row uses description Advance Billing, the AdvBillGLAccount and Tax Type
          ' 2, and takes its Amount from DiscountAmount with no minus sign.
          If u.OverrideNull(rHeader("RetainerAmount"), 0, 2) > 0 Then
            sb.Append(AddQuotes(rHeader("CustomerID")) & ",")
            sb.Append(AddQuotes(Trim(rHeader("InvoiceNumber"))) & ",")
            sb.Append(rHeader("InvoiceDate") & ",")
            sb.Append("FALSE,,,,,,,,,,,,,,")
            sb.Append(AddQuotes(u.ToLocalDate(rHeader("DueDate"), -1) & ",0,"))
            sb.Append(AddQuotes(u.ToLocalDate(rHeader("InvoiceDate"), -1) & ","))
            sb.Append(AddQuotes(rHeader("PaymentTerms")) & ",,")
            sb.Append(AddQuotes(rHeader("ARAccount")) & ",")
            sb.Append(AddQuotes(rHeader("SalesTaxID")) & ",,,FALSE,FALSE,")
            sb.Append(CStr(fvLC) & ",FALSE,,,,,")
            sb.Append("Advance Billing,")
            sb.Append(AddQuotes(rHeader("AdvBillGLAccount")) & ",,")
            sb.Append("2,")
            sb.Append(AddQuotes(rHeader("DiscountAmount")) & ",,,,")
            sb.Append(CStr(i) & vbNewLine)
          End If
        End If

      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes the customer header, then one row per customer with ID, name, FALSE for Prospect and
  ''' Inactive, contact, bill-to address, telephone, fax and G/L Sales Account; every other column
  ''' is left empty.
  ''' </summary>
  Private Sub FormatCustomersPeachTree()
    sb.Append("Customer ID")
    sb.Append(",Customer Name")
    sb.Append(",Prospect")
    sb.Append(",Inactive")
    sb.Append(",Contact")
    sb.Append(",Bill to Address-Line One")
    sb.Append(",Bill to Address-Line Two")
    sb.Append(",Bill to City")
    sb.Append(",Bill to State")
    sb.Append(",Bill to Zip")
    sb.Append(",Bill to Country")
    sb.Append(",Bill to Sales Tax Code")
    sb.Append(",Ship to Name 1")
    sb.Append(",Ship to Address 1-Line One")
    sb.Append(",Ship to Address 1-Line Two")
    sb.Append(",Ship to City 1")
    sb.Append(",Ship to State 1")
    sb.Append(",Ship to Zipcode 1")
    sb.Append(",Ship to Country 1")
    sb.Append(",Ship to Sales Tax Code 1")
    sb.Append(",Customer Type")
    sb.Append(",Telephone 1")
    sb.Append(",Telephone 2")
    sb.Append(",Fax Number")
    sb.Append(",Customer E-mail")
    sb.Append(",Sales Representative ID")
    sb.Append(",G/L Sales Account")
    sb.Append(",Open Purchase Order Number")
    sb.Append(",Ship Via")
    sb.Append(",Resale Number")
    sb.Append(",Pricing Level")
    sb.Append(",Use Standard Terms")
    sb.Append(",C.O.D. Terms")
    sb.Append(",Prepaid Terms")
    sb.Append(",Terms Type")
    sb.Append(",Due Days")
    sb.Append(",Discount Days")
    sb.Append(",Discount Percent")
    sb.Append(",Credit Limit")
    sb.Append(",Charge Finance Charges")
    sb.Append(",Due Month End Terms")
    sb.Append(",Second Contact")
    sb.Append(",Lawn Care Srvc?")
    sb.Append(",Monthly Service?")
    sb.Append(",Qtrly Mailing?")
    sb.Append(",Referral")
    sb.Append(",Customer Since Date")
    sb.Append(",Last Statement Date")
    sb.Append(",Customer Web Site" & vbNewLine)

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        sb.Append(AddQuotes(rHeader("CustomerID")) & ",")
        sb.Append(AddQuotes(rHeader("CompanyName")) & ",")
        sb.Append("FALSE,FALSE,")
        ' Contact is first and last name joined by a space, quoted together if the joined text
        ' contains a comma.
        sb.Append(AddQuotes(rHeader("PrimaryContactFirstName") & " " & rHeader("PrimaryContactLastName")) & ",")
        sb.Append(AddQuotes(rHeader("BAddress1")) & ",")
        sb.Append(AddQuotes(rHeader("BAddress2")) & ",")
        sb.Append(AddQuotes(rHeader("BCity")) & ",")
        sb.Append(AddQuotes(rHeader("BState")) & ",")
        sb.Append(AddQuotes(rHeader("BPostalCode")) & ",")
        sb.Append(AddQuotes(rHeader("BCountry")) & ",")
        ' Ten commas leave Bill to Sales Tax Code through Customer Type empty, so Phone lands in
        ' Telephone 1.
        sb.Append(",,,,,,,,,,")
        ' Telephone 2 stays empty, fax fills Fax Number, and e-mail and sales rep stay empty
        ' before the G/L Sales Account.
        sb.Append(AddQuotes(rHeader("Phone")) & ",," & AddQuotes(rHeader("Fax")) & ",,,")
        sb.Append(AddQuotes(rHeader("DefaultSalesAccount")) & ",")
        ' The remaining columns, from Open Purchase Order Number to Customer Web Site, are written
        ' empty.
        sb.Append(",,,,,,,,,,,,,,,,,,,,,")
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Vendor rows follow the customer pattern with the vendor address columns; every row gets the
  ''' literal 62000 in the G/L Purchase Account column.
  ''' </summary>
  Private Sub FormatVendorsPeachTree()
    sb.Append("Vendor ID")
    sb.Append(",Vendor Name")
    sb.Append(",Inactive")
    sb.Append(",Contact")
    sb.Append(",Address-Line One")
    sb.Append(",Address-Line Two")
    sb.Append(",City")
    sb.Append(",State")
    sb.Append(",Zip")
    sb.Append(",Country")
    sb.Append(",Vend Type")
    sb.Append(",1099 Type")
    sb.Append(",Telephone 1")
    sb.Append(",Telephone 2")
    sb.Append(",Fax Number")
    sb.Append(",Vendor E-mail")
    sb.Append(",Vendor Web Site")
    sb.Append(",G/L Purchase Account")
    sb.Append(",Tax ID Number")
    sb.Append(",Account Number")
    sb.Append(",Ship Via")
    sb.Append(",Use Standard Terms")
    sb.Append(",C.O.D. Terms")
    sb.Append(",Prepaid Terms")
    sb.Append(",Terms Type")
    sb.Append(",Due Days")
    sb.Append(",Discount Days")
    sb.Append(",Discount Percent")
    sb.Append(",Credit Limit")
    sb.Append(",Due Month End Terms")
    sb.Append(",Office Manager")
    sb.Append(",Account Rep")
    sb.Append(",Special Note")
    sb.Append(",COD Only")
    sb.Append(",Offers Delivery")
    sb.Append(",Vendor Since Date" & vbNewLine)

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        sb.Append(AddQuotes(rHeader("VendorID")) & ",")
        sb.Append(AddQuotes(rHeader("CompanyName")) & ",")
        sb.Append("FALSE,")
        sb.Append(AddQuotes(rHeader("PrimaryContactFirstName") & " " & rHeader("PrimaryContactLastName")) & ",")
        sb.Append(AddQuotes(rHeader("Address1")) & ",")
        sb.Append(AddQuotes(rHeader("Address2")) & ",")
        sb.Append(AddQuotes(rHeader("City")) & ",")
        sb.Append(AddQuotes(rHeader("State")) & ",")
        sb.Append(AddQuotes(rHeader("PostalCode")) & ",")
        sb.Append(AddQuotes(rHeader("Country")) & ",")
        ' Vend Type and 1099 Type stay empty and Telephone 1 gets 0, which places Phone under
        ' Telephone 2 and Fax under Fax Number.
        sb.Append(",,0,")
        sb.Append(AddQuotes(rHeader("Phone")) & "," & AddQuotes(rHeader("Fax")) & ",,,")
        ' 62000 lands in G/L Purchase Account after the empty e-mail and web site columns; the
        ' rest of the row is blank.
        sb.Append("62000,")
        sb.Append(",,,,,,,,,,,,,,,,")
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes one tab-delimited header line starting with !TIMERHDR, then one TIMEACT line per time
  ''' row with date, customer, SystemID, H:MM duration, note and billing status.
  ''' </summary>
  Private Sub FormatTimeQuickbooks()
    sb.Append("!TIMERHDR" & vbTab)
    sb.Append("DATE" & vbTab)
    sb.Append("JOB" & vbTab)
    sb.Append("EMP" & vbTab)
    sb.Append("DURATION" & vbTab)
    sb.Append("NOTE" & vbTab)
    sb.Append("BILLINGSTATUS" & vbNewLine)

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        Dim sDate As String
        sb.Append("TIMEACT" & vbTab)
        ' A null WorkDate becomes "" before u.ToSystemDate reformats it; this branch uses
        ' ToSystemDate where the other formatters use ToLocalDate.
        sDate = u.OverrideNull(rHeader("WorkDate"), "")
        sDate = u.ToSystemDate(sDate, "", 1033)
        sb.Append(sDate & vbTab)
        sb.Append(u.OverrideNull(rHeader("CustomerID")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("SystemID")) & vbTab)

        sb.Append(FormatHHMM(u.OverrideNull(rHeader("ActualHours"))) & vbTab)
        ' Notes are cut to 1000 characters and each CR+LF becomes the two characters \n, which
        ' keeps every record on one physical line.
        sb.Append(Replace(Left(u.OverrideNull(rHeader("Comments")), 1000), vbNewLine, "\n") & vbTab)

        ' BILLINGSTATUS is 1 when CustomerID has text and 0 otherwise; because the test is on
        ' length, an empty-string ID counts as no customer.
        If Len(u.OverrideNull(rHeader("CustomerID"))) > 0 Then
          sb.Append("1" & vbNewLine)
        Else
          sb.Append("0" & vbNewLine)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes the !TRNS, !SPL and !ENDTRNS header lines, then groups expense rows into bills by
  ''' ExpenseEnvelopeKey. Grouping only compares each row with the one before it, so the procedure
  ''' must return rows ordered by envelope for each envelope to open exactly one TRNS.
  ''' </summary>
  Private Sub FormatExpensesQuickbooks()
    'Begin Header 

    sb.Append("!TRNS" & vbTab)
    sb.Append("TRNSID" & vbTab)
    sb.Append("TRNSTYPE" & vbTab)
    sb.Append("DATE" & vbTab)
    sb.Append("ACCNT" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("AMOUNT" & vbTab)
    sb.Append("DOCNUM" & vbTab)
    sb.Append("CLEAR" & vbTab)
    sb.Append("CLEAR" & vbTab)
    sb.Append("TOPRINT" & vbTab)
    sb.Append("DUEDATE" & vbNewLine)

    sb.Append("!SPL" & vbTab)
    sb.Append("SPLID" & vbTab)
    sb.Append("TRNSTYPE" & vbTab)
    sb.Append("DATE" & vbTab)
    sb.Append("ACCNT" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("AMOUNT" & vbTab)
    sb.Append("MEMO" & vbTab)
    sb.Append("CLEAR" & vbNewLine)

    sb.Append("!ENDTRNS" & vbNewLine)

    'End Header 

    If mbHasRecords = True Then
      Dim iCount, Index As Integer
      Index = 0
      For Each rHeader In dvHeader
        ' Index starts at 0, so the first row opens a TRNS line unless its envelope key is 0. A
        ' TRNS carries the AP account, SystemID as NAME, the negated envelope total and the
        ' envelope number, with both dates set to Today.
        If rHeader("ExpenseEnvelopeKey") <> Index Then
          iCount = iCount + 1
          sb.Append("TRNS" & vbTab)
          sb.Append("" & vbTab)
          sb.Append("BILL" & vbTab)
          sb.Append(Today & vbTab)
          sb.Append(u.OverrideNull(rHeader("APAccount")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("SystemID")) & vbTab)
          sb.Append("-" & u.OverrideNull(rHeader("EnvelopeTotal")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("EnvelopeNumber")) & vbTab)
          sb.Append("N" & vbTab)
          sb.Append("N" & vbTab)
          sb.Append("Y" & vbTab)
          sb.Append(Today & vbNewLine)
        End If
        ' Index remembers this row's envelope for the comparison on the next row.
        Index = rHeader("ExpenseEnvelopeKey")
        iCount = iCount + 1
        ' Each expense becomes one SPL line to its expense GL account with the positive
        ' ActualCost, and an ENDTRNS follows every SPL, so an envelope with two expenses gives
        ' TRNS, SPL, ENDTRNS, SPL, ENDTRNS.
        sb.Append("SPL" & vbTab)
        sb.Append("" & vbTab)
        sb.Append("BILL" & vbTab)
        sb.Append(Today & vbTab)
        sb.Append(u.OverrideNull(rHeader("ExpenseGLAccount")) & vbTab)
        sb.Append("" & vbTab)
        sb.Append(u.OverrideNull(rHeader("ActualCost")) & vbTab)
        sb.Append(Replace(Left(u.OverrideNull(rHeader("Description")), 1000), vbNewLine, "\n") & vbTab)
        sb.Append("N" & vbNewLine)
        sb.Append("ENDTRNS" & vbNewLine)

      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes one bill per voucher that has lines: a TRNS line to the AP account with the negated
  ''' total, one SPL line per voucher line, then ENDTRNS.
  ''' </summary>
  Private Sub FormatVouchersQuickbooks()
    Dim i As Short
    msExportString = ""
    ' Loads the account list that FormatAccount() needs; this also clears the DAL parameters,
    ' which no longer matters because dvDetail is already loaded.
    GetAccounts()
    sb.Append("!TRNS" & vbTab)
    sb.Append("TRNSID" & vbTab)
    sb.Append("TRNSTYPE" & vbTab)
    sb.Append("DATE" & vbTab)
    sb.Append("ACCNT" & vbTab)
    sb.Append("CLASS" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("AMOUNT" & vbTab)
    sb.Append("DOCNUM" & vbTab)
    sb.Append("CLEAR" & vbTab)
    sb.Append("TOPRINT" & vbTab)
    sb.Append("DUEDATE" & vbNewLine)

    sb.Append("!SPL" & vbTab)
    sb.Append("SPLID" & vbTab)
    sb.Append("TRNSTYPE" & vbTab)
    sb.Append("DATE" & vbTab)
    sb.Append("ACCNT" & vbTab)
    sb.Append("CLASS" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("AMOUNT" & vbTab)
    sb.Append("MEMO" & vbTab)
    sb.Append("CLEAR" & vbNewLine)
    sb.Append("!ENDTRNS" & vbNewLine)

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        ' A voucher whose filter matches no lines produces no bill at all.
        dvDetail.RowFilter = "VoucherKey = " & rHeader("VoucherKey")
        If dvDetail.Count > 0 Then
          i = i + 1
          sb.Append("TRNS" & vbTab)
          sb.Append("" & vbTab)
          sb.Append("BILL" & vbTab)
          sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab)
          sb.Append(FormatAccount(rHeader("ParentAccountKey"), u.OverrideNull(rHeader("APAccount"))) & vbTab)
          sb.Append(u.OverrideNull(rHeader("ClassID")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("VendorID")) & vbTab)
          ' The bill side is negative and the lines positive, so a TotalCost of 300 with lines of
          ' 100 and 200 nets the transaction to zero.
          sb.Append("-" & u.OverrideNull(rHeader("TotalCost")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("InvoiceNumber")) & vbTab)
          sb.Append("N" & vbTab)
          sb.Append("Y" & vbTab)
          sb.Append(u.ToLocalDate(rHeader("DueDate"), -1) & vbNewLine)
          For Each rDetail In dvDetail
            i = i + 1
            sb.Append("SPL" & vbTab)
            sb.Append("" & vbTab)
            sb.Append("BILL" & vbTab)
            sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab)
            ' Line accounts get the same parent prefix through FormatAccount(); the NAME column
            ' stays empty on lines.
            sb.Append(u.OverrideNull(FormatAccount(rDetail("ParentAccountKey"), u.OverrideNull(rDetail("ExpenseAccount")))) & vbTab)
            sb.Append(u.OverrideNull(rDetail("ClassID")) & vbTab)
            sb.Append("" & vbTab)
            sb.Append(u.OverrideNull(rDetail("TotalCost")) & vbTab)
            sb.Append(Replace(Left(u.OverrideNull(rDetail("ShortDescription")), 1000), vbNewLine, "\n") & vbTab)
            sb.Append("N" & vbNewLine)
          Next
          sb.Append("ENDTRNS" & vbNewLine)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Builds an account name in Parent:Child form. With no parent key the account comes back as is;
  ''' an empty account gives "" even when a parent exists; otherwise the parent is looked up in
  ''' dvAccounts by GLAccountKey. Example: a parent row with AccountNumber 6000 and account 6010
  ''' give 6000:6010. When the list is not loaded or has no match, the child alone is returned.
  ''' </summary>
  Private Function FormatAccount(ByVal ParentAccountKey As Object, ByVal AccountNumber As String) As String
    If IsDBNull(ParentAccountKey) Then
      Return AccountNumber
    Else
      If IsNothing(AccountNumber) Then
        Return ""
      ElseIf AccountNumber.Length = 0 Then
        Return ""
      Else
        If Not IsNothing(dvAccounts) Then
          ' Sets a lasting filter on the shared dvAccounts; each call overwrites it, so the view's
          ' rows change between calls.
          dvAccounts.RowFilter = "GLAccountKey = " & ParentAccountKey
          If dvAccounts.Count > 0 Then
            Return dvAccounts(0)!AccountNumber & ":" & AccountNumber
          Else
            Return AccountNumber
          End If
        Else
          Return AccountNumber
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' Writes one IIF invoice per invoice that has lines: a TRNS line with billing address, AR
  ''' account and positive total, one negated SPL per line, one sales-tax SPL, and ENDTRNS. Retainer
  ''' credit memos are built separately in sExport and appended after all invoices under their own
  ''' header block.
  ''' </summary>
  Private Sub FormatInvoicesQuickbooks()
    Dim i As Short
    msExportString = ""
    GetAccounts()
    sb.Append("!TRNS" & vbTab)
    sb.Append("TRNSTYPE" & vbTab)
    sb.Append("ADDR1" & vbTab)
    sb.Append("ADDR2" & vbTab)
    sb.Append("ADDR3" & vbTab)
    sb.Append("ADDR4" & vbTab)
    sb.Append("DATE" & vbTab)
    sb.Append("ACCNT" & vbTab)
    sb.Append("CLASS" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("AMOUNT" & vbTab)
    sb.Append("DOCNUM" & vbTab)
    sb.Append("MEMO" & vbTab)
    sb.Append("CLEAR" & vbTab)
    sb.Append("TOPRINT" & vbTab)
    sb.Append("NAMEISTAXABLE" & vbTab)
    sb.Append("TERMS" & vbTab)
    sb.Append("DUEDATE" & vbNewLine)

    sb.Append("!SPL" & vbTab)
    sb.Append("TRNSTYPE" & vbTab)
    sb.Append("DATE" & vbTab)
    sb.Append("ACCNT" & vbTab)
    sb.Append("CLASS" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("AMOUNT" & vbTab)
    sb.Append("DOCNUM" & vbTab)
    sb.Append("MEMO" & vbTab)
    sb.Append("CLEAR" & vbTab)
    sb.Append("TAXABLE" & vbTab)
    sb.Append("INVITEM" & vbTab)
    sb.Append("EXTRA" & vbNewLine)

    sb.Append("!ENDTRNS" & vbNewLine)

    If mbHasRecords = True Then
      Dim sExport As String
      For Each rHeader In dvHeader
        dvDetail.RowFilter = "InvoiceKey = " & rHeader("InvoiceKey")
        If dvDetail.Count > 0 Then
          i = i + 1
          sb.Append("TRNS" & vbTab)
          sb.Append("INVOICE" & vbTab)
          sb.Append(u.OverrideNull(rHeader("BAddress1")) & vbTab)
          ' ADDR2 to ADDR4 are packed upward: Address2 and Address3 are used only when non-empty,
          ' the City, State Zip line follows them, and extra tabs make exactly three columns used
          ' every time. With neither present, the city line sits in ADDR2 and ADDR3 and ADDR4 stay
          ' empty.
          If u.OverrideNull(rHeader("BAddress2")).Length = 0 Then
            If u.OverrideNull(rHeader("BAddress3")).Length = 0 Then
              sb.Append(u.OverrideNull(rHeader("BCity")) & ", " & u.OverrideNull(rHeader("BState")) & " " & u.OverrideNull(rHeader("BPostalCode")) & vbTab & vbTab & vbTab)
            Else
              sb.Append(u.OverrideNull(rHeader("BAddress3")) & vbTab)
              sb.Append(u.OverrideNull(rHeader("BCity")) & ", " & u.OverrideNull(rHeader("BState")) & " " & u.OverrideNull(rHeader("BPostalCode")) & vbTab & vbTab)
            End If
          Else
            sb.Append(u.OverrideNull(rHeader("BAddress2")) & vbTab)
            If u.OverrideNull(rHeader("BAddress3")).Length = 0 Then
              sb.Append(u.OverrideNull(rHeader("BCity")) & ", " & u.OverrideNull(rHeader("BState")) & " " & u.OverrideNull(rHeader("BPostalCode")) & vbTab & vbTab)
            Else
              sb.Append(u.OverrideNull(rHeader("BAddress3")) & vbTab)
              sb.Append(u.OverrideNull(rHeader("BCity")) & ", " & u.OverrideNull(rHeader("BState")) & " " & u.OverrideNull(rHeader("BPostalCode")) & vbTab)
            End If
          End If
          sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab)
          ' The AR account gets its parent prefix from FormatAccount(), using the header's
          ' ParentAccountKey.
          sb.Append(FormatAccount(rHeader("ParentAccountKey"), u.OverrideNull(rHeader("ARAccount"))) & vbTab)
          sb.Append(u.OverrideNull(rHeader("ClassID")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("CustomerID")) & vbTab)
          ' The invoice total is positive here while every SPL amount is negated, so the
          ' transaction balances when TotalAmount equals the line totals plus tax.
          sb.Append(u.OverrideNull(rHeader("TotalAmount")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("InvoiceNumber")) & vbTab)
          sb.Append(Replace(Left(u.OverrideNull(rHeader("HeaderComment")), 1000), vbNewLine, "\n") & vbTab)
          sb.Append("N" & vbTab)
          sb.Append("Y" & vbTab)
          sb.Append("Y" & vbTab)
          sb.Append(u.OverrideNull(rHeader("PaymentTerms")) & vbTab)
          sb.Append(u.ToLocalDate(rHeader("DueDate"), -1) & vbNewLine)

          For Each rDetail In dvDetail
            i = i + 1
            sb.Append("SPL" & vbTab)
            sb.Append("INVOICE" & vbTab)
            sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab)
            sb.Append(FormatAccount(rDetail("ParentAccountKey"), u.OverrideNull(rDetail("BISalesAccount"))) & vbTab)
            sb.Append(u.OverrideNull(rDetail("ClassID")) & vbTab)
            sb.Append("" & vbTab)
            ' Line amounts are read with null as 0 and multiplied by -1, so 150 becomes -150.
            Dim tmpAmt As Double = u.OverrideNull(rDetail("TotalAmount"), 0, 2) * -1
            sb.Append(tmpAmt.ToString & vbTab)
            sb.Append(u.OverrideNull(rHeader("InvoiceNumber")) & vbTab)
            sb.Append(Replace(Left(u.OverrideNull(rDetail("LineSubject")), 1000), vbNewLine, "\n") & vbTab)
            sb.Append("N" & vbTab)
            If u.OverrideNull(rDetail("Taxable"), 0) = 1 Then
              sb.Append("Y" & vbTab)
            Else
              sb.Append("N" & vbTab)
            End If
            ' INVITEM takes WorkTypeID or, when that is null, the header's AdvBillItemID; the
            ' trailing tab leaves EXTRA empty.
            sb.Append(u.OverrideNull(rDetail("WorkTypeID"), u.OverrideNull(rHeader("AdvBillItemID"))) & vbTab & vbNewLine)
          Next

          ' One sales-tax SPL is written for every invoice, with amount 0 when TaxableAmount is
          ' null or zero, INVITEM set to SalesTaxID and EXTRA set to AUTOSTAX.
          i = i + 1
          sb.Append("SPL" & vbTab)
          sb.Append("INVOICE" & vbTab)
          sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab)
          sb.Append(FormatAccount(rHeader("ParentAccountKey"), u.OverrideNull(rHeader("SalesTaxGLAccount"))) & vbTab)
          sb.Append(u.OverrideNull(rHeader("ClassID")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("SalesTaxVendorID")) & vbTab)
          Dim tmpTaxAmt As Double = u.OverrideNull(rHeader("TaxableAmount"), 0, 2) * -1
          sb.Append(tmpTaxAmt.ToString & vbTab)
          sb.Append(u.OverrideNull(rHeader("InvoiceNumber")) & vbTab)
          sb.Append("Sales Tax" & vbTab)
          sb.Append("N" & vbTab)
          sb.Append("N" & vbTab)
          sb.Append(u.OverrideNull(rHeader("SalesTaxID")) & vbTab)
          sb.Append("AUTOSTAX" & vbNewLine)
          sb.Append("ENDTRNS" & vbNewLine)

          ' A positive RetainerAmount adds a credit memo to sExport rather than sb, because its
          ' columns differ from the invoice block. Its document number is the invoice number plus
          ' -AB, e.g. 1042-AB; the TRNS carries the negated retainer against AR and the first SPL
          ' the positive amount against AdvBillGLAccount.
          If u.OverrideNull(rHeader("RetainerAmount"), 0, 2) > 0 Then
            Dim tmpRetAmt As Double = u.OverrideNull(rHeader("RetainerAmount"), 0, 2) * -1
            'AB Trans
            sExport &= "TRNS" & vbTab & "CREDIT MEMO" & vbTab _
              & u.OverrideNull(rHeader("InvoiceDate")) & vbTab _
              & u.OverrideNull(rHeader("InvoiceNumber")) & "-AB" & vbTab _
              & FormatAccount(rHeader("ParentAccountKey"), u.OverrideNull(rHeader("ARAccount"))) & vbTab _
              & u.OverrideNull(rHeader("CustomerID")) & vbTab _
              & tmpRetAmt.ToString & vbNewLine

            sExport &= "SPL" & vbTab & "CREDIT MEMO" & vbTab _
              & u.OverrideNull(rHeader("InvoiceDate")) & vbTab _
              & u.OverrideNull(rHeader("InvoiceNumber")) & "-AB" & vbTab _
              & FormatAccount(rHeader("ParentAccountKey"), u.OverrideNull(rHeader("AdvBillGLAccount"))) & vbTab _
              & u.OverrideNull(rHeader("CustomerID")) & vbTab _
              & u.OverrideNull(rHeader("RetainerAmount")) & vbTab _
              & u.OverrideNull(rHeader("AdvBillItemID")) & vbTab & vbTab _
              & "Advanced Billing" & vbNewLine

            ' The last SPL leaves ACCNT, NAME, AMOUNT and INVITEM empty and puts AUTOSTAX in
            ' EXTRA.
            sExport &= "SPL" & vbTab & "CREDIT MEMO" & vbTab _
              & u.OverrideNull(rHeader("InvoiceDate")) & vbTab _
              & u.OverrideNull(rHeader("InvoiceNumber")) & "-AB" & vbTab _
              & vbTab & vbTab & vbTab & vbTab & "AUTOSTAX" & vbTab & vbNewLine

            sExport &= "ENDTRNS" & vbNewLine
          End If
        End If
      Next
      ' This second header block matches the credit-memo columns: DATE, DOCNUM, ACCNT, NAME and
      ' AMOUNT, plus INVITEM, EXTRA and MEMO on SPL lines.
      Dim msHeader As String
      msHeader = "!TRNS" & vbTab
      msHeader &= "TRNSTYPE" & vbTab
      msHeader &= "DATE" & vbTab
      msHeader &= "DOCNUM" & vbTab
      msHeader &= "ACCNT" & vbTab
      msHeader &= "NAME" & vbTab
      msHeader &= "AMOUNT" & vbNewLine

      msHeader &= "!SPL" & vbTab
      msHeader &= "TRNSTYPE" & vbTab
      msHeader &= "DATE" & vbTab
      msHeader &= "DOCNUM" & vbTab
      msHeader &= "ACCNT" & vbTab
      msHeader &= "NAME" & vbTab
      msHeader &= "AMOUNT" & vbTab
      msHeader &= "INVITEM" & vbTab
      msHeader &= "EXTRA" & vbTab
      msHeader &= "MEMO" & vbNewLine

      msHeader &= "!ENDTRNS" & vbNewLine
      ' The block and its credit memos are appended only when at least one invoice had a retainer.
      If Len(sExport) > 0 Then
        sb.Append(msHeader & sExport)
      End If
    End If
  End Sub

  ''' <summary>
  ''' One CUST line per customer. BADDR2 holds Address2 when present and the City, State Zip line
  ''' otherwise, and BADDR3 takes the city line or stays empty. TAXABLE is always N.
  ''' </summary>
  Private Sub FormatCustomersQuickbooks()
    sb.Append("!CUST" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("BADDR1" & vbTab)
    sb.Append("BADDR2" & vbTab)
    sb.Append("BADDR3" & vbTab)
    sb.Append("PHONE1" & vbTab)
    sb.Append("FAXNUM" & vbTab)
    sb.Append("CONT1" & vbTab)
    sb.Append("TAXABLE" & vbTab)
    sb.Append("COMPANYNAME" & vbTab)
    sb.Append("FIRSTNAME" & vbTab)
    sb.Append("LASTNAME" & vbNewLine)

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        sb.Append("CUST" & vbTab)
        sb.Append(u.OverrideNull(rHeader("CustomerID")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("BAddress1")) & vbTab)
        If Len(u.OverrideNull(rHeader("BAddress2"))) > 0 Then
          sb.Append(u.OverrideNull(rHeader("BAddress2")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("BCity")) & ", " & u.OverrideNull(rHeader("BState")) & " " & u.OverrideNull(rHeader("BPostalCode")) & vbTab)
        Else
          sb.Append(u.OverrideNull(rHeader("BCity")) & ", " & u.OverrideNull(rHeader("BState")) & " " & u.OverrideNull(rHeader("BPostalCode")) & vbTab)
          sb.Append("" & vbTab)
        End If
        sb.Append(u.OverrideNull(rHeader("Phone")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("Fax")) & vbTab)
        ' CONT1 is first and last name joined by a space; FIRSTNAME and LASTNAME are also written
        ' separately at the end.
        sb.Append(u.OverrideNull(rHeader("PrimaryContactFirstName")) & " " & u.OverrideNull(rHeader("PrimaryContactLastName")) & vbTab)
        sb.Append("N" & vbTab)
        sb.Append(u.OverrideNull(rHeader("CompanyName")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("PrimaryContactFirstName")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("PrimaryContactLastName")) & vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Same layout as the customer lines, without the TAXABLE column and using the vendor address
  ''' fields.
  ''' </summary>
  Private Sub FormatVendorsQuickbooks()
    sb.Append("!VEND" & vbTab)
    sb.Append("NAME" & vbTab)
    sb.Append("BADDR1" & vbTab)
    sb.Append("BADDR2" & vbTab)
    sb.Append("BADDR3" & vbTab)
    sb.Append("PHONE1" & vbTab)
    sb.Append("FAXNUM" & vbTab)
    sb.Append("CONT1" & vbTab)
    sb.Append("COMPANYNAME" & vbTab)
    sb.Append("FIRSTNAME" & vbTab)
    sb.Append("LASTNAME" & vbNewLine)

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        sb.Append("VEND" & vbTab)
        sb.Append(u.OverrideNull(rHeader("VendorID")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("Address1")) & vbTab)
        If Len(u.OverrideNull(rHeader("Address2"))) > 0 Then
          sb.Append(u.OverrideNull(rHeader("Address2")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("City")) & ", " & u.OverrideNull(rHeader("State")) & " " & u.OverrideNull(rHeader("PostalCode")) & vbTab)
        Else
          sb.Append(u.OverrideNull(rHeader("City")) & ", " & u.OverrideNull(rHeader("State")) & " " & u.OverrideNull(rHeader("PostalCode")) & vbTab)
          sb.Append("" & vbTab)
        End If
        sb.Append(u.OverrideNull(rHeader("Phone")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("Fax")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("PrimaryContactFirstName")) & " " & u.OverrideNull(rHeader("PrimaryContactLastName")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("CompanyName")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("PrimaryContactFirstName")) & vbTab)
        sb.Append(u.OverrideNull(rHeader("PrimaryContactLastName")) & vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Produces the same comma-separated record as the .csv time layout, but with no header line and
  ''' without passing ServiceCode or CustomerID through AddQuotes.
  ''' </summary>
  Private Sub FormatTimeMYOB()
    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        sb.Append("0," & rHeader("SystemID") & ",")
        sb.Append(Replace(u.cGUID(rHeader("TicketNumber")), "-", "") & ",")
        sb.Append(u.ToLocalDate(rHeader("WorkDate"), -1) & ",FALSE,,")
        sb.Append(rHeader("ServiceCode") & ",")
        If Not IsDBNull(rHeader("CustomerID")) Then
          sb.Append("1," & rHeader("CustomerID") & ",")
        Else
          sb.Append("3,,")
        End If
        sb.Append("1,FALSE,1,,,,")
        sb.Append(FormatHHMM(CStr(rHeader("ActualHours"))) & ",")
        If Not IsDBNull(rHeader("Comments")) Then
          ' Comments are checked for null and cleaned the same way: quotes become apostrophes and
          ' CR+LF becomes a space.
          sb.Append("""" & Replace(Replace(u.OverrideNull(rHeader("Comments")), """", "'"), vbNewLine, " ") & """,3,")
        Else
          sb.Append(",3,")
        End If
        sb.Append(rHeader("ActualRate") & ",")
        If Not IsDBNull(rHeader("CustomerID")) Then
          sb.Append("1")
        Else
          sb.Append("2")
        End If
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes one tab-separated line per expense, with a blank line between envelopes. curEnvelope
  ''' starts at -1 and the test also requires it to be above 0, so no blank line comes before the
  ''' first group. Keys 5, 5, 8 give two lines, a blank line, then one line; rows must arrive
  ''' grouped by envelope.
  ''' </summary>
  Private Sub FormatExpensesMYOB()
    Dim i As Short
    Dim curEnvelope As Long = -1
    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        If curEnvelope <> rHeader("ExpenseEnvelopeKey") And curEnvelope > 0 Then
          sb.Append(vbNewLine)
        End If
        ' Last name is cut to 30 characters and first name to 20; the date comes from the row's
        ' EndDate.
        sb.Append(Left(rHeader("LastName"), 30) & vbTab)
        sb.Append(Left(rHeader("FirstName"), 20) & vbTab & vbTab)
        sb.Append(u.ToLocalDate(rHeader("EndDate"), -1) & vbTab)
        sb.Append("Expense Report" & vbTab & vbTab)
        sb.Append(rHeader("ExpenseGLAccount") & vbTab)
        sb.Append(rHeader("ActualCost") & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab)
        ' Every line ends with the same fixed status letter and numeric tail.
        sb.Append("B" & vbTab & vbTab & vbTab & CStr(2) & vbTab & CStr(0) & vbTab & CStr(1) & vbTab & CStr(0) & vbTab & CStr(0) & vbTab & CStr(0) & vbNewLine)

        curEnvelope = rHeader("ExpenseEnvelopeKey")
      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes one tab-separated line per voucher line and a blank line after every voucher, including
  ''' vouchers whose filter matched no lines.
  ''' </summary>
  Private Sub FormatVouchersMYOB()
    Dim i As Short = 0

    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        dvDetail.RowFilter = "VoucherKey = " & rHeader("VoucherKey")
        i = 0
        If dvDetail.Count > 0 Then
          i = i + 1
          For Each rDetail In dvDetail
            ' Vendor name is cut to 50 characters and the line description to 255.
            sb.Append(Left(rHeader("VendorName"), 50) & vbTab & vbTab & vbTab)
            sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab)
            sb.Append(u.OverrideNull(rHeader("InvoiceNumber")) & vbTab)
            sb.Append(Left(u.OverrideNull(rDetail("ShortDescription")), 255) & vbTab)
            sb.Append(u.OverrideNull(rDetail("ExpenseAccount")) & vbTab)
            sb.Append(u.OverrideNull(rDetail("TotalCost")) & vbTab)
            sb.Append(vbTab & vbTab & vbTab & vbTab)
            sb.Append("B" & vbTab & vbTab & vbTab & CStr(2) & vbTab & CStr(0) & vbTab & CStr(1) & vbTab & CStr(0) & vbTab & CStr(0) & vbTab & CStr(0) & vbNewLine)
          Next
        End If
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes one line per invoice line, then an Advance Billing line when RetainerAmount is
  ''' positive, then a blank line after every invoice. Each line carries SalesTaxID and a per-line
  ''' taxable amount; on the retainer line that amount is fixed at 0.
  ''' </summary>
  Private Sub FormatInvoicesMYOB()
    Dim i As Integer = 0
    Dim j As Integer = 0
    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        dvDetail.RowFilter = "InvoiceKey = " & rHeader("InvoiceKey")
        If dvDetail.Count > 0 Then
          For Each rDetail In dvDetail
            sb.Append(u.OverrideNull(rHeader("CompanyName")) & vbTab & vbTab)
            sb.Append(Trim(u.OverrideNull(rHeader("InvoiceNumber"))) & vbTab)
            sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab & vbTab & vbTab)
            sb.Append(u.OverrideNull(rDetail("LineSubject")) & vbTab)
            sb.Append(u.OverrideNull(rDetail("SalesAccount")) & vbTab)
            sb.Append(u.OverrideNull(rDetail("TotalAmount")) & vbTab & vbTab & vbTab & vbTab & vbTab)
            sb.Append(u.OverrideNull(rHeader("SalesTaxID")) & vbTab)
            sb.Append(u.OverrideNull(rDetail("TotalTaxableAmount")) & vbTab)
            sb.Append("I" & vbTab & vbTab & vbTab & CStr(2) & vbTab & CStr(0) & vbTab & CStr(30) & vbTab & CStr(0) & vbTab & CStr(0) & vbTab)
            sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
            sb.Append(vbNewLine)
          Next
        End If
        ' The retainer test runs even for invoices with no lines, so such an invoice can still
        ' produce a retainer line.
        If u.OverrideNull(rHeader("RetainerAmount"), 0, 2) > 0 Then
          sb.Append(u.OverrideNull(rHeader("CompanyName")) & vbTab & vbTab)
          sb.Append(Trim(u.OverrideNull(rHeader("InvoiceNumber"))) & vbTab)
          sb.Append(u.ToLocalDate(rHeader("InvoiceDate"), -1) & vbTab & vbTab & vbTab)
          sb.Append("Advance Billing" & vbTab)
          sb.Append(u.OverrideNull(rHeader("AdvBillGLAccount")) & vbTab)
          sb.Append(u.OverrideNull(rHeader("RetainerAmount")) & vbTab & vbTab & vbTab & vbTab & vbTab)
          sb.Append(u.OverrideNull(rHeader("SalesTaxID")) & vbTab)
          sb.Append("0" & vbTab)
          sb.Append("I" & vbTab & vbTab & vbTab & CStr(2) & vbTab & CStr(0) & vbTab & CStr(30) & vbTab & CStr(0) & vbTab & CStr(0) & vbTab)
          sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
          sb.Append(vbNewLine)
        End If
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

  Private Sub FormatCustomersMYOB()
    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        '0.Type  
        sb.Append(Left(u.OverrideNull(rHeader("CompanyName")), 50) & vbTab)
        '1.Name  
        sb.Append(vbTab)
        '2.Card ID 
        sb.Append(u.OverrideNull(rHeader("CustomerID")) & vbTab)
        '3.Inactive 
        sb.Append("N" & vbTab)
        '4.Contact 
        sb.Append(vbTab)
        '5.Address 1 - Line 1 
        sb.Append(u.OverrideNull(rHeader("BAddress1")) & vbTab)
        '6.Address 1 - Line 2 
        sb.Append(u.OverrideNull(rHeader("BAddress2")) & vbTab & vbTab & vbTab)
        '7.Address 1 - Line 3 
        '8.Address 1 - Line 4 
        '9.Address 1 - City 
        sb.Append(u.OverrideNull(rHeader("BCity")) & vbTab)
        '10.Address 1 - State 
        sb.Append(u.OverrideNull(rHeader("BState")) & vbTab)
        '11.Address 1 - Post Code 
        sb.Append(u.OverrideNull(rHeader("BPostalCode")) & vbTab)
        '12.Address 1 - Country 
        sb.Append(u.OverrideNull(rHeader("BCountry")) & vbTab)
        '13.Phone 1 
        sb.Append(u.OverrideNull(rHeader("Phone")) & vbTab & vbTab & vbTab)
        '14.Phone 2 
        '15.Phone 3 
        '16.Fax 
        sb.Append(u.OverrideNull(rHeader("Fax")) & vbTab & vbTab & vbTab)
        '17.Email 
        '18.Web Site 
        '19.Salesperson Last Name 
        sb.Append(u.OverrideNull(rHeader("PrimaryContactFirstName")) & " " & u.OverrideNull(rHeader("PrimaryContactLastName")) & vbTab & vbTab)
        ' These 73 tabs skip the unfilled columns between the contact name and the fixed trailing
        ' values.
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        ' Fixed trailing values ending in the letter S; the customer and vendor tails differ in
        ' these codes and in how many empty columns follow.
        sb.Append(CStr(0) & vbTab & CStr(2) & vbTab & CStr(0) & vbTab & CStr(30) & vbTab & CStr(0) & vbTab & CStr(0) & vbTab & vbTab & CStr(0) & vbTab & vbTab & CStr(0) & vbTab & "S" & vbTab)
        sb.Append(CStr(0) & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Same card layout as the customer version, filled from the vendor address fields and ending
  ''' with its own fixed tail.
  ''' </summary>
  Private Sub FormatVendorsMYOB()
    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        '0.Type  
        sb.Append(Left(u.OverrideNull(rHeader("CompanyName")), 50) & vbTab)
        '1.Name  
        sb.Append(vbTab)
        '2.Card ID 
        sb.Append(u.OverrideNull(rHeader("VendorID")) & vbTab)
        '3.Inactive 
        sb.Append("N" & vbTab)
        '4.Contact 
        sb.Append(vbTab)
        '5.Address 1 - Line 1 
        sb.Append(u.OverrideNull(rHeader("Address1")) & vbTab)
        '6.Address 1 - Line 2 
        sb.Append(u.OverrideNull(rHeader("Address2")) & vbTab & vbTab & vbTab)
        '7.Address 1 - Line 3 
        '8.Address 1 - Line 4 
        '9.Address 1 - City 
        sb.Append(u.OverrideNull(rHeader("City")) & vbTab)
        '10.Address 1 - State 
        sb.Append(u.OverrideNull(rHeader("State")) & vbTab)
        '11.Address 1 - Post Code 
        sb.Append(u.OverrideNull(rHeader("PostalCode")) & vbTab)
        '12.Address 1 - Country 
        sb.Append(u.OverrideNull(rHeader("Country")) & vbTab)
        '13.Phone 1 
        sb.Append(u.OverrideNull(rHeader("Phone")) & vbTab & vbTab & vbTab)
        '14.Phone 2 
        '15.Phone 3 
        '16.Fax 
        sb.Append(u.OverrideNull(rHeader("Fax")) & vbTab & vbTab & vbTab)
        '17.Email 
        '18.Web Site 
        '19.Salesperson Last Name 
        sb.Append(u.OverrideNull(rHeader("PrimaryContactFirstName")) & " " & u.OverrideNull(rHeader("PrimaryContactLastName")) & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(CStr(0) & vbTab & CStr(0) & vbTab & CStr(2) & vbTab & CStr(0) & vbTab & CStr(30) & vbTab & CStr(0) & vbTab & CStr(0) & vbTab & vbTab & CStr(0) & vbTab & vbTab & CStr(0) & vbTab & "I" & vbTab)
        sb.Append(vbTab & vbTab & vbTab & vbTab & vbTab)
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Writes a five-column header, then one row per account: the EndDate text exactly as set, the
  ''' account number, and debit, credit and balance with null read as 0. None of these values passes
  ''' through AddQuotes.
  ''' </summary>
  Private Sub FormatGLBalances()
    sb.Append("Ending Date,")
    sb.Append("GL Account #,")
    sb.Append("Debit,")
    sb.Append("Credit,")
    sb.Append("Balance")
    sb.Append(vbNewLine)
    If mbHasRecords = True Then
      For Each rHeader In dvHeader
        sb.Append(mdteEndDate.ToString & ",")
        sb.Append(u.OverrideNull(rHeader("AccountNumber"), "") & ",")
        sb.Append(u.OverrideNull(rHeader("Debit"), 0, 2) & ",")
        sb.Append(u.OverrideNull(rHeader("Credit"), 0, 2) & ",")
        sb.Append(u.OverrideNull(rHeader("Balance"), 0, 2))
        sb.Append(vbNewLine)
      Next
    End If
  End Sub

#End Region

	''' <summary>
	''' Passes a message to the Utilities error list; Msg is declared ByRef but is not changed here.
	''' </summary>
	Public Function AppendError(ByRef Msg As String)
		u.ErrorAdd(Msg)
	End Function

#Region " Private "

	''' <summary>
	''' Chooses the output folder once. When CommonFilePath is set and SaveReportsLocal resolves to
	''' 0, files go to that path's report_files\ subfolder; otherwise they go to ../report_files
	''' mapped through the current HTTP request, which has to exist for those branches.
	''' </summary>
	Public Sub New()
		Dim parentPage As HttpContext = HttpContext.Current
		If Len(u.GetAppSetting("CommonFilePath")) > 0 Then
			If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
				msFolderPath = u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "report_files\"
			Else
				msFolderPath = u.EndsWith(parentPage.Server.MapPath("../report_files"), "\")
			End If
		Else
			msFolderPath = u.EndsWith(parentPage.Server.MapPath("../report_files"), "\")
		End If
	End Sub

	''' <summary>
	''' Picks the file-name prefix from the data set; the timestamp and extension are added on
	''' return.
	''' </summary>
	Private Function SetName(ByRef sExt As String) As String
		Dim sTemp As String
    Select Case msDataSet
      Case "Time"
        sTemp = "TIME_"
      Case "Expenses"
        sTemp = "EXPENSE_"
      Case "Vouchers"
        sTemp = "VENDINV_"
      Case "Invoices"
        sTemp = "INVOICE_"
      Case "Payments"
        sTemp = "PAYMENT_"
      Case "Customers"
        sTemp = "CUSTOMERS_"
      Case "Vendors"
        sTemp = "VENDORS_"
      Case "GL Balances"
        sTemp = "GL_BALANCES_"
    End Select
		' Month, day, year, hour, minute and second are joined with hyphens and no zero padding.
		' Two exports of the same data set within one second get the same name, and the later
		' write replaces the earlier file.
		Return sTemp & Today.Month & "-" & Today.Day & "-" & Today.Year & "-" & Now.Hour & "-" & Now.Minute & "-" & Now.Second & "." & sExt
	End Function

	''' <summary>
	''' Converts decimal hours text to H:MM. The integer part is kept as written; the fraction is
	''' read again as a decimal, multiplied by 60 and rounded into a Short. Examples: 1.5 gives
	''' 1:30, 2.05 gives 2:03 and 3 gives 3:00.
	''' </summary>
	Private Function FormatHHMM(ByRef sOrigTime As String) As String
		Dim sTemp() As String = Split(sOrigTime, ".")
		Dim fvTime As String = ""
		fvTime += sTemp(0)
		If UBound(sTemp) > 0 Then
			Dim iTemp As Short = CDbl("." & sTemp(1)) * 60
			' Minutes below 10 get a leading zero, so 3 minutes prints as :03.
			If iTemp < 10 Then
				fvTime = fvTime & ":0" & iTemp
			Else
				fvTime = fvTime & ":" & iTemp
			End If
		Else
			fvTime += ":00"
		End If
		Return fvTime
	End Function

	''' <summary>
	''' Wraps the value in double quotes only when it contains a comma, so Smith, Jones becomes one
	''' quoted field; any other value comes back as u.OverrideNull returns it.
	''' </summary>
	Private Function AddQuotes(ByRef sVal As Object) As String
		If InStr(1, u.OverrideNull(sVal), ",") > 0 Then
			Return """" & u.OverrideNull(sVal) & """"
		Else
			Return u.OverrideNull(sVal)
		End If
	End Function

#End Region

End Class
End Namespace
