' Lists the company's approved, not-on-hold vouchers that still have an open amount, filtered by
' class, vendor, due-by date, GL company and client-billing flags, and turns the rows the user
' checks into payments. On postback, Page_Load reads the posted form fields into the page fields
' and branches on the command button. Search and the account or GL company changes work out the
' cash account and its balance, and every branch rebuilds the grid through GetSelectList. Create
' Payments loads the checked vouchers into a temp table and runs a stored procedure, then
' redisplays the list. The shown voucher keys, the sort and the cash balance are carried between
' posts in hidden fields added at the end of Page_Load.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports Microsoft.VisualBasic.DateAndTime
Imports GALTEVIO.Framework.Functions
Imports GALTEVIO.Framework.s
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports System.Collections.Generic

Namespace Purchasing
Partial Class check_selectvoucher
	Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Filter and payment values taken from the posted form. Dates are kept as strings in system
	''' date format, and each *Key field holds the database key looked up from its matching ID or
	''' account number, where 0 means the lookup failed.
	''' </summary>
	Protected msVendorID As String
	Protected mlVendorKey As Long
	Protected msClassID As String
	Protected mlClassKey As Long
	Protected mdteDueBy As String
	Protected mdtePaymentDate As String
	Protected msCashAccountNumber As String
	Protected mlCashAccountKey As Long

	Protected tblSelectOptions As System.Web.UI.HtmlControls.HtmlTable
	Protected tblPaymentOptions As System.Web.UI.HtmlControls.HtmlTable
	Protected DisplayList As System.Web.UI.HtmlControls.HtmlTable
	Protected SelectList As GALTEVIO.Framework.Controls.DataGrid
  Protected ctlSearch As FormButtons

	''' <summary>
	''' Pipe-separated keys of the vouchers last bound to the grid, for example "12|15|20". The
	''' value round-trips through the hidden "Keys" field.
	''' </summary>
	Protected msKeys As String
	''' <summary>
	''' Default sort used on first load only. On postback it is replaced by the posted _sort value.
	''' </summary>
	Protected msSort As String = "DueDate, VendorID"
	''' <summary>
	''' Checkbox flags for BilledToClient, PaidByClient and PostedInvoiceOnly. A value of 1 adds the
	''' matching filter in GetSelectList.
	''' </summary>
	Protected miBilledToClient As Short
	Protected msCashBalance As String
	Protected miPaidByClient As Short
	Protected miPostedInvoiceOnly As Short
	''' <summary>
	''' Keys of the vouchers checked on the previous post, filled only by LoadSelectedInvoices and
	''' read by IsSelected.
	''' </summary>
	Protected mhtSelectedInvoices As New Hashtable
	''' <summary>
	''' A value of 0 means no GL company is selected, and the list then shows only vouchers whose GL
	''' company key is null or 0.
	''' </summary>
	Protected mlGLCompanyKey As Long
	Protected msGLCompanyBankAccountNumber As String = ""

