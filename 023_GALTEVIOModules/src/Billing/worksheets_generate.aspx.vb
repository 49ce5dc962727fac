' Drives a billing page that lists candidate campaigns, TM projects, retainers and FF projects,
' and creates billing worksheets for the ones the user checks. Each Get...List method runs a
' stored procedure with the shared filter fields, binds its grid, and writes the row keys, joined
' by "|", into a named form field. On the next postback, the matching Generate...Worksheets method
' splits that posted field and generates a worksheet for every key whose prefixed checkbox came
' back checked. Page_Load fills all the filter fields from the form before any of these run, and
' generation happens before the lists are rebuilt, so the grids show the state after generation.
' Failures come back as negative procedure return codes, which become page errors naming the
' project or retainer.
Imports GALTEVIO.Framework

Namespace Billing

Public Class worksheets_generate
	Inherits Page

	Protected mdteEndDate As String
	Protected mlProjectBillingStatusKey As Long
	''' <summary>
	''' Each flag is set to True only when its list procedure returned rows; otherwise it keeps its
	''' False default.
	''' </summary>
	Protected mbTMHasList, mbRetainerHasList, mbFFHasList, mbCampaignHasList As Boolean
	Protected msClientID As String
	Protected mlClientKey As String = 0
	Protected PageList As Framework.Controls.DataGrid
	Protected RetainerList As Framework.Controls.DataGrid
	Protected FFList As Framework.Controls.DataGrid
	Protected CampaignList As Framework.Controls.DataGrid
	''' <summary>
	''' Filter flags are held as 0 or 1 for the TinyInt parameters. Time and Expense start at 1 and
	''' the others at 0 for the first render; every postback overwrites them from the posted
	''' checkboxes.
	''' </summary>
	Protected miTime As Short = 1
	Protected miExpense As Short = 1
	Protected miExpenseReport As Short = 0
	Protected miPO As Short = 0
	Protected miIO As Short = 0
	Protected miBC As Short = 0
	Protected mdteIOBeginDate As String
	Protected mdteIOEndDate As String
	Protected mdteBCBeginDate As String
	Protected mdteBCEndDate As String
	Protected msCampaignID As String
	Protected mlCampaignKey As Long
	Protected mlProjectStatusKey As Long
	Protected mlAccountManagerKey As Long
	Protected miDaysToReview As Integer
	Protected mdteDueDate As String
	Protected mdteDefaultAsOfDate As String
	''' <summary>
	''' Zero-amount flag used by the TM and campaign lists and campaign generation. The FF list uses
	''' miIncludeZeroAmountsFF instead, which starts at 1.
	''' </summary>
	Protected miIncludeZeroAmounts As Integer = 0
	Protected miIncludeZeroAmountsFF As Integer = 1
	Protected miDateOption As Integer
	''' <summary>
	''' -1 stands for all GL companies. It matches the All option that GLCompanyDD adds with value
	''' -1 and the -1 fallback used when reading the form.
	''' </summary>
	Protected mlGLCompanyKey As Long = -1
	Protected msBillingGroupCode As String = ""
	''' <summary>
	''' Left at 0 unless a nonblank billing group code is posted; only the TM and FF lists receive
	''' it.
	''' </summary>
	Protected mlBillingGroupKey As Long
	Protected miOpenOrdersOnly As Short = 1
	Protected mlClientDivisionKey As Long
	Protected mlClientProductKey As Long
	Protected miIncludeOverheadClients As Integer = 1

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' On postback, every filter is read before any check runs, so later calls see one consistent
	''' set. Errors collected by ErrorAdd, Required and ValidateDate are counted afterwards, and a
	''' nonzero count skips both generation and the list rebuild, so no grid is bound on that
	''' request.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		UsingCalendar = True

		InitPage("billingeditinvoice", "")

		' Generation makes one stored procedure call per checked item, so the request timeout is
		' raised to 1200 seconds.
		Server.ScriptTimeout = 1200

		If IsPostBack Then
			msClientID = u.OverrideBlank(Request.Form("ClientID"))
			mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", -1)
			mdteDueDate = u.ToSystemDate(Request.Form("DueDate"), "", -1)
			mdteDefaultAsOfDate = u.ToSystemDate(Request.Form("DefaultAsOfDate"), "", -1)

			msCampaignID = u.OverrideBlank(Request.Form("CampaignID"), "")

			mlProjectBillingStatusKey = u.OverrideBlank(Request.Form("ProjectBillingStatusKey"), CType(0, Long), "")
			mlProjectStatusKey = u.OverrideBlank(Request.Form("ProjectStatusKey"), CType(0, Long), "")
			mlAccountManagerKey = u.OverrideBlank(Request.Form("AccountManagerKey"), CType(0, Long), "")
			mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), CType(-1, Long), "")
			miTime = u.CheckBoxDBVal(Request.Form("Time"))
			miExpense = u.CheckBoxDBVal(Request.Form("Expense"))
			miExpenseReport = u.CheckBoxDBVal(Request.Form("ExpenseReport"))
			miPO = u.CheckBoxDBVal(Request.Form("PO"))
			miIO = u.CheckBoxDBVal(Request.Form("IO"))
			miBC = u.CheckBoxDBVal(Request.Form("BC"))
			mdteIOBeginDate = u.ToSystemDate(Request.Form("IOBeginDate"), "", -1)
			mdteIOEndDate = u.ToSystemDate(Request.Form("IOEndDate"), "", -1)
			mdteBCBeginDate = u.ToSystemDate(Request.Form("BCBeginDate"), "", -1)
			mdteBCEndDate = u.ToSystemDate(Request.Form("BCEndDate"), "", -1)
			miOpenOrdersOnly = u.CheckBoxDBVal(Request.Form("OpenOrdersOnly"))
			miIncludeZeroAmounts = u.CheckBoxDBVal(Request.Form("IncludeZeroAmounts"))
			miIncludeZeroAmountsFF = u.CheckBoxDBVal(Request.Form("IncludeZeroAmountsFF"))

			msBillingGroupCode = u.OverrideBlank(Request.Form("BillingGroupCode"), "")
			' Both ends are trimmed, so a padded code still validates and a code of only spaces
			' counts as blank and skips the lookup.
			msBillingGroupCode = LTrim(RTrim(msBillingGroupCode))
			miDateOption = u.OverrideBlank(Request.Form("DateOption"), CType(1, Long), "")

			miIncludeOverheadClients = u.CheckBoxDBVal(Request.Form("IncludeOverheadClients"))

			' The date option is saved on every postback, and the first load reads it back from
			' NewBillingWSDateOption, so the user's last choice carries over.
			s.SetValue("NewBillingWSDateOption", miDateOption, False)
			s.Save()

			If Len(msBillingGroupCode) > 0 Then
				mlBillingGroupKey = f.ValidBillingGroup(s.CompanyKey, msBillingGroupCode, 0, -1, 0, s.UserKey, "reports")
				If mlBillingGroupKey = 0 Then
					u.ErrorAdd("The billing group code you selected is invalid")
				End If
			End If

			If Len(msClientID) > 0 Then
				mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
				If mlClientKey = 0 Then
					u.ErrorAdd("The " & s.LangS("Client") & " ID you selected is invalid")
				End If
			End If

			If Len(msCampaignID) > 0 Then
				' The campaign is looked up under mlClientKey, which is still 0 when no client ID
				' was given or the client lookup failed.
				mlCampaignKey = f.ValidCampaign(s.CompanyKey, mlClientKey, msCampaignID, 0, -1)
				If mlCampaignKey = 0 Then
					u.ErrorAdd("The Campaign ID you selected is invalid")
				End If
			End If

			If u.Required(mdteEndDate, "A Through Date is required") Then
				u.ValidateDate(mdteEndDate, "The Through Date is not a valid date")
			End If

			If u.Required(mdteDueDate, "A Due Date is required") Then
				u.ValidateDate(mdteDueDate, "The Due Date is not a valid date")
			End If

			' Optional dates are checked only when present; blank ones go to the procedures
			' through u.DBValue or u.DBDateValue.
			If mdteDefaultAsOfDate.Length > 0 Then
				u.ValidateDate(mdteDefaultAsOfDate, "The Default Posting Date is not a valid date")
			End If

			If mdteIOBeginDate.Length > 0 Then
				u.ValidateDate(mdteIOBeginDate, "The IO Begin Date is not a valid date")
			End If

			If mdteIOEndDate.Length > 0 Then
				u.ValidateDate(mdteIOEndDate, "The IO End Date is not a valid date")
			End If

			If mdteBCBeginDate.Length > 0 Then
				u.ValidateDate(mdteBCBeginDate, "The BC Begin Date is not a valid date")
			End If

			If mdteBCEndDate.Length > 0 Then
				u.ValidateDate(mdteBCEndDate, "The BC End Date is not a valid date")
			End If

			' Division and product keys are read before generation, so these filters also apply to
			' the worksheets created below.
			mlClientDivisionKey = u.OverrideBlank(Request.Form("ClientDivisionKey"), CType(0, Long), "")
			mlClientProductKey = u.OverrideBlank(Request.Form("ClientProductKey"), CType(0, Long), "")

			GetButton("Save", "CommandButton")

			If u.ErrorCount = 0 Then
				' Only the Generate Worksheets command creates worksheets; any other command only
				' rebuilds the lists with the current filters.
				If (msCommandButton = "Generate Worksheets") Then
					' Review days are the whole days from today to the due date. For example, a
					' due date 10 days out gives 10. A past due date gives a negative difference,
					' which is clamped to 0 before being stored for the next first load.
					miDaysToReview = DateDiff(DateInterval.Day, Today, CDate(mdteDueDate))
					If miDaysToReview < 0 Then miDaysToReview = 0
					s.SetValue("WS_DaysToReview", miDaysToReview, False)

					' Campaigns are generated first, then TM projects, retainers and FF projects;
					' GenerateMasters runs last, after all the per-item calls of this postback.
					GenerateCampaignWorksheets()
					GenerateTMWorksheets()
					GenerateRetainerWorksheets()
					GenerateFFWorksheets()
					GenerateMasters()
				End If

				' The lists are rebuilt after generation, so they reflect what the procedures
				' report now, and they write fresh key fields for the next postback.
				GetTMList()
				GetRetainerList()
				GetFFList()
				GetCampaignList()
			End If
		Else
			' On the first load, the through date and the IO and BC end dates default to today.
			' The due date is today plus the review days read under WS_DaysToReview, with 7 as the
			' second argument to s.Session.
			Me.mdteIOEndDate = Today.ToShortDateString
			Me.mdteBCEndDate = Today.ToShortDateString
			Me.mdteEndDate = Today.ToShortDateString
			miDaysToReview = s.Session("WS_DaysToReview", CType(7, Long))
			Me.mdteDueDate = Today.AddDays(miDaysToReview).ToShortDateString
			miDateOption = u.OverrideBlank(s.Session("NewBillingWSDateOption"), CType(1, Long), "")
		End If

		' The tab strip and the Search button are set up on every request, whether or not it is a
		' postback.
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = Framework.Controls.CCSection.Billing
			.AddSelectedTab("Generate", 80)
		End With

		ctlFormButtons.AddButton(" Search ")

	End Sub

	''' <summary>
	''' Lists matching campaigns using SummaryMode 1. GenerateCampaignWorksheet calls the same
	''' procedure with SummaryMode 0 for a single campaign to get its project rows.
	''' </summary>
	Private Function GetCampaignList()
		Dim sKeyList As String = ""

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, CType(-1, Long)), 0, 0)
		d.AddParameter("@ClientKey", u.DBValue(mlClientKey, CType(0, Long)), 0, 0)
		d.AddParameter("@CampaignKey", u.DBValue(mlCampaignKey, CType(0, Long)), 0, 0)
		d.AddParameter("@BillingStatusKey", u.DBValue(mlProjectBillingStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ProjectStatusKey", u.DBValue(mlProjectStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@AccountManagerKey", u.DBValue(mlAccountManagerKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientDivisionKey", u.DBValue(mlClientDivisionKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientProductKey", u.DBValue(mlClientProductKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
		d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
		d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, miExpenseReport, 0, 0)
		d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
		d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
		d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
		d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
		d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
		d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
		d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
		d.AddParameter("@SummaryMode", SqlDbType.Int, 16, 1, 0, 0)
		d.AddParameter("@IncludeZeroAmounts", SqlDbType.TinyInt, 16, miIncludeZeroAmounts, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@DateOption", System.Data.SqlDbType.TinyInt, u.OverrideBlank(miDateOption, CType(1, Long), ""))
		d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
		d.AddParameter("@IncludeOverheadClients", System.Data.SqlDbType.TinyInt, 16, miIncludeOverheadClients, 0, 0)

		Dim dv As DataView = d.ExecuteDataView("spBillingGenerateGetCampaign")

		' CampaignKeys is written only when rows came back; with no match, no key list is added
		' for the next postback to act on.
		If d.Populated Then
			mbCampaignHasList = True
			For Each oRow As DataRowView In dv
				' Example: keys 12 and 15 build "12|15|", and the trailing bar is cut below to
				' give "12|15", the form that GenerateCampaignWorksheets splits.
				sKeyList &= oRow("CampaignKey") & "|"
			Next

			If sKeyList.Length > 0 Then
				sKeyList = Left(sKeyList, sKeyList.Length - 1)
			End If

			AddField("CampaignKeys", sKeyList)
		End If
		' The grid is bound even when no rows matched, so an empty grid is shown rather than a
		' stale one.
		CampaignList.DataSource = dv
		CampaignList.s = s
		CampaignList.Theme = mlTheme
		CampaignList.DataBind()

	End Function

	''' <summary>
	''' Splits the CampaignKeys value posted from the last render. It generates for each key whose
	''' checkbox, named CAMP followed by the key (for example CAMP12 for key 12), is posted as
	''' checked.
	''' </summary>
	Private Sub GenerateCampaignWorksheets()
		Dim i As Long
		Dim sSuiteList() As String
		Dim lCampaignKey As Long

		sSuiteList = Split(u.OverrideBlank(Request.Form("CampaignKeys")), "|")

		' An empty posted list splits into a single empty element, so this check stops before a
		' blank key reaches the Long conversion below.
		If sSuiteList(0).Length = 0 Then Exit Sub

		For i = 0 To sSuiteList.Length - 1
			If u.CheckBoxBoolVal(Request.Form("CAMP" & sSuiteList(i))) Then

				' The key string is converted to Long implicitly; keys come from the list the page
				' itself wrote.
				lCampaignKey = sSuiteList(i)
				GenerateCampaignWorksheet(lCampaignKey)

			End If
		Next


	End Sub

	''' <summary>
	''' Re-runs the campaign list procedure in detail mode (SummaryMode 0) for one campaign, with
	''' the same filters as the list. It then calls spBillingGenerateProject once for each project
	''' row returned.
	''' </summary>
	Private Function GenerateCampaignWorksheet(ByVal lCampaignKey As Long) As Long

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, CType(-1, Long)), 0, 0)
		d.AddParameter("@ClientKey", u.DBValue(mlClientKey, CType(0, Long)), 0, 0)
		d.AddParameter("@CampaignKey", lCampaignKey, 0, 0)
		d.AddParameter("@BillingStatusKey", u.DBValue(mlProjectBillingStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ProjectStatusKey", u.DBValue(mlProjectStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@AccountManagerKey", u.DBValue(mlAccountManagerKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientDivisionKey", u.DBValue(mlClientDivisionKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientProductKey", u.DBValue(mlClientProductKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
		d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
		d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, miExpenseReport, 0, 0)
		d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
		d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
		d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
		d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
		d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
		d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
		d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
		d.AddParameter("@SummaryMode", SqlDbType.Int, 16, 0, 0, 0)
		d.AddParameter("@IncludeZeroAmounts", SqlDbType.TinyInt, 16, miIncludeZeroAmounts, 0, 0)
		d.AddParameter("@IncludeOverheadClients", System.Data.SqlDbType.TinyInt, 16, miIncludeOverheadClients, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)

		Dim dv As DataView = d.ExecuteDataView("spBillingGenerateGetCampaign")

		' When the campaign has no project rows, nothing is generated and no error is added.
		If d.Populated Then

			Dim lProjectKey As Long
			Dim iBillingMethod As Integer
			Dim lWorksheet As Long
			Dim lReturn As Long

			' The project rows are already held in dv, so clearing and refilling the parameters
			' for each generate call below does not disturb the loop.
			For Each dr As DataRowView In dv
				lProjectKey = u.OverrideNull(dr("ProjectKey"), CType(0, Long))
				' Each project's BillingMethod is passed as @FromGrid, the same parameter the TM
				' and FF generators set to 1 and 2; a null method falls back to 1.
				iBillingMethod = u.OverrideNull(dr("BillingMethod"), CType(1, Long))

				d.RemoveParameters(False)
				d.AddParameter("@FromGrid", iBillingMethod, 0, 0)
				d.AddParameter("@UserKey", s.UserKey, 0, 0)
				d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
				d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
				d.AddParameter("@DueDate", mdteDueDate, 0, 0)
				d.AddParameter("@DefaultAsOfDate", u.DBDateValue(mdteDefaultAsOfDate, False), 0, 0)
				d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
				d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
				d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, miExpenseReport, 0, 0)
				d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
				d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
				d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
				d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
				d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
				d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
				d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
				d.AddParameter("@DORLEMEXMode", SqlDbType.Int, 16, 1, 0, 0)
				d.AddParameter("@ThruDateOption", SqlDbType.Int, u.OverrideBlank(miDateOption, CType(1, Long), ""))
				d.ExecNonQuery("spBillingGenerateProject")
				lWorksheet = d.ReturnValue

				lReturn = d.ReturnValue
				' Negative return codes become page errors naming the project number. -100 and -1
				' give the same message, and codes with no message here, including -3 and -5, add
				' nothing.
				If d.ReturnValue < 0 Then
					Dim sProjectNumber = f.GetProjectNumber(lProjectKey)

					Select Case lReturn
						Case -101
							u.ErrorAdd("A billing worksheet could not be created for project: " & sProjectNumber)

						Case -100
							u.ErrorAdd("There is no client for project: " & sProjectNumber)

						Case -1
							u.ErrorAdd("There is no client for project: " & sProjectNumber)

						Case -2
							u.ErrorAdd("There is already a billing worksheet in progress for project: " & sProjectNumber)

						Case -3

						Case -4
							u.ErrorAdd("There is no company specified on the project: " & sProjectNumber)

						Case -5

						Case -6
							u.ErrorAdd("An office is required on the project:" & sProjectNumber)

					End Select
				End If
			Next
		End If

	End Function

	''' <summary>
	''' Lists TM projects matching the filters, including billing group, and writes their keys to
	''' TMProjectKeys for GenerateTMWorksheets.
	''' </summary>
	Private Function GetTMList()
		Dim sKeyList As String = ""

		' The TM list query gets 1200 seconds, matching the script timeout set in Page_Load.
		d.CommandTimeOut = 1200

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, CType(-1, Long)), 0, 0)
		d.AddParameter("@ClientKey", u.DBValue(mlClientKey, CType(0, Long)), 0, 0)
		d.AddParameter("@CampaignKey", u.DBValue(mlCampaignKey, CType(0, Long)), 0, 0)
		d.AddParameter("@BillingStatusKey", u.DBValue(mlProjectBillingStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ProjectStatusKey", u.DBValue(mlProjectStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@AccountManagerKey", u.DBValue(mlAccountManagerKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientDivisionKey", u.DBValue(mlClientDivisionKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientProductKey", u.DBValue(mlClientProductKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
		d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
		d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, miExpenseReport, 0, 0)
		d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
		d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
		d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
		d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
		d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
		d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
		d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
		d.AddParameter("@DORLEMEXMode", SqlDbType.Int, 16, 1, 0, 0)
		d.AddParameter("@IncludeZeroAmounts", SqlDbType.TinyInt, 16, miIncludeZeroAmounts, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@BillingGroupKey", System.Data.SqlDbType.Int, 16, u.DBValue(mlBillingGroupKey, CType(0, Long)), 0, 0)
		d.AddParameter("@DateOption", System.Data.SqlDbType.TinyInt, u.OverrideBlank(miDateOption, CType(1, Long), ""))
		d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)

		Dim dv As DataView = d.ExecuteDataView("spBillingGenerateGetTM")
		If d.Populated Then
			mbTMHasList = True

			For Each oRow As DataRowView In dv
				sKeyList &= oRow("ProjectKey") & "|"
			Next

			If sKeyList.Length > 0 Then
				sKeyList = Left(sKeyList, sKeyList.Length - 1)
			End If

			AddField("TMProjectKeys", sKeyList)
		End If
		PageList.DataSource = dv
		' The sort is set after the view is assigned but before DataBind, so the grid shows rows
		' ordered by CustomerID and then ProjectNumber. The key list above was built in unsorted
		' order, which does not matter because each key is matched by its checkbox name.
		dv.Sort = "CustomerID, ProjectNumber"
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataBind()

	End Function

	''' <summary>
	''' Splits the posted TMProjectKeys value and generates a worksheet for each key whose
	''' TMPROJ-prefixed checkbox is checked.
	''' </summary>
	Private Sub GenerateTMWorksheets()
		Dim i As Long
		Dim sSuiteList() As String
		Dim lProjectKey As Long
		Dim lModuleKey As Long

		sSuiteList = Split(u.OverrideBlank(Request.Form("TMProjectKeys")), "|")

		If sSuiteList(0).Length = 0 Then Exit Sub

		For i = 0 To sSuiteList.Length - 1
			If u.CheckBoxBoolVal(Request.Form("TMPROJ" & sSuiteList(i))) Then

				lProjectKey = sSuiteList(i)
				lModuleKey = GenerateTMWorksheet(lProjectKey)

			End If
		Next


	End Sub

	Private Function GenerateTMWorksheet(ByVal lProjectKey As Long) As Long

		d.RemoveParameters(False)
		d.AddParameter("@FromGrid", 1, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		d.AddParameter("@DueDate", mdteDueDate, 0, 0)
		d.AddParameter("@DefaultAsOfDate", u.DBDateValue(mdteDefaultAsOfDate, False), 0, 0)
		d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
		d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
		d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, miExpenseReport, 0, 0)
		d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
		d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
		d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
		d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
		d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
		d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
		d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
		d.AddParameter("@DORLEMEXMode", SqlDbType.Int, 16, 1, 0, 0)
		d.AddParameter("@ThruDateOption", SqlDbType.Int, u.OverrideBlank(miDateOption, CType(1, Long), ""))
		d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
		d.ExecNonQuery("spBillingGenerateProject")
		' Assigning to the function name sets its result to the raw return code, including
		' negative failure codes.
		GenerateTMWorksheet = d.ReturnValue

		Dim lReturn As Long = d.ReturnValue
		If d.ReturnValue < 0 Then
			Dim sProjectNumber = f.GetProjectNumber(lProjectKey)

			Select Case lReturn
				Case -101
					u.ErrorAdd("A billing worksheet could not be created for project: " & sProjectNumber)

				Case -100
					u.ErrorAdd("There is no client for project: " & sProjectNumber)

				Case -1
					u.ErrorAdd("There is no client for project: " & sProjectNumber)

				Case -2
					u.ErrorAdd("There is already a billing worksheet in progress for project: " & sProjectNumber)

				Case -3

				Case -4
					u.ErrorAdd("There is no company specified on the project: " & sProjectNumber)

				Case -5

				Case -6
					u.ErrorAdd("An office is required on the project:" & sProjectNumber)

			End Select
		End If

	End Function

	''' <summary>
	''' Calls spBillingGenerateMasters once per Generate command, with only company, user, due date
	''' and default posting date. Its return value is not read, so no error message comes from this
	''' step.
	''' </summary>
	Protected Sub GenerateMasters()

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@DueDate", mdteDueDate, 0, 0)
		d.AddParameter("@DefaultAsOfDate", u.DBDateValue(mdteDefaultAsOfDate, False), 0, 0)
		d.AddParameter("@DORLEMEXMode", SqlDbType.Int, 16, 1, 0, 0)
		' The timeout of 600 seconds is set just before this call.
		d.CommandTimeOut = 600
		d.ExecNonQuery("spBillingGenerateMasters")

	End Sub

	''' <summary>
	''' Lists retainers with a smaller filter set than the project lists: GL company, client,
	''' account manager, date option and the overhead flag. Billing group, campaign, status,
	''' division and product are not passed.
	''' </summary>
	Private Sub GetRetainerList()
		Dim sKeyList As String

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, CType(-1, Long)), 0, 0)
		d.AddParameter("@ClientKey", System.Data.SqlDbType.Int, 16, u.DBValue(mlClientKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		' The through date is also passed as the invoice date.
		d.AddParameter("@InvoiceDate", mdteEndDate, 0, 0)
		d.AddParameter("@AccountManagerKey", u.DBValue(mlAccountManagerKey, CType(0, Long)), 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@DateOption", System.Data.SqlDbType.TinyInt, u.OverrideBlank(miDateOption, CType(1, Long), ""))
		d.AddParameter("@IncludeOverheadClients", System.Data.SqlDbType.TinyInt, 16, miIncludeOverheadClients, 0, 0)

		Dim dv As DataView = d.ExecuteDataView("spBillingGenerateGetRetainer")

		If d.Populated Then
			mbRetainerHasList = True
			For Each oRow As DataRowView In dv
				sKeyList &= oRow("RetainerKey") & "|"
			Next

			If sKeyList.Length > 0 Then
				sKeyList = Left(sKeyList, sKeyList.Length - 1)
			End If

			AddField("RetainerKeys", sKeyList)
		End If
		RetainerList.Theme = mlTheme
		RetainerList.DataSource = dv
		' Sorts the grid by AE and then Title before binding.
		RetainerList.Sort = "AE, Title"
		RetainerList.DataBind()

	End Sub

	''' <summary>
	''' Splits the posted RetainerKeys value and generates a worksheet for each key whose
	''' RETAINER-prefixed checkbox is checked.
	''' </summary>
	Protected Sub GenerateRetainerWorksheets()
		Dim i As Long
		Dim sSuiteList() As String
		Dim lRetainerKey As Long
		Dim lModuleKey As Long

		sSuiteList = Split(u.OverrideBlank(Request.Form("RetainerKeys")), "|")

		If sSuiteList(0).Length = 0 Then Exit Sub

		For i = 0 To sSuiteList.Length - 1
			If u.CheckBoxBoolVal(Request.Form("RETAINER" & sSuiteList(i))) Then

				lRetainerKey = sSuiteList(i)
				lModuleKey = GenerateRetainerWorksheet(lRetainerKey)

			End If
		Next

	End Sub

	''' <summary>
	''' Calls spBillingGenerateRetainer with only the dates and the date option; none of the Time,
	''' Expense, PO, IO or BC flags are sent. Return codes -100 through -104 map to messages naming
	''' the retainer's title.
	''' </summary>
	Protected Function GenerateRetainerWorksheet(ByVal lRetainerKey As Long) As Long

		d.RemoveParameters(False)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@RetainerKey", lRetainerKey, 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		d.AddParameter("@DueDate", mdteDueDate, 0, 0)
		d.AddParameter("@DefaultAsOfDate", u.DBDateValue(mdteDefaultAsOfDate, False), 0, 0)
		d.AddParameter("@ThruDateOption", SqlDbType.Int, u.OverrideBlank(miDateOption, CType(1, Long), ""))
		d.ExecNonQuery("spBillingGenerateRetainer")
		GenerateRetainerWorksheet = d.ReturnValue

		If d.ReturnValue < 0 Then
			Dim sRetainerTitle = GetRetainerTitle(lRetainerKey)

			' The Select reads the function's own result variable, which holds the return code
			' just assigned.
			Select Case GenerateRetainerWorksheet
				Case -104
					u.ErrorAdd("A billing worksheet could not be created for a project linked to retainer: " & sRetainerTitle)

				Case -103
					u.ErrorAdd("A billing worksheet could not be created for retainer: " & sRetainerTitle)

				Case -102
					u.ErrorAdd("A master billing worksheet could not be created for retainer: " & sRetainerTitle)

				Case -101
					u.ErrorAdd("There is already a billing worksheet for retainer: " & sRetainerTitle)

				Case -100
					u.ErrorAdd("There is already a master billing worksheet for retainer: " & sRetainerTitle)

			End Select
		End If


	End Function

	''' <summary>
	''' Reads one retainer row and returns its Title. A null title gives "", and when no row comes
	''' back the function returns Nothing.
	''' </summary>
	Protected Function GetRetainerTitle(ByVal lRetainerKey As Long) As String

		d.RemoveParameters(False)
		d.AddParameter("@RetainerKey", lRetainerKey, 0, 0)
		Dim dr As DataRow = d.ExecuteDataRow("sptRetainerGet")
		If Not dr Is Nothing Then
			GetRetainerTitle = u.OverrideNull(dr("Title"), "")
		End If

	End Function

	''' <summary>
	''' Lists FF projects using the TM filters plus the overhead flag, and writes their keys to
	''' FFProjectKeys for GenerateFFWorksheets.
	''' </summary>
	Private Function GetFFList()
		Dim sKeyList As String = ""

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, CType(-1, Long)), 0, 0)
		d.AddParameter("@ClientKey", u.DBValue(mlClientKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		d.AddParameter("@AccountManagerKey", u.DBValue(mlAccountManagerKey, CType(0, Long)), 0, 0)
		d.AddParameter("@CampaignKey", u.DBValue(mlCampaignKey, CType(0, Long)), 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@BillingGroupKey", System.Data.SqlDbType.Int, 16, u.DBValue(mlBillingGroupKey, CType(0, Long)), 0, 0)
		d.AddParameter("@BillingStatusKey", u.DBValue(mlProjectBillingStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ProjectStatusKey", u.DBValue(mlProjectStatusKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientDivisionKey", u.DBValue(mlClientDivisionKey, CType(0, Long)), 0, 0)
		d.AddParameter("@ClientProductKey", u.DBValue(mlClientProductKey, CType(0, Long)), 0, 0)
		d.AddParameter("@DateOption", System.Data.SqlDbType.TinyInt, u.OverrideBlank(miDateOption, CType(1, Long), ""))
		d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
		' Only the FF list uses the separate zero-amount flag, which starts at 1; the TM and
		' campaign lists use miIncludeZeroAmounts, which starts at 0.
		d.AddParameter("@IncludeZeroAmounts", System.Data.SqlDbType.TinyInt, 16, miIncludeZeroAmountsFF, 0, 0)
		d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
		d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
		d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, miExpenseReport, 0, 0)
		d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
		d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
		d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
		d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
		d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
		d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
		d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
		d.AddParameter("@IncludeOverheadClients", System.Data.SqlDbType.TinyInt, 16, miIncludeOverheadClients, 0, 0)

		Dim dv As DataView = d.ExecuteDataView("spBillingGenerateGetFF")

		If d.Populated Then
			mbFFHasList = True
			For Each oRow As DataRowView In dv
				sKeyList &= oRow("ProjectKey") & "|"
			Next

			If sKeyList.Length > 0 Then
				sKeyList = Left(sKeyList, sKeyList.Length - 1)
			End If

			AddField("FFProjectKeys", sKeyList)
		End If
		FFList.DataSource = dv
		' As in GetTMList, the sort is applied before DataBind, so the display order differs from
		' the key-list order without affecting checkbox matching.
		dv.Sort = "CustomerID, ProjectNumber"
		FFList.s = s
		FFList.Theme = mlTheme
		FFList.DataBind()

	End Function

	''' <summary>
	''' Splits the posted FFProjectKeys value and generates a worksheet for each key whose
	''' FFPROJ-prefixed checkbox is checked.
	''' </summary>
	Private Sub GenerateFFWorksheets()
		Dim i As Long
		Dim sSuiteList() As String
		Dim lProjectKey As Long
		Dim lModuleKey As Long

		sSuiteList = Split(u.OverrideBlank(Request.Form("FFProjectKeys")), "|")

		If sSuiteList(0).Length = 0 Then Exit Sub

		For i = 0 To sSuiteList.Length - 1
			If u.CheckBoxBoolVal(Request.Form("FFPROJ" & sSuiteList(i))) Then
				lProjectKey = sSuiteList(i)
				lModuleKey = GenerateFFWorksheet(lProjectKey)
			End If
		Next

	End Sub

	Private Function GenerateFFWorksheet(ByVal lProjectKey As Long) As Long

		d.RemoveParameters(False)
		d.AddParameter("@FromGrid", 2, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
		d.AddParameter("@ThruDate", mdteEndDate, 0, 0)
		d.AddParameter("@DueDate", mdteDueDate, 0, 0)
		d.AddParameter("@DefaultAsOfDate", u.DBDateValue(mdteDefaultAsOfDate, False), 0, 0)
		d.AddParameter("@Time", SqlDbType.TinyInt, 16, miTime, 0, 0)
		d.AddParameter("@Expense", SqlDbType.TinyInt, 16, miExpense, 0, 0)
		d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, miExpenseReport, 0, 0)
		d.AddParameter("@PO", SqlDbType.TinyInt, 16, miPO, 0, 0)
		d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
		d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
		d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
		d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
		d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
		d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
		d.AddParameter("@DORLEMEXMode", SqlDbType.Int, 16, 1, 0, 0)
		d.AddParameter("@ThruDateOption", SqlDbType.Int, u.OverrideBlank(miDateOption, CType(1, Long), ""))
		d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
		d.ExecNonQuery("spBillingGenerateProject")
		GenerateFFWorksheet = d.ReturnValue

		Dim lReturn As Long = d.ReturnValue
		If d.ReturnValue < 0 Then

			Dim sProjectNumber = f.GetProjectNumber(lProjectKey)

			Select Case lReturn
				Case -101
					u.ErrorAdd("A billing worksheet could not be created for project: " & sProjectNumber)

				Case -100
					u.ErrorAdd("There is no client for project: " & sProjectNumber)

				Case -1
					u.ErrorAdd("There is no client for project: " & sProjectNumber)

				Case -2
					u.ErrorAdd("There is already a billing worksheet in progress for project: " & sProjectNumber)

				Case -3

				Case -4
					u.ErrorAdd("There is no company specified on the project: " & sProjectNumber)

				Case -5

				Case -6
					u.ErrorAdd("An office is required on the project:" & sProjectNumber)

			End Select
		End If


	End Function

	''' <summary>
	''' Builds option markup from sptProjectBillingStatusGetList, using DisplayName for text and
	''' ProjectBillingStatusKey for values, then selects BillingKey. The company key comes from the
	''' session value LoggedCompanyKey rather than s.CompanyKey.
	''' </summary>
	Protected Function ProjectBillingStatusDD(ByVal BillingKey As Long) As String

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", CType(0, Long)), 0, 0)
		d.AddParameter("@ProjectBillingStatusKey", BillingKey, 0, 0)
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptProjectBillingStatusGetList"), "DisplayName", "ProjectBillingStatusKey", ""), BillingKey)

	End Function

	''' <summary>
	''' Builds the project status options for the company and selects the status posted last.
	''' </summary>
	Public Function ProjectStatusDD() As String
		Dim sDD As String

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		sDD = u.DDBuildDropDown(d.ExecuteDataView("sptProjectStatusGetList"), "ProjectStatus", "ProjectStatusKey", "")
		Return u.DDSetSelected(sDD, mlProjectStatusKey)
	End Function

	''' <summary>
	''' Selects the posted account manager in the user option list from f.ActiveUserList.
	''' </summary>
	Protected Function AccountManagerDD() As String


		Return u.DDSetSelected(f.ActiveUserList(s.CompanyKey, "", "", 0, 0), mlAccountManagerKey)


	End Function

	''' <summary>
	''' Prepends an All option with value -1 to the GL company options. Example: with the default
	''' mlGLCompanyKey of -1, All is marked selected; with 5, the Selected mark is left to the list
	''' built by f.GetGLCompanyDD.
	''' </summary>
	Protected Function GLCompanyDD() As String

		Dim sDD As String

		sDD = f.GetGLCompanyDD(s, 1, "No Companies", mlGLCompanyKey, False)

		If mlGLCompanyKey = -1 Then
			sDD = "<option value='-1' Selected>All</option>" & sDD
		Else
			sDD = "<option value='-1'>All</option>" & sDD
		End If
		Return sDD
	End Function

	''' <summary>
	''' Maps Frequency 1, 2 and 3 to Monthly, Quarterly and Yearly. Any other value, including a
	''' null read as 0, returns Nothing.
	''' </summary>
	Protected Function FormatFrequency(ByVal row As DataRowView) As String

		Select Case u.OverrideNull(row("Frequency"), CType(0, Long))
			Case 1
				FormatFrequency = "Monthly"
			Case 2
				FormatFrequency = "Quarterly"
			Case 3
				FormatFrequency = "Yearly"
		End Select
	End Function

	''' <summary>
	''' Lists the active divisions of mlClientKey and selects the posted division; the current
	''' division key is passed to the procedure as well.
	''' </summary>
	Protected Function ClientDivisionDD() As String

		d.RemoveParameters(False)
		d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
		d.AddParameter("@ClientDivisionKey", mlClientDivisionKey, 0, 0)
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientDivisionGetActiveList"), "DivisionName", "ClientDivisionKey", ""), mlClientDivisionKey)

	End Function

	''' <summary>
	''' With no division chosen (key 0), lists all products of the client. Otherwise it adds the
	''' division key and lists only that division's products, keeping the posted product selected.
	''' </summary>
	Protected Function ClientProductDD() As String

		d.RemoveParameters(False)
		d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)

		If mlClientDivisionKey = 0 Then
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetList"), "ProductName", "ClientProductKey", ""), mlClientProductKey)
		Else
			d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, CType(0, Long)))
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetDivisonList"), "ProductName", "ClientProductKey", ""), mlClientProductKey)
		End If

	End Function

End Class

End Namespace
