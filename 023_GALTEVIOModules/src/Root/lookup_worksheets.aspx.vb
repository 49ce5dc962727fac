' Lists billing worksheets in a paged popup with a checkbox on each row, so several can be picked
' at once. Page_Load restores its settings from the query string on the first request and from
' hidden fields on postbacks, including BillingKey and BillingMethod. It then calls GetList, which
' passes the company and billing keys to spLookupBillingWorksheet and binds the result to
' PageList. The closing AddField calls write every setting back so the next postback sees the same
' state.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports wjf = GALTEVIO.Framework
Imports System.IO
Imports System.Timers
Imports System.Data.SqlClient
Imports Google.Dfa
Imports Google.Ads.Dfa

Namespace Root
Public Class lookup_worksheets
	Inherits GALTEVIO.Framework.Lookup

	Protected msSearchPhrase As String
	Protected mlSearchOption As Short
	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	Private msSort As String = ""
	Protected mlBillingKey As Long
	''' <summary>
	''' Carried between requests in the BillingMethod hidden field, read from the query string on
	''' the first load and from the form afterwards.
	''' </summary>
	Protected miBillingMethod As Short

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		
		ClientVendorAllowed = True
		InitPage()
		InitLookup()
		
		msStyle = "styles.aspx?CK=" & s.CompanyKey

		msSort = u.OverrideBlank(request.Form("_sort"))

		If Not IsPostBack Then

			msFormName = u.OverrideBlank(request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(request.QueryString("RC"))
			mlSearchOption = u.OverrideBlank(request.QueryString("SO"), 1, "")
			msSearchPhrase = u.OverrideBlank(request.QueryString("Search"))
			mlBillingKey = u.OverrideBlank(request.QueryString("BillingKey"), 0, "")
			miBillingMethod = u.OverrideBlank(request.QueryString("BillingMethod"), 1, "")
			' The first load sorts by BillingID; postbacks take the sort from the _sort field
			' written at the end of this method.
			msSort = "BillingID"
			msPostActionField = u.OverrideBlank(request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(request.QueryString("PA"))
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			GetList()
		Else

			msSearchPhrase = u.OverrideBlank(request.Form("SearchPhrase"), "")
			mlSearchOption = u.OverrideBlank(request.Form("SearchOption"), 0, "")
			msSort = u.OverrideBlank(request.Form("_sort"))
			msFormName = u.OverrideBlank(request.Form("FormName"))
			msReturnControl = u.OverrideBlank(request.Form("ReturnControl"))
			mbPostOpener = u.OverrideBlank(request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(request.Form("PostActionValue"))
			mlBillingKey = u.OverrideBlank(request.Form("BillingKey"), 0, "")
			miBillingMethod = u.OverrideBlank(request.Form("BillingMethod"), 1, "")

			' mbPostOpener ends up True only when a post-action value is present, whatever the
			' posted PostOpener field said.
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			GetList()
		End If

		' The button runs the client-side GetSelected() script, and the rows on the page carry the
		' checkboxes built by Selected.
		ctlFormButtons.AddButton("Add Selected", "add", "button", "GetSelected();")

		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString())
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("_sort", msSort)
		AddField("BillingKey", CStr(mlBillingKey))
		AddField("BillingMethod", CStr(miBillingMethod))

	End Sub

	Private Sub GetList()

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@BillingKey", mlBillingKey)

		' Theme, sort and display settings go onto PageList before SetPaging receives the view and
		' DataBind runs, and mlRecordCount is read from the bound list.
		With PageList
			.Theme = mlTheme
			.s = s
			.ScrollingList = False
			.ImagePath = "images/"
			.Sort = msSort
			SetPaging(PageList, d.ExecuteDataView("spLookupBillingWorksheet"))
			.DataBind()
			mlRecordCount = .RecordCount
		End With

	End Sub

	''' <summary>
	''' The second label is built from s.LangS("Client") followed by " Name", and the current
	''' mlSearchOption is passed along so the last choice shows as selected.
	''' </summary>
	Protected Function SearchTypeDD() As String
		Dim sDD As String

		sDD = "<option value='1'>Project Number</option>" _
		& "<option value='2'>" & s.LangS("Client") & " Name</option>"


		Return u.DDSetSelected(sDD, mlSearchOption.ToString)
	End Function

	''' <summary>
	''' Builds one checkbox per grid row, using BillingKey as both the value and the name suffix.
	''' For example, BillingKey 42 gives value='42' and name='Sel_42', so each row's box has its own
	''' name.
	''' </summary>
	Protected Function Selected(ByVal row As DataRowView) As String
		Return "<INPUT type='checkbox' value='" & row("BillingKey") & "' name='Sel_" & row("BillingKey") & "' >"
	End Function
End Class
End Namespace
