' A drill-down report page that collects cash projection filters (start and end dates, cash type,
' post status, receipt delay, credit flag, GL company), runs the stored procedure
' spRptCashProjectionDD with them and binds the result to the PageList grid. Filters come from the
' posted form on postback, otherwise from the QS helper when a QS query value exists, otherwise
' from plain query string keys. After binding, every filter and the sort are recorded through
' AddField under the same names Page_Load reads. FormatEdit turns one result row into an edit-icon
' link to its source document, chosen by msCashType and the user's rights.
Imports GALTEVIO.Framework

Namespace Reports
Public Class dd_cashprojection
	Inherits GALTEVIO.Framework.ReportPage

	Protected msStartDate As String
	Protected msEndDate As String
	Protected mdteStartDate As DateTime
	Protected mdteEndDate As DateTime
	Protected msCashType As String
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected miDelayReceiptsBy As Int32
	Protected miPostStatus As Int32
	Protected miIncludeCredit as Int32
	''' <summary>
	''' Sort used on first load; on postback it is replaced by the posted _sort value.
	''' </summary>
	Dim msSort As String = "TranDate"
	Protected mlGLCompanyKey As Long

	#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		DualModeQS = True
 		InitPage("", "")
		' Numeric filters fall back to 0 when blank; text filters fall back to an empty string.
		If IsPostBack Then
			msStartDate = u.OverrideBlank(Request.Form("StartDate"), "")
			msEndDate = u.OverrideBlank(Request.Form("EndDate"), "")
			msCashType = u.OverrideBlank(Request.Form("CashType"), "")
			miPostStatus = u.OverrideBlank(Request.Form("PostStatus"), 0L, "")
			miDelayReceiptsBy = u.OverrideBlank(Request.Form("DelayReceiptsBy"), 0L, "")
			miIncludeCredit = u.OverrideBlank(Request.Form("IncludeCredit"), 0L, "")
			mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0L, "")
		Else
			If Len(Request.QueryString("QS")) > 0 Then
				msStartDate = u.OverrideBlank(QS("StartDate", False), "")
				msEndDate = u.OverrideBlank(QS("EndDate", False), "")
				msCashType = u.OverrideBlank(QS("CashType", False), "")
				miPostStatus = u.OverrideBlank(QS("PostStatus", False), 0L, "")
				miDelayReceiptsBy = u.OverrideBlank(QS("DelayReceiptsBy", False), 0L, "")
				miIncludeCredit = u.OverrideBlank(QS("IncludeCredit", False), 0L, "")
				mlGLCompanyKey = u.OverrideBlank(QS("GLCompanyKey", False), 0L, "")
			Else
				msStartDate = u.OverrideBlank(Request.QueryString("StartDate"), "")
				msEndDate = u.OverrideBlank(Request.QueryString("EndDate"), "")
				msCashType = u.OverrideBlank(Request.QueryString("CashType"), "")
				miPostStatus = u.OverrideBlank(Request.QueryString("PostStatus"), 0L, "")
				miDelayReceiptsBy = u.OverrideBlank(Request.QueryString("DelayReceiptsBy"), 0L, "")
				miIncludeCredit = u.OverrideBlank(Request.QueryString("IncludeCredit"), 0L, "")
				mlGLCompanyKey = u.OverrideBlank(Request.QueryString("GLCompanyKey"), 0L, "")
			End If
		End If

		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		' Get the details
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		If IsPostBack Then msSort = u.OverrideBlank(Request.Form("_sort"))

		' Company and user keys come from the session object s, not from the request, so callers
		' can only narrow results within their own company.
		d.AddParameter( "@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter( "@StartDate", SqlDbType.DateTime, msStartDate )
		d.AddParameter( "@EndDate", SqlDbType.DateTime, msEndDate )
		d.AddParameter( "@CashType", SqlDbType.VarChar, 100, msCashType, 0, 0)
		d.AddParameter( "@DelayReceiptsBy", SqlDbType.Int, miDelayReceiptsBy)
		d.AddParameter( "@PostStatus", SqlDbType.Int, miPostStatus)
		d.AddParameter( "@IncludeCredit", SqlDbType.Int, miIncludeCredit)
		' Only companies using GL companies pass the requested key; otherwise NULL is always sent
		' and any GLCompanyKey received has no effect on the query.
		If s.UseGLCompanies Then
			d.AddParameter( "@GLCompanyKey", u.DBValue(mlGLCompanyKey, -1L), 0, 0)
		Else
			d.AddParameter( "@GLCompanyKey", DBNull.Value, 0, 0)
		End If
		d.AddParameter( "@UserKey", s.UserKey, 0, 0)

		' All parameters must be added before ExecuteDataView; the grid then needs s, theme and
		' sort set before DataBind, and the record count is read only after binding.
		PageList.DataSource = d.ExecuteDataView("spRptCashProjectionDD")
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.Sort = msSort
		PageList.DataBind()
		mlRecordCount = PageList.RecordCount
	    
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		' Save export information
		'''''''''''''''''''''''''''''''''''''''''''''''''''''
		AddField( "_sort", msSort )
		' These fields carry the current filters, so a later postback reruns the same query with
		' the same inputs.
		AddField( "StartDate", msStartDate )
		AddField( "EndDate", msEndDate )
		AddField( "CashType", msCashType)
		AddField( "PostStatus", miPostStatus )
		AddField( "DelayReceiptsBy", miDelayReceiptsBy )
		AddField( "IncludeCredit", miIncludeCredit )
		AddField( "GLCompanyKey", mlGLCompanyKey )

  	End Sub
  
	Protected Function FormatEdit(ByVal row As DataRowView) As String
		Dim msOutput As String = ""
		Dim sImageHTML As String

		' Icon path depends on the page theme, so each theme folder needs its own icon_edit.gif.
		sImageHTML = "<img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle>"

		' Any cash type other than AR, AP or Bank, including blank, produces no link.
		Select Case msCashType
			Case "AR"
				If s.Right("billingeditinvoice") Then
					' A null TranKey becomes 0 in the link; links open in a window named new_.
					msOutput = "<a href=""" &u.BuildLink( "../billing/invoice_header.aspx", "InvoiceKey=" & u.OverrideNull(row("TranKey"), 0L ), False) & """ target=""new_"">"
					msOutput = msOutput & sImageHTML & "</a>"
				End If

			Case "AP"
				If s.Right("purch_editvoucher") Then
					msOutput = "<a href=""" &u.BuildLink( "../purchasing/voucher_header.aspx", "VoucherKey=" & u.OverrideNull(row("TranKey"), 0L ), False) & """ target=""new_"">"
					msOutput = msOutput & sImageHTML & "</a>"
				End If

			Case "Bank"
				' Journal entry rows link to the GL entry; other bank rows are split by
				' OpenAmount, e.g. 150.00 opens the billing check with CheckKey, while 0 or
				' -150.00 opens the purchasing payment with PaymentKey.
				If u.OverrideNull(row("TranType"), "" ) = "JE" Then
					If s.Right("gl_journalentry") Then
						msOutput = "<a href=""" &u.BuildLink( "../gl/journalentry_detail.aspx", "JournalEntryKey=" & u.OverrideNull(row("TranKey"), 0L ), False) & """ target=""new_"">"
						msOutput = msOutput & sImageHTML & "</a>"
					End If
				Else
					If u.OverrideNull(row("OpenAmount"), 0.0, 2) > 0 Then
						If s.Right("billingpayments") Then
							msOutput = "<a href=""" &u.BuildLink( "../billing/check_header.aspx", "CheckKey=" & u.OverrideNull(row("TranKey"), 0L ), False) & """ target=""new_"">"
							msOutput = msOutput & sImageHTML & "</a>"
						End If
					Else
						If s.Right("purch_editpayment") Then
							msOutput = "<a href=""" &u.BuildLink( "../purchasing/check_header.aspx", "PaymentKey=" & u.OverrideNull(row("TranKey"), 0L ), False) & """ target=""new_"">"
							msOutput = msOutput & sImageHTML & "</a>"
						End If
					End If
				End If
		End Select

		' Returning a non-breaking space keeps the grid cell from rendering empty when no link is
		' allowed.
		If msOutput.Length = 0 Then
			Return "&nbsp;"
		Else
			Return msOutput
		End If

	End Function

End Class
End Namespace
