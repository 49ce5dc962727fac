' Shows the signed-in user a list of their labor budgets and lets them view or edit one budget's
' twelve monthly rows of available hours, target billable hours and target billable dollars.
' Page_Load reads keys from the query string on first load and from hidden form fields on
' postback. A first load with a key runs GetData, which fills the page fields and derived totals.
' A postback runs ReadForm, then Update, which clamps values, checks the lock in the database,
' saves through a stored procedure and reloads through GetData. The edit or view rows are then
' shown based on mbEditMode and mbAllowEdit.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Admin
Partial Class myinfo_laborbudget
	Inherits GALTEVIO.Framework.Page
	
	''' <summary>
	''' Budget title from the detail row. Filled only by GetData.
	''' </summary>
	Protected msBudgetName As String
	''' <summary>
	''' Key of the user's detail row within the budget. On postback it comes from a hidden field,
	''' but Update replaces it with the value read from the database before saving.
	''' </summary>
	Protected mlLaborBudgetDetailKey As Long
	Protected mlLaborBudgetKey As Long
	Protected mlUserKey As Long
	''' <summary>
	''' Lock flag as read from the database. GetData and Update both pass it through u.DBBool, and a
	''' true value blocks editing and saving.
	''' </summary>
	Protected miLocked As Integer
	''' <summary>
	''' Review flag posted by the form and saved as a TinyInt parameter.
	''' </summary>
	Protected miUserReviewed As Integer
	Protected msUserComments As String
	''' <summary>
	''' Read-only comments from the database, with CRLF pairs already turned into &lt;br&gt; tags
	''' for HTML output.
	''' </summary>
	Protected msEditComments As String

	''' <summary>
	''' Each group of three fields holds one budget month, numbered 1 to 12. GetMonth maps that
	''' number to a calendar month name. Hours are clamped to 0..744 and dollars to 0..mkMaxMoney by
	''' ValidateForm.
	''' </summary>
	Protected mlAvailableHours1 As Long
	Protected mlTargetHours1 As Long
	Protected mcTargetDollars1 As Double
	Protected mlAvailableHours2 As Long
	Protected mlTargetHours2 As Long
	Protected mcTargetDollars2 As Double
	Protected mlAvailableHours3 As Long
	Protected mlTargetHours3 As Long
	Protected mcTargetDollars3 As Double
	Protected mlAvailableHours4 As Long
	Protected mlTargetHours4 As Long
	Protected mcTargetDollars4 As Double
	Protected mlAvailableHours5 As Long
	Protected mlTargetHours5 As Long
	Protected mcTargetDollars5 As Double
	Protected mlAvailableHours6 As Long
	Protected mlTargetHours6 As Long
	Protected mcTargetDollars6 As Double
	Protected mlAvailableHours7 As Long
	Protected mlTargetHours7 As Long
	Protected mcTargetDollars7 As Double
	Protected mlAvailableHours8 As Long
	Protected mlTargetHours8 As Long
	Protected mcTargetDollars8 As Double
	Protected mlAvailableHours9 As Long
	Protected mlTargetHours9 As Long
	Protected mcTargetDollars9 As Double
	Protected mlAvailableHours10 As Long
	Protected mlTargetHours10 As Long
	Protected mcTargetDollars10 As Double
	Protected mlAvailableHours11 As Long
	Protected mlTargetHours11 As Long
	Protected mcTargetDollars11 As Double
	Protected mlAvailableHours12 As Long
	Protected mlTargetHours12 As Long
	Protected mcTargetDollars12 As Double

	Protected msUserName As String
	
	''' <summary>
	''' True when a budget key is in play. Page_Load sets it on a first load with a key, and
	''' ReadForm sets it on every postback. Together with mbAllowEdit it decides which table rows
	''' are visible.
	''' </summary>
	Protected mbEditMode As Boolean
	''' <summary>
	''' Set only in GetData, as the inverse of the lock flag. On a postback where GetData is not
	''' reached, it keeps the False set at the top of Page_Load.
	''' </summary>
	Protected mbAllowEdit As Boolean
	
	''' <summary>
	''' Totals and ratios over the twelve months. They are computed only at the end of a successful
	''' GetData.
	''' </summary>
	protected mdTotalAvailable As Double
	protected mdTotalBillable As Double
	protected mdTotalBillableDollars As Double
	protected mdBillablePerc As Double
	protected mdHourlyRate As Double
	
	''' <summary>
	''' Upper limit for each monthly dollar figure in ValidateForm, applied before the value is sent
	''' as a Money parameter.
	''' </summary>
	Private mkMaxMoney As Double = 92233720368547.0#

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
	'NOTE: The following procedure is required by the Web Form Designer
	'It can be modified using the Web Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	
	''' <summary>
	''' Builds the page on every request. First it loads or saves the data, then it adds buttons and
	''' tabs, binds the list, sets the visibility of the rows and writes the hidden fields that the
	''' next postback reads.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("", "")
		mlUserKey = s.UserKey
		
		mbEditMode = False
		mbAllowEdit = False
		' On the first load the keys come from the query string. A missing or blank value becomes
		' 0, which means no budget is selected.
		mlLaborBudgetKey = u.OverrideBlank(QS("LaborBudgetKey", False), 0L, "")
		mlLaborBudgetDetailKey = u.OverrideBlank(QS("LaborBudgetDetailKey", False), 0L, "")
		
		msListingPage = "myinfo_laborbudget.aspx"

		' With no budget key, GetData is skipped, and the page shows only the list and tabs
		' because all three edit and view rows are hidden.
		If IsPostBack = False Then
			If mlLaborBudgetKey = 0 Then
				mbEditMode = False
			Else
				GetData()
				mbEditMode = True
			End If
		Else
			' ReadForm runs before the Select so the posted keys and monthly values are in place
			' for Update or Cancel.
			ReadForm()
			Select Case msCommandButton
					Case "Save"
						Update()
						ctlFormButtons.Updated()
					Case "Cancel"
						Cancel()
					' Any postback other than Cancel, including one not raised by Save, goes
					' through Update, so the posted values are saved whenever they pass validation
					' and the lock check.
					Case Else
						Update()
			End Select
		End If
		
		' Save and Cancel buttons appear only when the loaded budget is unlocked. After a failed
		' or stopped Update, GetData has not run, so mbAllowEdit is still False and no buttons are
		' added.
		If mbAllowEdit Then
			With ctlFormButtons
				.AddButton("  Save  ")
				.AddButton("  Cancel  ")
			End With
			AddSecondButton()
		End If

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
			.AddCrumb("My Settings", "")
			.AddTab("My Skills", "myinfo_skills.aspx", 80, False)
			.AddSelectedTab("Labor Budgets", 80)
		End With
		' The list is rebound on every request, after any save, so the row for the current budget
		' key is highlighted.
		GetList()

		' Visibility rules. In edit mode with editing allowed, trEdit and tdAllocate are shown. In
		' edit mode when locked, or when Update did not reload the data, only trView is shown.
		' Outside edit mode, all three are hidden.
		If mbEditMode Then
			If mbAllowEdit Then
				trEdit.Visible = True
				trView.Visible = False
				tdAllocate.Visible = True
			Else
				trEdit.Visible = False
				trView.Visible = True
				tdAllocate.Visible = False
			End If
		Else
			trEdit.Visible = False
			trView.Visible = False
			tdAllocate.Visible = False
		End If

		' These hidden fields carry the keys and the add flag into the next postback, where
		' ReadForm reads them back from Request.Form.
		AddField("LaborBudgetKey", mlLaborBudgetKey)
		AddField("LaborBudgetDetailKey", mlLaborBudgetDetailKey)
		AddField("AddMode", mbAddMode)
	End Sub

	''' <summary>
	''' Copies the posted form into the page fields. Each OverrideBlank call gets a default and a
	''' message that names the field and the month from GetMonth. Dollar fields also get a fourth
	''' argument of 2.
	''' </summary>
	Private Sub ReadForm()
		GetButton("Save", "CommandButton")
		mlLaborBudgetDetailKey = u.OverrideBlank(Request.Form("LaborBudgetDetailKey"), 0L, "")
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		' Any postback counts as edit mode, even though GetData has not run in this request.
		mbEditMode = True
		mlLaborBudgetKey = u.OverrideBlank(Request.Form("LaborBudgetKey"), 0L, "")
		' The user key is taken from s rather than from the posted form. The lookup and the lock
		' check in Update therefore run against the current session's user.
		mlUserKey = s.UserKey
		miUserReviewed = u.OverrideBlank(Request.Form("UserReviewed"), 0L, "")
		msUserComments = u.OverrideBlank(Request.Form("UserComments"))

		mlAvailableHours1 = u.OverrideBlank(Request.Form("AvailableHours1"), 0L, "The Available Hours for " + GetMonth(1) + " is not numeric")
		mlTargetHours1 = u.OverrideBlank(Request.Form("TargetHours1"), 0L, "The Target Billable Hours for " + GetMonth(1) + " is not numeric")
		mcTargetDollars1 = u.OverrideBlank(Request.Form("TargetDollars1"), 0.0, "The Target Billable Dollars for " + GetMonth(1) + " is not numeric", 2)
		mlAvailableHours2 = u.OverrideBlank(Request.Form("AvailableHours2"), 0L, "The Available Hours for " + GetMonth(2) + " is not numeric")
		mlTargetHours2 = u.OverrideBlank(Request.Form("TargetHours2"), 0L, "The Target Billable Hours for " + GetMonth(2) + " is not numeric")
		mcTargetDollars2 = u.OverrideBlank(Request.Form("TargetDollars2"), 0.0, "The Target Billable Dollars for " + GetMonth(2) + " is not numeric", 2)
		mlAvailableHours3 = u.OverrideBlank(Request.Form("AvailableHours3"), 0L, "The Available Hours for " + GetMonth(3) + " is not numeric")
		mlTargetHours3 = u.OverrideBlank(Request.Form("TargetHours3"), 0L, "The Target Billable Hours for " + GetMonth(3) + " is not numeric")
		mcTargetDollars3 = u.OverrideBlank(Request.Form("TargetDollars3"), 0.0, "The Target Billable Dollars for " + GetMonth(3) + " is not numeric", 2)
		mlAvailableHours4 = u.OverrideBlank(Request.Form("AvailableHours4"), 0L, "The Available Hours for " + GetMonth(4) + " is not numeric")
		mlTargetHours4 = u.OverrideBlank(Request.Form("TargetHours4"), 0L, "The Target Billable Hours for " + GetMonth(4) + " is not numeric")
		mcTargetDollars4 = u.OverrideBlank(Request.Form("TargetDollars4"), 0.0, "The Target Billable Dollars for " + GetMonth(4) + " is not numeric", 2)
		mlAvailableHours5 = u.OverrideBlank(Request.Form("AvailableHours5"), 0L, "The Available Hours for " + GetMonth(5) + " is not numeric")
		mlTargetHours5 = u.OverrideBlank(Request.Form("TargetHours5"), 0L, "The Target Billable Hours for " + GetMonth(5) + " is not numeric")
		mcTargetDollars5 = u.OverrideBlank(Request.Form("TargetDollars5"), 0.0, "The Target Billable Dollars for " + GetMonth(5) + " is not numeric", 2)
		mlAvailableHours6 = u.OverrideBlank(Request.Form("AvailableHours6"), 0L, "The Available Hours for " + GetMonth(6) + " is not numeric")
		mlTargetHours6 = u.OverrideBlank(Request.Form("TargetHours6"), 0L, "The Target Billable Hours for " + GetMonth(6) + " is not numeric")
		mcTargetDollars6 = u.OverrideBlank(Request.Form("TargetDollars6"), 0.0, "The Target Billable Dollars for " + GetMonth(6) + " is not numeric", 2)
		mlAvailableHours7 = u.OverrideBlank(Request.Form("AvailableHours7"), 0L, "The Available Hours for " + GetMonth(7) + " is not numeric")
		mlTargetHours7 = u.OverrideBlank(Request.Form("TargetHours7"), 0L, "The Target Billable Hours for " + GetMonth(7) + " is not numeric")
		mcTargetDollars7 = u.OverrideBlank(Request.Form("TargetDollars7"), 0.0, "The Target Billable Dollars for " + GetMonth(7) + " is not numeric", 2)
		mlAvailableHours8 = u.OverrideBlank(Request.Form("AvailableHours8"), 0L, "The Available Hours for " + GetMonth(8) + " is not numeric")
		mlTargetHours8 = u.OverrideBlank(Request.Form("TargetHours8"), 0L, "The Target Billable Hours for " + GetMonth(8) + " is not numeric")
		mcTargetDollars8 = u.OverrideBlank(Request.Form("TargetDollars8"), 0.0, "The Target Billable Dollars for " + GetMonth(8) + " is not numeric", 2)
		mlAvailableHours9 = u.OverrideBlank(Request.Form("AvailableHours9"), 0L, "The Available Hours for " + GetMonth(9) + " is not numeric")
		mlTargetHours9 = u.OverrideBlank(Request.Form("TargetHours9"), 0L, "The Target Billable Hours for " + GetMonth(9) + " is not numeric")
		mcTargetDollars9 = u.OverrideBlank(Request.Form("TargetDollars9"), 0.0, "The Target Billable Dollars for " + GetMonth(9) + " is not numeric", 2)
		mlAvailableHours10 = u.OverrideBlank(Request.Form("AvailableHours10"), 0L, "The Available Hours for " + GetMonth(10) + " is not numeric")
		mlTargetHours10 = u.OverrideBlank(Request.Form("TargetHours10"), 0L, "The Target Billable Hours for " + GetMonth(10) + " is not numeric")
		mcTargetDollars10 = u.OverrideBlank(Request.Form("TargetDollars10"), 0.0, "The Target Billable Dollars for " + GetMonth(10) + " is not numeric", 2)
		mlAvailableHours11 = u.OverrideBlank(Request.Form("AvailableHours11"), 0L, "The Available Hours for " + GetMonth(11) + " is not numeric")
		mlTargetHours11 = u.OverrideBlank(Request.Form("TargetHours11"), 0L, "The Target Billable Hours for " + GetMonth(11) + " is not numeric")
		mcTargetDollars11 = u.OverrideBlank(Request.Form("TargetDollars11"), 0.0, "The Target Billable Dollars for " + GetMonth(11) + " is not numeric", 2)
		mlAvailableHours12 = u.OverrideBlank(Request.Form("AvailableHours12"), 0L, "The Available Hours for " + GetMonth(12) + " is not numeric")
		mlTargetHours12 = u.OverrideBlank(Request.Form("TargetHours12"), 0L, "The Target Billable Hours for " + GetMonth(12) + " is not numeric")
		mcTargetDollars12 = u.OverrideBlank(Request.Form("TargetDollars12"), 0.0, "The Target Billable Dollars for " + GetMonth(12) + " is not numeric", 2)
	End Sub

	''' <summary>
	''' Clamps each of the 36 monthly values into range instead of rejecting them. For example, 800
	''' hours becomes 744, −5 becomes 0 and negative dollars become 0. The result is False only when
	''' u.ErrorCount is above zero, which can come from ReadForm's parsing, because clamping itself
	''' never adds an error.
	''' </summary>
	Private Function ValidateForm() As Boolean
		If mlAvailableHours1 < 0 Then mlAvailableHours1 = 0
		If mlAvailableHours1 > 744 Then mlAvailableHours1 = 744
		If mlTargetHours1 < 0 Then mlTargetHours1 = 0
		If mlTargetHours1 > 744 Then mlTargetHours1 = 744
		If mcTargetDollars1 < 0 Then mcTargetDollars1 = 0
		If mcTargetDollars1 > mkMaxMoney Then mcTargetDollars1 = mkMaxMoney
		If mlAvailableHours2 < 0 Then mlAvailableHours2 = 0
		If mlAvailableHours2 > 744 Then mlAvailableHours2 = 744
		If mlTargetHours2 < 0 Then mlTargetHours2 = 0
		If mlTargetHours2 > 744 Then mlTargetHours2 = 744
		If mcTargetDollars2 < 0 Then mcTargetDollars2 = 0
		If mcTargetDollars2 > mkMaxMoney Then mcTargetDollars2 = mkMaxMoney
		If mlAvailableHours3 < 0 Then mlAvailableHours3 = 0
		If mlAvailableHours3 > 744 Then mlAvailableHours3 = 744
		If mlTargetHours3 < 0 Then mlTargetHours3 = 0
		If mlTargetHours3 > 744 Then mlTargetHours3 = 744
		If mcTargetDollars3 < 0 Then mcTargetDollars3 = 0
		If mcTargetDollars3 > mkMaxMoney Then mcTargetDollars3 = mkMaxMoney
		If mlAvailableHours4 < 0 Then mlAvailableHours4 = 0
		If mlAvailableHours4 > 744 Then mlAvailableHours4 = 744
		If mlTargetHours4 < 0 Then mlTargetHours4 = 0
		If mlTargetHours4 > 744 Then mlTargetHours4 = 744
		If mcTargetDollars4 < 0 Then mcTargetDollars4 = 0
		If mcTargetDollars4 > mkMaxMoney Then mcTargetDollars4 = mkMaxMoney
		If mlAvailableHours5 < 0 Then mlAvailableHours5 = 0
		If mlAvailableHours5 > 744 Then mlAvailableHours5 = 744
		If mlTargetHours5 < 0 Then mlTargetHours5 = 0
		If mlTargetHours5 > 744 Then mlTargetHours5 = 744
		If mcTargetDollars5 < 0 Then mcTargetDollars5 = 0
		If mcTargetDollars5 > mkMaxMoney Then mcTargetDollars5 = mkMaxMoney
		If mlAvailableHours6 < 0 Then mlAvailableHours6 = 0
		If mlAvailableHours6 > 744 Then mlAvailableHours6 = 744
		If mlTargetHours6 < 0 Then mlTargetHours6 = 0
		If mlTargetHours6 > 744 Then mlTargetHours6 = 744
		If mcTargetDollars6 < 0 Then mcTargetDollars6 = 0
		If mcTargetDollars6 > mkMaxMoney Then mcTargetDollars6 = mkMaxMoney
		If mlAvailableHours7 < 0 Then mlAvailableHours7 = 0
		If mlAvailableHours7 > 744 Then mlAvailableHours7 = 744
		If mlTargetHours7 < 0 Then mlTargetHours7 = 0
		If mlTargetHours7 > 744 Then mlTargetHours7 = 744
		If mcTargetDollars7 < 0 Then mcTargetDollars7 = 0
		If mcTargetDollars7 > mkMaxMoney Then mcTargetDollars7 = mkMaxMoney
		If mlAvailableHours8 < 0 Then mlAvailableHours8 = 0
		If mlAvailableHours8 > 744 Then mlAvailableHours8 = 744
		If mlTargetHours8 < 0 Then mlTargetHours8 = 0
		If mlTargetHours8 > 744 Then mlTargetHours8 = 744
		If mcTargetDollars8 < 0 Then mcTargetDollars8 = 0
		If mcTargetDollars8 > mkMaxMoney Then mcTargetDollars8 = mkMaxMoney
		If mlAvailableHours9 < 0 Then mlAvailableHours9 = 0
		If mlAvailableHours9 > 744 Then mlAvailableHours9 = 744
		If mlTargetHours9 < 0 Then mlTargetHours9 = 0
		If mlTargetHours9 > 744 Then mlTargetHours9 = 744
		If mcTargetDollars9 < 0 Then mcTargetDollars9 = 0
		If mcTargetDollars9 > mkMaxMoney Then mcTargetDollars9 = mkMaxMoney
		If mlAvailableHours10 < 0 Then mlAvailableHours10 = 0
		If mlAvailableHours10 > 744 Then mlAvailableHours10 = 744
		If mlTargetHours10 < 0 Then mlTargetHours10 = 0
		If mlTargetHours10 > 744 Then mlTargetHours10 = 744
		If mcTargetDollars10 < 0 Then mcTargetDollars10 = 0
		If mcTargetDollars10 > mkMaxMoney Then mcTargetDollars10 = mkMaxMoney
		If mlAvailableHours11 < 0 Then mlAvailableHours11 = 0
		If mlAvailableHours11 > 744 Then mlAvailableHours11 = 744
		If mlTargetHours11 < 0 Then mlTargetHours11 = 0
		If mlTargetHours11 > 744 Then mlTargetHours11 = 744
		If mcTargetDollars11 < 0 Then mcTargetDollars11 = 0
		If mcTargetDollars11 > mkMaxMoney Then mcTargetDollars11 = mkMaxMoney
		If mlAvailableHours12 < 0 Then mlAvailableHours12 = 0
		If mlAvailableHours12 > 744 Then mlAvailableHours12 = 744
		If mlTargetHours12 < 0 Then mlTargetHours12 = 0
		If mlTargetHours12 > 744 Then mlTargetHours12 = 744
		If mcTargetDollars12 < 0 Then mcTargetDollars12 = 0
		If mcTargetDollars12 > mkMaxMoney Then mcTargetDollars12 = mkMaxMoney
		If u.ErrorCount > 0 Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' The listing page is this same page with no query string. The reload therefore gets
	''' LaborBudgetKey 0 and shows only the list.
	''' </summary>
	Private Sub Cancel()
		Response.Redirect(msListingPage)
	End Sub

	''' <summary>
	''' Loads one user's detail row for the current budget key through sptLaborBudgetDetailGet. It
	''' fills every field, sets the edit flags from the lock value and derives the totals. If no row
	''' comes back, it leaves the fields as they are and exposes the data layer's errors as HTML in
	''' msErrors.
	''' </summary>
	Private Sub GetData()
		d.RemoveParameters(False)
		d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, mlLaborBudgetKey, 0, 0)
		d.AddParameter("@UserKey", mlUserKey, 0, 0)
		row = d.ExecuteDataRow("sptLaborBudgetDetailGet")

		If d.Populated Then
			mlLaborBudgetDetailKey = u.OverrideNull(row("LaborBudgetDetailKey"), 0L)
			mlLaborBudgetKey = u.OverrideNull(row("LaborBudgetKey"), 0L)
			mlUserKey = u.OverrideNull(row("UserKey"), 0L)
			miLocked = u.OverrideNull(row("Locked"), 0L)
			miUserReviewed = u.OverrideNull(row("UserReviewed"), 0L)
			msUserComments = u.OverrideNull(row("UserComments"))
			' CRLF pairs become <br> so line breaks in the stored comments show up when the value
			' is written into HTML.
			msEditComments = Replace(u.OverrideNull(row("EditComments")), vbCrLf, "<br>")

			mlAvailableHours1 = u.OverrideNull(row("AvailableHours1"), 0L)
			mlTargetHours1 = u.OverrideNull(row("TargetHours1"), 0L)
			mcTargetDollars1 = u.OverrideNull(row("TargetDollars1"), 0.0, 2)
			mlAvailableHours2 = u.OverrideNull(row("AvailableHours2"), 0L)
			mlTargetHours2 = u.OverrideNull(row("TargetHours2"), 0L)
			mcTargetDollars2 = u.OverrideNull(row("TargetDollars2"), 0.0, 2)
			mlAvailableHours3 = u.OverrideNull(row("AvailableHours3"), 0L)
			mlTargetHours3 = u.OverrideNull(row("TargetHours3"), 0L)
			mcTargetDollars3 = u.OverrideNull(row("TargetDollars3"), 0.0, 2)
			mlAvailableHours4 = u.OverrideNull(row("AvailableHours4"), 0L)
			mlTargetHours4 = u.OverrideNull(row("TargetHours4"), 0L)
			mcTargetDollars4 = u.OverrideNull(row("TargetDollars4"), 0.0, 2)
			mlAvailableHours5 = u.OverrideNull(row("AvailableHours5"), 0L)
			mlTargetHours5 = u.OverrideNull(row("TargetHours5"), 0L)
			mcTargetDollars5 = u.OverrideNull(row("TargetDollars5"), 0.0, 2)
			mlAvailableHours6 = u.OverrideNull(row("AvailableHours6"), 0L)
			mlTargetHours6 = u.OverrideNull(row("TargetHours6"), 0L)
			mcTargetDollars6 = u.OverrideNull(row("TargetDollars6"), 0.0, 2)
			mlAvailableHours7 = u.OverrideNull(row("AvailableHours7"), 0L)
			mlTargetHours7 = u.OverrideNull(row("TargetHours7"), 0L)
			mcTargetDollars7 = u.OverrideNull(row("TargetDollars7"), 0.0, 2)
			mlAvailableHours8 = u.OverrideNull(row("AvailableHours8"), 0L)
			mlTargetHours8 = u.OverrideNull(row("TargetHours8"), 0L)
			mcTargetDollars8 = u.OverrideNull(row("TargetDollars8"), 0.0, 2)
			mlAvailableHours9 = u.OverrideNull(row("AvailableHours9"), 0L)
			mlTargetHours9 = u.OverrideNull(row("TargetHours9"), 0L)
			mcTargetDollars9 = u.OverrideNull(row("TargetDollars9"), 0.0, 2)
			mlAvailableHours10 = u.OverrideNull(row("AvailableHours10"), 0L)
			mlTargetHours10 = u.OverrideNull(row("TargetHours10"), 0L)
			mcTargetDollars10 = u.OverrideNull(row("TargetDollars10"), 0.0, 2)
			mlAvailableHours11 = u.OverrideNull(row("AvailableHours11"), 0L)
			mlTargetHours11 = u.OverrideNull(row("TargetHours11"), 0L)
			mcTargetDollars11 = u.OverrideNull(row("TargetDollars11"), 0.0, 2)
			mlAvailableHours12 = u.OverrideNull(row("AvailableHours12"), 0L)
			mlTargetHours12 = u.OverrideNull(row("TargetHours12"), 0L)
			mcTargetDollars12 = u.OverrideNull(row("TargetDollars12"), 0.0, 2)

			msUserName = u.OverrideNull(row("UserName"))
			mbEditMode = True
			' This is the only place mbAllowEdit can become True. For example, a Locked value of 0
			' gives True and a value of 1 gives False, assuming u.DBBool treats nonzero as true.
			mbAllowEdit = Not(u.DBBool(miLocked))
			msBudgetName = u.OverrideNull(row("BudgetName"))
			
			' Sums the twelve months into yearly totals. For example, 160 available hours and 120
			' target hours in each month give 1920 and 1440.
			mdTotalAvailable = mlAvailableHours1 + mlAvailableHours2 + mlAvailableHours3 + mlAvailableHours4 + mlAvailableHours5 + mlAvailableHours6 + mlAvailableHours7 + mlAvailableHours8 + mlAvailableHours9 + mlAvailableHours10 + mlAvailableHours11 + mlAvailableHours12
			mdTotalBillable = mlTargetHours1 + mlTargetHours2 + mlTargetHours3 + mlTargetHours4 + mlTargetHours5 + mlTargetHours6 + mlTargetHours7 + mlTargetHours8 + mlTargetHours9 + mlTargetHours10 + mlTargetHours11 + mlTargetHours12
			mdTotalBillableDollars = mcTargetDollars1 + mcTargetDollars2 + mcTargetDollars3 + mcTargetDollars4 + mcTargetDollars5 + mcTargetDollars6 + mcTargetDollars7 + mcTargetDollars8 + mcTargetDollars9 + mcTargetDollars10 + mcTargetDollars11 + mcTargetDollars12
			' Both ratios come from u.SafeDiv. The billable figure divides total target hours by
			' total available hours, for example 1440 by 1920. The hourly rate divides total
			' target dollars by total target hours, for example 72000 by 1440, which is 50. The
			' third arguments 1 and 0 are passed to SafeDiv as they stand.
			mdBillablePerc = u.SafeDiv(mdTotalBillable, mdTotalAvailable, 1)
			mdHourlyRate = u.SafeDiv(mdTotalBillableDollars, mdTotalBillable, 0)
		Else
			msErrors = d.ErrorsHTML()
		End If
	End Sub

	''' <summary>
	''' Saves the posted months only after ValidateForm passes and a fresh database read shows the
	''' detail row exists and is unlocked. This stops a budget locked after the page was rendered
	''' from being overwritten by an older form.
	''' </summary>
	Private Sub Update()
		If ValidateForm() Then
			d.RemoveParameters(False)
			d.AddParameter("@LaborBudgetKey", SqlDbType.Int, 16, mlLaborBudgetKey, 0, 0)
			d.AddParameter("@UserKey", mlUserKey, 0, 0)
			row = d.ExecuteDataRow("sptLaborBudgetDetailGet")
			If Not d.Populated Then
				msErrors = d.ErrorsHTML()
				Return
			End If
			' The detail key and lock flag are taken from the database, replacing the posted
			' values, so the update targets the row that belongs to this user and budget.
			mlLaborBudgetDetailKey = u.OverrideNull(row("LaborBudgetDetailKey"), 0L)
			miLocked = u.OverrideNull(row("Locked"), 0L)
			If u.DBBool(miLocked) Then
				u.ErrorAdd("This value could not be updated")
				Return
			End If

			' The earlier lookup parameters are cleared before the update's parameters are added,
			' because the same data object d runs both procedures.
			d.RemoveParameters(False)
			d.AddParameter("@LaborBudgetDetailKey", SqlDbType.Int, 16, u.DBValue(mlLaborBudgetDetailKey), 0, 0)
			d.AddParameter("@UserReviewed", SqlDbType.TinyInt, 16, u.DBValue(miUserReviewed), 0, 0)
			d.AddParameter("@UserComments", SqlDbType.VarChar, 4000, u.DBValue(msUserComments), 0, 0)
			d.AddParameter("@AvailableHours1", SqlDbType.Int, 16, u.DBValue(mlAvailableHours1), 0, 0)
			d.AddParameter("@TargetHours1", SqlDbType.Int, 16, u.DBValue(mlTargetHours1), 0, 0)
			d.AddParameter("@TargetDollars1", SqlDbType.Money, 16, u.DBValue(mcTargetDollars1), 0, 0)
			d.AddParameter("@AvailableHours2", SqlDbType.Int, 16, u.DBValue(mlAvailableHours2), 0, 0)
			d.AddParameter("@TargetHours2", SqlDbType.Int, 16, u.DBValue(mlTargetHours2), 0, 0)
			d.AddParameter("@TargetDollars2", SqlDbType.Money, 16, u.DBValue(mcTargetDollars2), 0, 0)
			d.AddParameter("@AvailableHours3", SqlDbType.Int, 16, u.DBValue(mlAvailableHours3), 0, 0)
			d.AddParameter("@TargetHours3", SqlDbType.Int, 16, u.DBValue(mlTargetHours3), 0, 0)
			d.AddParameter("@TargetDollars3", SqlDbType.Money, 16, u.DBValue(mcTargetDollars3), 0, 0)
			d.AddParameter("@AvailableHours4", SqlDbType.Int, 16, u.DBValue(mlAvailableHours4), 0, 0)
			d.AddParameter("@TargetHours4", SqlDbType.Int, 16, u.DBValue(mlTargetHours4), 0, 0)
			d.AddParameter("@TargetDollars4", SqlDbType.Money, 16, u.DBValue(mcTargetDollars4), 0, 0)
			d.AddParameter("@AvailableHours5", SqlDbType.Int, 16, u.DBValue(mlAvailableHours5), 0, 0)
			d.AddParameter("@TargetHours5", SqlDbType.Int, 16, u.DBValue(mlTargetHours5), 0, 0)
			d.AddParameter("@TargetDollars5", SqlDbType.Money, 16, u.DBValue(mcTargetDollars5), 0, 0)
			d.AddParameter("@AvailableHours6", SqlDbType.Int, 16, u.DBValue(mlAvailableHours6), 0, 0)
			d.AddParameter("@TargetHours6", SqlDbType.Int, 16, u.DBValue(mlTargetHours6), 0, 0)
			d.AddParameter("@TargetDollars6", SqlDbType.Money, 16, u.DBValue(mcTargetDollars6), 0, 0)
			d.AddParameter("@AvailableHours7", SqlDbType.Int, 16, u.DBValue(mlAvailableHours7), 0, 0)
			d.AddParameter("@TargetHours7", SqlDbType.Int, 16, u.DBValue(mlTargetHours7), 0, 0)
			d.AddParameter("@TargetDollars7", SqlDbType.Money, 16, u.DBValue(mcTargetDollars7), 0, 0)
			d.AddParameter("@AvailableHours8", SqlDbType.Int, 16, u.DBValue(mlAvailableHours8), 0, 0)
			d.AddParameter("@TargetHours8", SqlDbType.Int, 16, u.DBValue(mlTargetHours8), 0, 0)
			d.AddParameter("@TargetDollars8", SqlDbType.Money, 16, u.DBValue(mcTargetDollars8), 0, 0)
			d.AddParameter("@AvailableHours9", SqlDbType.Int, 16, u.DBValue(mlAvailableHours9), 0, 0)
			d.AddParameter("@TargetHours9", SqlDbType.Int, 16, u.DBValue(mlTargetHours9), 0, 0)
			d.AddParameter("@TargetDollars9", SqlDbType.Money, 16, u.DBValue(mcTargetDollars9), 0, 0)
			d.AddParameter("@AvailableHours10", SqlDbType.Int, 16, u.DBValue(mlAvailableHours10), 0, 0)
			d.AddParameter("@TargetHours10", SqlDbType.Int, 16, u.DBValue(mlTargetHours10), 0, 0)
			d.AddParameter("@TargetDollars10", SqlDbType.Money, 16, u.DBValue(mcTargetDollars10), 0, 0)
			d.AddParameter("@AvailableHours11", SqlDbType.Int, 16, u.DBValue(mlAvailableHours11), 0, 0)
			d.AddParameter("@TargetHours11", SqlDbType.Int, 16, u.DBValue(mlTargetHours11), 0, 0)
			d.AddParameter("@TargetDollars11", SqlDbType.Money, 16, u.DBValue(mcTargetDollars11), 0, 0)
			d.AddParameter("@AvailableHours12", SqlDbType.Int, 16, u.DBValue(mlAvailableHours12), 0, 0)
			d.AddParameter("@TargetHours12", SqlDbType.Int, 16, u.DBValue(mlTargetHours12), 0, 0)
			d.AddParameter("@TargetDollars12", SqlDbType.Money, 16, u.DBValue(mcTargetDollars12), 0, 0)
			d.ExecNonQuery("sptLaborBudgetDetailUserUpdate")
			' A return value of −1 adds an error message. Other negative values stop without
			' adding a message. Zero or above counts as success: the add flag is cleared, the
			' status is set and GetData runs again to reload the fields, totals and mbAllowEdit.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This value could not be updated")
				End If
			Else
				mbAddMode = False
				msStatus = "(Updated)"
				GetData()
			End If
		End If
	End Sub

	''' <summary>
	''' Binds the user's budget list from sptLaborBudgetGetUserList. The row whose LaborBudgetKey
	''' equals the current key is marked as selected, and a key of 0 means none.
	''' </summary>
	Private Sub GetList()
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		PageList.SelectedField = "LaborBudgetKey"
		PageList.SelectedValue = mlLaborBudgetKey
		PageList.s = s
		PageList.DataSource = d.ExecuteDataView("sptLaborBudgetGetUserList")
		PageList.DataBind()
	End Sub
			
	''' <summary>
	''' Turns a budget month number (1 to 12) into a calendar month name. The session value
	''' GL_FirstMonth, defaulting to 1, is the month that budget month 1 falls in. For example, with
	''' GL_FirstMonth 7 and Index 8, 7 + 8 − 1 = 14, which IncMonth turns into 2, and MonthName
	''' returns February.
	''' </summary>
	Protected Function GetMonth(ByVal Index As Short) As String
		Return MonthName(IncMonth(s.Session("GL_FirstMonth", 1) + Index -1))
	End Function
	
	
	''' <summary>
	''' Wraps a month number back into 1..12 by subtracting 12 once. This covers sums up to 24,
	''' which is enough when both the first month and the index lie in 1..12, since the largest sum
	''' is 12 + 12 − 1 = 23.
	''' </summary>
	Private Function IncMonth(ByVal lMonth)
		If lMonth > 12 Then
			Return lMonth - 12
		Else
			Return lMonth
		End If
	End Function
End Class
End Namespace