#Region " Web Form Designer Generated Code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		UsingCalendar = True
		InitPage("purch_editpayment", "")

		If Not IsPostBack Then
			' On first load only the due-by date is defaulted to today, and the payment options
			' and result table stay hidden until a search posts back.
			mdteDueBy = Now.ToShortDateString
			tblPaymentOptions.Visible = False
			DisplayList.Visible = False
		Else
			msClassID = u.OverrideBlank(Request.Form("ClassID"))
			msVendorID = u.OverrideBlank(Request.Form("VendorID"))
			mdteDueBy = u.ToSystemDate(Request.Form("DueBy"), "", -1)
			mdtePaymentDate = u.ToSystemDate(Request.Form("PaymentDate"), "", -1)
			msCashAccountNumber = u.OverrideBlank(Request.Form("AccountLookup"))
			msSort = u.OverrideBlank(Request.Form("_sort"))
			miBilledToClient = u.OverrideBlank(Request.Form("BilledToClient"), 0, "")
			miPaidByClient = u.OverrideBlank(Request.Form("PaidByClient"), 0, "")
			miPostedInvoiceOnly = u.OverrideBlank(Request.Form("PostedInvoiceOnly"), 0, "")
      msCashBalance = u.OverrideBlank(Request.Form("CashBalance"))
      mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")

      GetButton("Save", "CommandButton")

      Select Case msCommandButton
        Case "Search"
          '
          ' Get the selection list
          '
          GetSelectList()
          ' The payment date is set to today only after the list is built, so the cash balance
          ' computed below is as of today.
          mdtePaymentDate = Now.ToShortDateString
          '
          ' Use the default GL Company's checking account if one is selected.  If no GL Company is selected use the Company's default account.
          '
          If u.OverrideBlank(mlGLCompanyKey, 0, "") > 0 Then
            msGLCompanyBankAccountNumber = GetGLCompanyBankAccountNumber()
            msCashAccountNumber = msGLCompanyBankAccountNumber
            msCashBalance = GetAccountCashBalance(msCashAccountNumber)
          Else
            msCashAccountNumber = f.DefaultAccountNumber(s.CompanyKey, DefaultAccountType.Checking, 0, 0)
            msCashBalance = GetAccountCashBalance(msCashAccountNumber)
          End If

        Case "Create Payments"
          msKeys = u.OverrideBlank(Request.Form("Keys"))
          ' Payments are created first and the checked boxes reloaded next, so the re-queried grid
          ' shows the database state after the procedure ran while keeping the user's checks.
          CreatePayments()
          LoadSelectedInvoices()
          '
          ' Spin though an redisplay the selection list
          '
          GetSelectList()
        Case "ChangeGLCompany"
          msGLCompanyBankAccountNumber = GetGLCompanyBankAccountNumber()
          ' The balance is recomputed only when the GL company actually maps to a different
          ' account.
          If msCashAccountNumber <> msGLCompanyBankAccountNumber Then
            msCashAccountNumber = msGLCompanyBankAccountNumber
            msCashBalance = GetAccountCashBalance(msCashAccountNumber)
          End If
          GetSelectList()
        Case "ChangeAccount"
          msCashBalance = GetAccountCashBalance(msCashAccountNumber)
          GetSelectList()

        Case "sort"
          ' Reloading the checked boxes keeps the user's selections when the grid is only
          ' re-sorted.
          LoadSelectedInvoices()
          GetSelectList()

        Case Else
          GetSelectList()
      End Select

      ' This button is added only on postback, so payments can only be created after a list has
      ' been requested.
      ctlFormButtons.AddButton("Create Payments")

      AddSecondButton()
		End If

		ctlSearch.AddButton("Search")

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
      .AddCrumb("Select Invoices for Payment", "")
    End With

		'
		' Maintain the keys that are currently in the html table.
		'
		AddField("Keys", msKeys)
		AddField("_sort", msSort)
		'
		' Maintain the display footer field
		'
		AddField("CashBalance", msCashBalance)

	End Sub

  Protected Function GLCompanyDD() As String
    Return f.GetGLCompanyDD(s, GLCompanyLookupType.MultiCompanyProcessing, "", mlGLCompanyKey, False)
  End Function

  ''' <summary>
  ''' Re-reads the filters from the form, then validates them. An invalid class or vendor, or a bad
  ''' due-by date, adds an error and returns before querying, leaving the grid unbound and msKeys
  ''' unchanged.
  ''' </summary>
  Private Sub GetSelectList()
    Dim sSQLSelect As String
    Dim oData As DataView
    Dim oRow As DataRowView
    Dim bError As Boolean = False

    msClassID = u.OverrideBlank(Request.Form("ClassID"))
    msVendorID = u.OverrideBlank(Request.Form("VendorID"))
    mdteDueBy = u.ToSystemDate(Request.Form("DueBy"), "", -1)
    ' Only a key of 0 is treated as invalid. Only a positive key adds a filter below, so any other
    ' value leaves the list unfiltered by that field.
    mlClassKey = f.ValidClassID(s.CompanyKey, msClassID, -1)
    mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 1, -1)
    mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")

    If mlClassKey = 0 Then
      u.ErrorAdd("The class ID entered is invalid")
      bError = True
    End If

    If mlVendorKey = 0 Then
      u.ErrorAdd("The vendor ID selected is invalid")
      bError = True
    End If
    '
    ' Default the due by date if not initialized...should never happen.
    '
    If mdteDueBy.Length = 0 Then
      mdteDueBy = Now.ToShortDateString
    Else
      bError = bError Or Not u.ValidateDate(mdteDueBy, "The due by date is not a valid date")
    End If

    If bError Then Return

    sSQLSelect = "Select distinct vv.VoucherKey, vv.VendorName, vv.VendorID, vv.ClassName, vv.ClassID "
    sSQLSelect = sSQLSelect & " , vv.InvoiceNumber, vv.InvoiceDate, vv.DiscountDate, vv.DueDate "
    sSQLSelect = sSQLSelect & " , vv.ClientName, vv.ClientID "
    sSQLSelect = sSQLSelect & " , vv.GLCompanyName, vv.GLCompanyID "
    sSQLSelect = sSQLSelect & " , isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0)  as OriginalOpenAmount "
    ' The discount applies while the payment date is before InvoiceDate plus TermsDays. For
    ' example, with a total of 1000, 200 paid and TermsPercent 2 inside the terms window,
    ' DiscountAmount is 20, OpenAmount is 780 and OriginalOpenAmount is 800. Past the window, the
    ' discount is 0 and OpenAmount is 800.
    sSQLSelect = sSQLSelect & ", CASE WHEN DATEADD(dd, ISNULL(vv.TermsDays, 0), vv.InvoiceDate) > '" & Replace(mdtePaymentDate, "'", "''") & "' then "
    sSQLSelect = sSQLSelect & " isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0) - round(ISNULL(vv.VoucherTotal, 0) * (ISNULL(vv.TermsPercent, 0) / 100.0), 2) "
    sSQLSelect = sSQLSelect & " else isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0) end as OpenAmount "
    sSQLSelect = sSQLSelect & ", CASE WHEN DATEADD(dd, ISNULL(vv.TermsDays, 0), vv.InvoiceDate) > '" & Replace(mdtePaymentDate, "'", "''") & "' then "
    sSQLSelect = sSQLSelect & " round(ISNULL(vv.VoucherTotal, 0) * (ISNULL(vv.TermsPercent, 0) / 100.0), 2) "
    sSQLSelect = sSQLSelect & " else 0 end as DiscountAmount "
    sSQLSelect = sSQLSelect & " from vVoucher vv Where vv.CompanyKey = " & s.CompanyKey
    sSQLSelect = sSQLSelect & " and ISNULL(vv.OnHold,0) = 0 and vv.OpenAmount <> 0 and Status = 4"


    If mlVendorKey > 0 Then
      sSQLSelect = sSQLSelect & " and vv.VendorKey = " & mlVendorKey
    End If
    If Len(mdteDueBy) > 0 Then
      sSQLSelect = sSQLSelect & " and vv.DueDate <= '" & mdteDueBy & "'"
    End If
    If mlClassKey > 0 Then
      sSQLSelect = sSQLSelect & " and vv.ClassKey = " & mlClassKey
    End If
    If miPostedInvoiceOnly = 1 Then
      sSQLSelect = sSQLSelect & " and vv.Posted = 1 "
    End If
    ' The GL company filter is always applied, and a key of 0 matches vouchers whose GL company is
    ' null.
    sSQLSelect = sSQLSelect & " and ISNULL(vv.GLCompanyKey,0) = " & mlGLCompanyKey

    ' The subquery is opened here and closed below only when either client flag is set, so the
    ' detail-line conditions land inside it. With both flags set, the same detail line must be
    ' both invoiced and paid by the client.
    If miBilledToClient = 1 Or miPaidByClient = 1 Then
      sSQLSelect = sSQLSelect & " and vv.VoucherKey in (select v.VoucherKey from tVoucher v (nolock)"
      sSQLSelect = sSQLSelect & " inner join tVoucherDetail vd (nolock) on v.VoucherKey = vd.VoucherKey"
      sSQLSelect = sSQLSelect & " where v.CompanyKey = " & s.CompanyKey & "  And v.Status = 4 "
    End If

    If miBilledToClient = 1 Then
      sSQLSelect = sSQLSelect & " and vd.InvoiceLineKey is not null "
    End If
    If miPaidByClient = 1 Then
      sSQLSelect = sSQLSelect & " and vd.DatePaidByClient is not null "
    End If
    If miBilledToClient = 1 Or miPaidByClient = 1 Then
      sSQLSelect = sSQLSelect & " ) "
    End If

    d.RemoveParameters(False)
    ' msKeys is cleared before the query so an empty result does not keep the keys of an earlier
    ' list.
    msKeys = ""
    oData = d.ExecuteDataView(CommandType.Text, sSQLSelect)

    If d.Populated Then
      For Each oRow In oData
        ' Each key gets a trailing pipe, and the last one is trimmed after the loop: keys 12 and
        ' 15 give "12|15|" and then "12|15".
        msKeys &= oRow("VoucherKey") & "|"
      Next
      If msKeys.Length > 0 Then msKeys = Left(msKeys, msKeys.Length - 1)

      SelectList.s = s
      SelectList.Theme = mlTheme
      SelectList.DataSource = oData
      SelectList.Sort = msSort
      SelectList.DataBind()
    End If

  End Sub

	''' <summary>
	''' Checked boxes are posted under names "Select_&lt;VoucherKey&gt;", and Mid from position 8
	''' strips the 7-character prefix, so "Select_42" stores "42".
	''' </summary>
	Private Sub LoadSelectedInvoices()

    '
		' Selected Boxes from previous selection
		'
    Dim sKey As String
    Dim oKeys As String()
    Dim sDBKey As String
    Dim dblAmount As Double
    Dim dblDiscount As Double

    oKeys = Request.Form.AllKeys
    For Each sKey In oKeys
      If Left(sKey, 7) = "Select_" Then
        sDBKey = Mid(sKey, 8)
        mhtSelectedInvoices.Add(sDBKey, sDBKey)
      End If
    Next

	End Sub

	''' <summary>
	''' The set is empty unless LoadSelectedInvoices ran on this post, which happens only for Create
	''' Payments and sort, so on other posts every box renders with the unchecked value.
	''' </summary>
	Protected Function IsSelected(ByVal Val As String) As String
		If mhtSelectedInvoices.Contains(Val) Then
			Return u.SetChecked(1, "1")
		Else
			Return u.SetChecked(0, "1")
		End If
	End Function

  ''' <summary>
  ''' Validation errors accumulate through u.ErrorAdd, and any error stops before the temp table is
  ''' created.
  ''' </summary>
  Private Sub CreatePayments()
    '
    ' Validate the selections
    '
    If msCashAccountNumber.Length = 0 Then
      u.ErrorAdd("A Cash Account number is required")
    Else
      mlCashAccountKey = f.ValidGLAccount(s.CompanyKey, msCashAccountNumber, GLAccountType.BalanceSheet, False, -1, 0, 0)
      If mlCashAccountKey = 0 Then
        u.ErrorAdd("The cash account specified is invalid")
      End If
    End If

    If mdtePaymentDate.Length = 0 Then
      mdtePaymentDate = Now.ToShortDateString
    Else
      u.ValidateDate(mdtePaymentDate, "The payment date is not a valid date format")
    End If

    If msClassID.Length = 0 Then
      If s.RequireClasses = True Then
        u.ErrorAdd("A Class is required")
      End If
    Else
      mlClassKey = f.ValidClassID(s.CompanyKey, msClassID, -1)
      If mlClassKey = 0 Then
        u.ErrorAdd("The class ID entered is invalid")
      End If
    End If

    If u.ErrorCount > 0 Then
      Return
    End If
    '
    ' OK create a temp table to hold the invoice keys
    '
    d.AutoCloseConnection = False
    d.RemoveParameters(False)
    d.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, Amount money, Discount money)", True)

    Dim sKey As String
    Dim sValues As String()
    Dim sVoucherKey As String
    Dim lVoucherKey As Long
    Dim dblAmount As Double
    Dim dblDiscount As Double

    sValues = Request.Form.AllKeys
    For Each sKey In sValues
      If Left(sKey, 7) = "Select_" Then
        sVoucherKey = Mid(sKey, 8)
        ' Each checked voucher takes its payment and discount from the Amount_ and Discount_
        ' fields with the same key suffix. An invalid number raises ErrorCount, and the check
        ' below then disposes the data object and returns before the procedure runs.
        dblAmount = u.OverrideBlank(Request.Form("Amount_" & sVoucherKey), 0, "Some amounts specified are not a valid number", 2)
        dblDiscount = u.OverrideBlank(Request.Form("Discount_" & sVoucherKey), 0, "Some discount amounts specified are not a valid number", 2)

        If u.ErrorCount > 0 Then
          d.Dispose()
          Return
        End If

        ' A suffix that is not a whole number is skipped without an error. GLCompanyKey and
        ' VendorKey are left null in the temp table.
        If Long.TryParse(sVoucherKey, lVoucherKey) Then
          d.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount) values (" & lVoucherKey & ", " & u.SQLNumber(dblAmount) & "," & u.SQLNumber(dblDiscount) & ")", True)
        End If
      End If
    Next

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@CashAccountKey", SqlDbType.Int, mlCashAccountKey)
    d.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, mdtePaymentDate)
    d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(mlClassKey, 0))

    ' The procedure reads #tVoucherSelect. Each negative return value from -1 to -4 maps to its
    ' own message, and any other negative value is shown with its number.
    d.ExecNonQuery("sptPaymentProcessSelection")
    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -1
          AppendError("You can not create checks prior to the closed posting date of " & s.Session("GL_GLClosedDate"))

        Case -2
          AppendError("When posting to the GL all checks must have GL accounts at the header and line level. There are invoices with no AP account specified")

        Case -3
          AppendError("You cannot apply more that the total amount of the invoice")

        Case -4
          AppendError("One or more payments failed. You can not create a check for a 0 amount")

        Case Else
          AppendError("A payment could not be created " & d.ReturnValue)
      End Select
    End If

  End Sub

  ''' <summary>
  ''' Returns the cash account's balance as a currency string, or returns without a value when the
  ''' number is blank or unknown. The account key is looked up from msCashAccountNumber, which every
  ''' caller also passes as the argument.
  ''' </summary>
  Protected Function GetAccountCashBalance(ByVal sCashAccountNumber) As String
    Dim sSQL
    Dim oData As DataRow
    Dim dblBalance As Double
    Dim sResult As String

    If sCashAccountNumber.Length = 0 Then
      Return sResult
    End If
    Dim glAccountKey As Long = f.ValidGLAccount(s.CompanyKey, msCashAccountNumber, GLAccountType.BalanceSheet, False, -1, 0, 0)
    If glAccountKey = 0 Then
      Return sResult
    End If
    sSQL = " select ISNULL(SUM(Debit - Credit), 0) AS CashBalance "
    sSQL &= " from tTransaction (nolock) "
    sSQL &= " where CompanyKey = " & s.CompanyKey
    sSQL &= " and GLAccountKey = " & glAccountKey
    ' Debits minus credits are summed up to and including the payment date. For example, 5000 in
    ' debits and 1200 in credits gives a balance of 3800.
    sSQL &= " and TransactionDate <= '" & Replace(mdtePaymentDate, "'", "''") & "'"
    oData = d.ExecuteDataRow(CommandType.Text, sSQL)
    dblBalance = oData("CashBalance")

    sResult = u.FormatCurrency(dblBalance, s.Culture, 2)
    Return sResult

  End Function

  ''' <summary>
  ''' Uses the selected GL company's AccountNumber. When no company is selected, no row is returned
  ''' or the number is null or blank, it falls back to the company's default checking account.
  ''' </summary>
  Protected Function GetGLCompanyBankAccountNumber() As String
    ' The check should use the checking account from the GL Company selected instead of the company's default bank account.
    Dim rCompanyX As DataRow
    Dim sFormattedACcountNumber As String = ""

    If mlGLCompanyKey > 0 Then
      d.RemoveParameters(False)
      d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
      rCompanyX = d.ExecuteDataRow("sptGLCompanyGet")
      If d.Populated Then
        sFormattedACcountNumber = u.OverrideNull(rCompanyX("AccountNumber"), "")
      End If
    End If
    If sFormattedACcountNumber.Length = 0 Then
      sFormattedACcountNumber = f.DefaultAccountNumber(s.CompanyKey, DefaultAccountType.Checking, 0, 0)
    End If
    Return sFormattedACcountNumber

  End Function

  ''' <summary>
  ''' Formats to two decimals without thousands separators, and negatives keep a minus sign rather
  ''' than parentheses: 1234.5 becomes "1234.50".
  ''' </summary>
  Protected Function FormatAmount(ByVal row As DataRowView) As String
    Return FormatNumber(u.OverrideNull(row("OpenAmount"), 0, 2), 2, TriState.UseDefault, TriState.False, TriState.False)
  End Function

  Protected Function FormatDiscount(ByVal row As DataRowView) As String
    ' The discount is shown only while DiscountDate is later than the current time, a test
    ' separate from the terms-days rule the query used to compute DiscountAmount.
    If row("DiscountDate") > Now Then
      Return FormatNumber(u.OverrideNull(row("DiscountAmount"), 0, 2), 2, TriState.UseDefault, TriState.False, TriState.False)
    Else
      Return "0.00"
    End If
  End Function

End Class
End Namespace
