' Serves a general-ledger account picker for the LoggedCompanyKey session value, narrowed by
' account number and an account-type option, with a Select link on the rows the rollup mode
' allows. Settings come from the query string on the first request and from posted fields
' afterwards, and AddField writes them back for the next postback. SetMinMax turns the search
' option into a min/max account-type pair. GetList then passes that pair, the phrase and the user
' key to sptGLAccountLookupList, reruns it without the phrase in some cases, and binds PageList.
' FormatSelect and FormatName build each row's HTML.
Imports GALTEVIO.Framework.Lookup

Namespace Root
Public Class lookup_glaccount
	Inherits GALTEVIO.Framework.Lookup

	Protected msSearchPhrase As String
	Protected mlSearchOption As Short

	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	''' <summary>
	''' This is the account-type range sent to the lookup procedure. SetMinMax fills it, and both
	''' values stay 0 for option 1 or for any option it does not list.
	''' </summary>
	Private mlMinAccountType As Short = 0
	Private mlMaxAccountType As Short = 0
	Protected mbHideOptions As Boolean = False
	''' <summary>
	''' Rollup mode: 0 or 1 makes only rows whose Rollup column equals that value selectable, while
	''' 2 makes every row selectable.
	''' </summary>
	Protected miRollup As Short = 0
	Private msSort As String = ""

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
		ClientVendorAllowed = True
		InitPage()
		InitLookup()
		msStyle = "styles.aspx?CK=" & s.CompanyKey

		msSort = u.OverrideBlank(Request.Form("_sort"))

		If IsPostBack = False Then
			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
			' The first request falls back to search option 1, All Accounts; postbacks fall back
			' to 0, which SetMinMax leaves as the 0–0 range.
			mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
			msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
			msSort = ""
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
			mbHideOptions = CBool(u.OverrideBlank(Request.QueryString("Hide"), "false"))
			miRollup = u.OverrideBlank(Request.QueryString("Rollup"), 0, "")

			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

		Else
			msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
			mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0, "")
			msSort = u.OverrideBlank(Request.Form("_sort"))

			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			mbHideOptions = CBool(u.OverrideBlank(Request.Form("Hide"), "false"))
			miRollup = u.OverrideBlank(Request.Form("Rollup"), 0, "")			'CORE-20405

			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

		End If

		' SetMinMax must run first because GetList sends the range fields it sets.
		SetMinMax()
		GetList()

		ctlFormButtons.AddButton(" Search ")

		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("Hide", mbHideOptions.ToString)
		AddField("Rollup", CStr(miRollup))			'CORE-20405
		AddField("_sort", msSort)

	End Sub

	Private Sub GetList()
		Dim DV As DataView

		d.RemoveParameters(False)		'CORE-20405  Removes Table Direct Parameter
		d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
		d.AddParameter("@MinAccountType", mlMinAccountType)
		d.AddParameter("@MaxAccountType", mlMaxAccountType)
		d.AddParameter("@AccountNumber", msSearchPhrase)
		d.AddParameter("@UserKey", s.UserKey)
		DV = d.ExecuteDataView("sptGLAccountLookupList")
		
		' There are three outcomes. A populated result with at most one row reruns with an empty
		' account number when mbShowAll is on, so a narrow search still lists accounts. An
		' unpopulated result clears the phrase and reruns with a null account number. Otherwise
		' the filtered result stands.
		If d.Populated Then
			If DV.Count <= 1 And mbShowAll = True Then
				d.RemoveParameters(False)		'CORE-20405  Removes Table Direct Parameter
				d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
				d.AddParameter("@MinAccountType", mlMinAccountType)
				d.AddParameter("@MaxAccountType", mlMaxAccountType)
				d.AddParameter("@AccountNumber", "")
				d.AddParameter("@UserKey", s.UserKey)
				DV = d.ExecuteDataView("sptGLAccountLookupList")
				
			End If
		Else
			msSearchPhrase = ""
			d.RemoveParameters(False)		'CORE-20405  Removes Table Direct Parameter
			d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
			d.AddParameter("@MinAccountType", mlMinAccountType)
			d.AddParameter("@MaxAccountType", mlMaxAccountType)
			d.AddParameter("@AccountNumber", DBNull.Value)		'CORE-20405
			d.AddParameter("@UserKey", s.UserKey)
			DV = d.ExecuteDataView("sptGLAccountLookupList")
			
		End If

		' Rollup rows are hidden only in mode 0 while a search phrase is still set. After the
		' unpopulated branch above clears the phrase, rollup rows stay visible even in mode 0.
		If miRollup = 0 Then
			If msSearchPhrase.Length > 0 And DV IsNot Nothing Then
				DV.RowFilter = "Rollup = 0"
			End If
		End If

		PageList.s = s
		PageList.Theme = mlTheme
		PageList.ImagePath = "images/"
		SetPaging(PageList, DV)
		PageList.DataBind()
		mlRecordCount = PageList.RecordCount

	End Sub

	Protected Function FormatSelect(ByVal row As System.Data.DataRowView) As String

		' With miRollup 0, a posting account (Rollup 0) gets the Select link and a rollup heading
		' gets a blank cell; with miRollup 2 both get the link.
		If CBool(row("Rollup") = miRollup Or miRollup = 2) Then		'CORE-20405
			Return "<a class='listbody' href=""javascript:Select('" & row("AccountNumber") & "');"">Select</a>"
		Else
			Return "&nbsp;"
		End If

	End Function

	Protected Function FormatName(ByVal row As System.Data.DataRowView) As String

		' The indent is 10px per DisplayLevel, with null counting as 0, so level 2 gives
		' margin-left:20px; rollup rows are also bold.
		If row("Rollup") = 1 Then
			Return "<div style=""font-weight:bold; margin-left:" & CStr(10 * u.OverrideNull(row("DisplayLevel"), 0)) & "px"">" & row("AccountNumber") & "&nbsp;-&nbsp;" & row("AccountName") & "</div>"
		Else
			Return "<div style=""margin-left:" & CStr(10 * u.OverrideNull(row("DisplayLevel"), 0)) & "px"">" & row("AccountNumber") & "&nbsp;-&nbsp;" & row("AccountName") & "</div>"
		End If

	End Function

	Private Sub SetMinMax()

		' The ranges overlap. Asset (9) spans types 10 to 14, taking in the Bank type 10 and the
		' AR type 11. Liability (5) spans 20 to 22 and takes in the AP type 20.
		Select Case mlSearchOption
			Case 1		'All accounts
				mlMinAccountType = 0
				mlMaxAccountType = 0
			Case 2		'Bank accounts
				mlMinAccountType = 10
				mlMaxAccountType = 10
			Case 3		'AR accounts
				mlMinAccountType = 11
				mlMaxAccountType = 11
			Case 4		'AP accounts
				mlMinAccountType = 20
				mlMaxAccountType = 20
			Case 5		'Liability Accounts
				mlMinAccountType = 20
				mlMaxAccountType = 22
			Case 6		'Equity Accounts
				mlMinAccountType = 30
				mlMaxAccountType = 32
			Case 7		'Income Accounts
				mlMinAccountType = 40
				mlMaxAccountType = 41
			Case 8		'Expense Accounts
				mlMinAccountType = 50
				mlMaxAccountType = 52
			Case 9		'Asset Accounts
				mlMinAccountType = 10
				mlMaxAccountType = 14
		End Select

	End Sub

	Protected Function SearchTypeDD() As String
		Dim sDD As String

		' The option values are the SetMinMax case numbers, listed in display order, so Asset (9)
		' comes second; the current option is marked selected.
		sDD = "<option value='1'>All Accounts</option>"
		sDD &= "<option value='2'>Bank Accounts</option>"
		sDD &= "<option value='9'>Asset Accounts</option>"
		sDD &= "<option value='3'>AR Accounts</option>"
		sDD &= "<option value='4'>AP Accounts</option>"
		sDD &= "<option value='5'>Liability Accounts</option>"
		sDD &= "<option value='6'>Equity Accounts</option>"
		sDD &= "<option value='7'>Income Accounts</option>"
		sDD &= "<option value='8'>Expense Accounts</option>"

		Return u.DDSetSelected(sDD, mlSearchOption.ToString)

	End Function

	Protected Function SearchTypeName() As String
		' For an option outside 1 to 9 no Case matches, and the function returns Nothing.
		Select Case mlSearchOption
			Case 1
				Return "All Accounts"
			Case 2
				Return "Bank Accounts"
			Case 3
				Return "AR Accounts"
			Case 4
				Return "AP Accounts"
			Case 5
				Return "Liability Accounts"
			Case 6
				Return "Equity Accounts"
			Case 7
				Return "Income Accounts"
			Case 8
				Return "Expense Accounts"
			Case 9
				Return "Asset Accounts"
		End Select

	End Function

End Class
End Namespace
