' Posts, unposts and reports on work-in-progress GL postings. On first load, both dates default to
' today. A positive WIPPostingKey with Action=Print in the query string prints that posting's
' report at once. On postback, the form values go into the page fields and the clicked button
' picks one of three paths: post, unpost, or print the pre-posting report. Post and the
' pre-posting report validate first and run only when no errors were added. Every request then
' rebuilds the posting list, adds the breadcrumb and adds the buttons.
Imports System.Web.UI.WebControls
Imports GALTEVIO.Reports
Imports System.Data
Imports GALTEVIO.Framework.Controls
Imports System.Reflection

Namespace GL
Partial Class post_wip
    Inherits GALTEVIO.Framework.ReportPage

	''' <summary>
	''' Both dates are kept as strings. On first load they default to today's short date; on
	''' postback they come from the PostingDate and ThroughDate form fields.
	''' </summary>
	Protected mdtePostingDate As String
	Protected mdteThroughDate As String
	Protected msComment As String
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected PageGLCompanyList As GALTEVIO.Framework.Controls.DataGrid
	''' <summary>
	''' Key of an existing WIP posting. It is read from the query string on first load and from the
	''' form on postback. A value of zero means no posting is chosen, so neither Print nor Unpost
	''' runs.
	''' </summary>
	Private mlUnpostKey As Long
	Private msAction As String
	Protected mlGLCompanyKey As Long
	Protected miOpeningTransaction As Short = 0
	Protected miReportOption As Integer
	''' <summary>
	''' Company filter for the posting list. It starts at -1, becomes 0 when the form field is blank
	''' on postback, and is set to the posted company after a post that passed validation, so the
	''' list then shows that company's postings.
	''' </summary>
	Protected mlFilterGLCompanyKey As Long = -1

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		UsingCalendar = True
		InitPage("gl_postwip")
		' 40 * 60 is 2400 seconds, or 40 minutes. This is the same figure given as the command
		' timeout in PostEntries and UnpostWip.
		Server.ScriptTimeout = 40 * 60

		If Not IsPostBack Then
			mdtePostingDate = Today.ToShortDateString
			mdteThroughDate = mdtePostingDate
			mlUnpostKey = u.OverrideBlank(QS("WIPPostingKey"), 0)
			msAction = u.OverrideBlank(QS("Action"))

			' Printing on first load needs both a positive posting key and the exact action text
			' Print; otherwise the page only shows the form.
			If mlUnpostKey > 0 Then
				If msAction = "Print" Then
					Print()
				End If
			End If
		Else

			'************************************
			'Find out what we are going to do
			'************************************
			mdtePostingDate = u.ToSystemDate(Request.Form("PostingDate"))
			mdteThroughDate = u.ToSystemDate(Request.Form("ThroughDate"))
			msComment = u.OverrideBlank(Request.Form("Comment"))
			mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0)
			mlFilterGLCompanyKey = u.OverrideBlank(Request.Form("FilterGLCompanyKey"), 0)
			mlUnpostKey = u.OverrideBlank(Request.Form("WIPPostingKey"), 0)
			miOpeningTransaction = u.CheckBoxDBVal(Request.Form("OpeningTransaction"))

			GetButton("Save")

			' Post and the pre-posting report check every field and add one message per problem,
			' then act only if the error count is still zero. Unpost only needs a positive key.
			Select Case msCommandButton

				Case "Post"
					If mdtePostingDate.Length > 0 Then
						u.ValidateDate(mdtePostingDate, "The posting date is not a valid date format")
					Else
						u.ErrorAdd("The posting date is required")
					End If
					If mdteThroughDate.Length > 0 Then
						u.ValidateDate(mdteThroughDate, "The select transactions through date is not a valid date format")
					Else
						u.ErrorAdd("The select transactions through date is required")
					End If

					If msComment.Length = 0 Then
						u.ErrorAdd("A posting comment is required")
					End If

					' A company is required only when RequireGLCompanies is set; otherwise a key
					' of 0 can reach the procedure.
					If s.RequireGLCompanies Then
						If mlGLCompanyKey = 0 Then
							u.ErrorAdd("A Company is required")
						End If
					End If

					If u.ErrorCount = 0 Then
						PostEntries()
						mlFilterGLCompanyKey = mlGLCompanyKey
					End If

				Case "Unpost"
					If mlUnpostKey > 0 Then
						UnpostWip()
					End If

				Case "Print PrePosting Report"

					' The report option is fixed at 2 and is passed to the pre-posting report as
					' ReportOption.
					miReportOption = 2

					If miReportOption = 0 Then
						u.ErrorAdd("Please select a report")
					End If
					If mdtePostingDate.Length > 0 Then
						u.ValidateDate(mdtePostingDate, "The posting date is not a valid date format")
					Else
						u.ErrorAdd("The posting date is required")
					End If
					If mdteThroughDate.Length > 0 Then
						u.ValidateDate(mdteThroughDate, "The select transactions through date is not a valid date format")
					Else
						u.ErrorAdd("The select transactions through date is required")
					End If

					If s.RequireGLCompanies Then
						If mlGLCompanyKey = 0 Then
							u.ErrorAdd("A Company is required")
						End If
					End If

					If u.ErrorCount = 0 Then

						PrintPrePost()

					End If

			End Select

		End If

		' The list is rebuilt after every branch, failed ones included, so it reflects any post or
		' unpost that just ran and the current company filter.
		GetList()

		With ctlFormTabs
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Accounting
			.Theme = mlTheme
			.AddCrumb("Post Work in Progress")
		End With

		ctlFormButtons.AddButton(" Print PrePosting Report ")
		ctlFormButtons.AddButton(" Post ")

		AddSecondButton()
		AddField("WIPPostingKey")

	End Sub

	Private Sub PostEntries()

		d.CommandTimeOut = 2400

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@PostingDate", SqlDbType.DateTime, mdtePostingDate)
		d.AddParameter("@ThroughDate", SqlDbType.DateTime, mdteThroughDate)
		d.AddParameter("@Comment", SqlDbType.VarChar, 300, msComment)
		d.AddParameter("@HeaderGLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
		d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, miOpeningTransaction)
		d.AddParameter("@PrePost", SqlDbType.Int, 0)
		' This output is read only when the return code is -6, to name the GL company whose
		' mapping is missing.
		d.AddParameter("@oErrICTGLCompanyKey", SqlDbType.Int, ParameterDirection.Output)

		d.ExecNonQuery("spGLPostWIP")

		If d.ReturnValue < 0 Then

			Select Case d.ReturnValue

				Case -99
					AppendError("There was an error posting to the GL")

				Case -1
					AppendError("You have not selected the option to track WIP in the GL")

				Case -2
					AppendError("The posting date is before the GL Closing Date")

				Case -3
					AppendError("Not all of the control accounts have been specified")

				Case -4
					AppendError("Not all vendor invoices have items specified, or there are some items without expense accounts")

				Case -5
					AppendError("Not all vendor invoices have items specified, or there are some items without sales accounts")

				Case -6
					' A null or zero output means no single company was identified, so the general
					' message is used instead of a company name.
					Dim lGLCompanyKey As Long = u.OverrideNull(d.GetParameterValue("@oErrICTGLCompanyKey"), 0)

					If lGLCompanyKey > 0 Then
						Dim sGLCompany As String = f.GetGLCompanyName(lGLCompanyKey)
						AppendError("A GL Company mapping is missing for " & sGLCompany)
					Else
						AppendError("Some GL Company mappings are missing")
					End If

				Case -7
					AppendError("Some issues with the previous WIP posting have been detected. Please repost the previous WIP posting")

			End Select

		End If

		'******************************************************
		'Log the posting
		'******************************************************
		f.LogEvent(s, "WIP Posting", 0, "Posted", 0, "WIP Posting: " & mdtePostingDate & " - " & msComment & " was posted", mdtePostingDate)

	End Sub

	''' <summary>
	''' Reverses the posting chosen by mlUnpostKey through spGLUnPostWIP, passing the current user.
	''' Unlisted negative codes fall through to the general message. The event is logged only when
	''' the return value is zero or more.
	''' </summary>
	Private Sub UnpostWip()


		d.CommandTimeOut = 2400

		d.RemoveParameters()
		d.AddParameter("@WIPPostingKey", SqlDbType.Int, mlUnpostKey)
		d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)

		d.ExecNonQuery("spGLUnPostWIP")

		If d.ReturnValue < 0 Then

			Select Case d.ReturnValue

				Case -99
					AppendError("There was a problem removing the posting transactions")

				Case -1
					AppendError("The posting date is before the GL Closing Date")

				Case -2
					AppendError("Some of the transactions have been cleared and can not be unposted")

				Case -3
					AppendError("There was a problem removing the posting transactions")

				Case Else
					AppendError("There was a problem removing the posting transactions")

			End Select

		End If

		If d.ReturnValue >= 0 Then f.LogEvent(s, "WIP Unposting", mlUnpostKey, "Unposted", 0, "WIP Posting: " & mdtePostingDate & " - " & msComment & " was unposted", mdtePostingDate)

	End Sub


	''' <summary>
	''' Both grids use the same procedure and parameters. UseGLCompanies decides which grid is
	''' bound, and mlRecordCount is taken from that grid.
	''' </summary>
	Private Sub GetList()

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@GLCompanyKey", mlFilterGLCompanyKey)
		d.AddParameter("@UserKey", s.UserKey)

		If s.UseGLCompanies Then

			PageGLCompanyList.DataSource = d.ExecuteDataView("sptWIPPostingGetList")
			PageGLCompanyList.s = s
			PageGLCompanyList.Theme = mlTheme
			PageGLCompanyList.DataBind()

			mlRecordCount = PageGLCompanyList.RecordCount

		Else

			PageList.DataSource = d.ExecuteDataView("sptWIPPostingGetList")
			PageList.s = s
			PageList.Theme = mlTheme
			PageList.DataBind()

			mlRecordCount = PageList.RecordCount

		End If

	End Sub

	Private Sub Print()

		' The report gets only the posting key, as text; on first load this key comes from the
		' query string.
		AddParam("WIPPostingKey", CStr(mlUnpostKey))
		RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.WIPPost)

	End Sub

	''' <summary>
	''' Passes the same form values that PostEntries sends to spGLPostWIP, converted to strings,
	''' plus the fixed report option, so the report is built from the inputs a post would use.
	''' </summary>
	Private Sub PrintPrePost()

		AddParam("ReportOption", CStr(miReportOption))
		AddParam("PostingDate", mdtePostingDate)
		AddParam("ThroughDate", mdteThroughDate)
		AddParam("GLCompanyKey", CStr(mlGLCompanyKey))
		AddParam("OpeningTransaction", CStr(miOpeningTransaction))

		RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.WIPPrePost)

	End Sub

	Protected Function GLCompanyDD() As String

		Return f.GetGLCompanyDD(s, 1, "", mlGLCompanyKey)

	End Function

	''' <summary>
	''' Differs from GLCompanyDD by passing "Blank" and True, and it preselects the filter key
	''' rather than the posting company key.
	''' </summary>
	Protected Function FilterGLCompanyDD() As String

		Return f.GetGLCompanyDD(s, 1, "Blank", mlFilterGLCompanyKey, True)

	End Function

	''' <summary>
	''' Rows whose AllowUnpost is null or 0 get a non-breaking space. Other rows get a link to the
	''' page script Unpost; for example, key 42 gives javascript:Unpost(42).
	''' </summary>
	Protected Function FormatUnpostLink(ByVal row As DataRowView) As String

		If u.OverrideNull(row("AllowUnpost"), 0) = 0 Then

			Return ("&nbsp;")

		Else

			Return ("<a href='javascript:Unpost(" & row("WIPPostingKey") & ");'>Unpost</a>")

		End If

	End Function

End Class
End Namespace
