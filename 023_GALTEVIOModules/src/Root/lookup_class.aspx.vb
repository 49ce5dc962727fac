' Serves a lookup list of classes for a popup window, filtered by a search phrase and shown
' through PageList with paging and sorting. Page_Load reads the caller's settings from the query
' string on first load and from posted form fields afterwards, then calls GetList, which runs
' sptClassGetLookup and binds the result. AddField writes the settings back under the same names
' Page_Load reads on postback, so they carry from one request to the next.
Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Namespace Root

	Public Class lookup_class
		Inherits GALTEVIO.Framework.Lookup
		Protected msSearchPhrase As String
		Protected mlSearchOption As Short
		Protected msFormName As String = "Form1"
		Protected msReturnControl As String
		Protected mbPostOpener As Boolean = False
		Protected msPostActionField As String = ""
		Protected msPostActionValue As String = ""
		Private msSort As String = ""

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: The Web Form Designer requires this method call
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			ClientVendorAllowed = True
			InitPage() 'Must be called to setup all common page variables
			InitLookup()
			msStyle = "styles.aspx?CK=" & s.CompanyKey

			' Read here but overwritten in both branches: the first load forces ClassID, and a
			' postback rereads the same field.
			msSort = u.OverrideBlank(Request.Form("_sort"))
			If Not IsPostBack Then
				msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
				msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
				msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
				msSort = "ClassID"

				msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
				msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
				' PostOpener depends only on whether a post-action value was given; for example
				' PA=Save makes it True, and a missing PA makes it False.
				If Len(msPostActionValue) > 0 Then
					mbPostOpener = True
				Else
					mbPostOpener = False
				End If

				GetList()
			Else
				msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
				msSort = u.OverrideBlank(Request.Form("_sort"))
				msFormName = u.OverrideBlank(Request.Form("FormName"))
				msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))

				' The posted PostOpener value is parsed, but the length test below replaces it, so
				' the post-action value alone decides it.
				mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
				msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
				msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
				If Len(msPostActionValue) > 0 Then
					mbPostOpener = True
				Else
					mbPostOpener = False
				End If

				GetList()
			End If

			AddField("FormName", msFormName)
			AddField("ReturnControl", msReturnControl)
			AddField("PostOpener", mbPostOpener.ToString)
			AddField("PostActionField", msPostActionField)
			AddField("PostActionValue", msPostActionValue)
			AddField("SearchPhrase", msSearchPhrase)
			AddField("_sort", msSort)

		End Sub

		Private Sub GetList()
			Dim isShowAll As Integer

			' ShowAll is sent as 1 only on the first load and only when mbShowAll is set; every
			' postback searches with 0.
			If IsPostBack = False And mbShowAll Then
				isShowAll = 1
			Else
				isShowAll = 0
			End If

			d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
			d.AddParameter("@ClassID", msSearchPhrase)

			d.AddParameter("@ShowAll", isShowAll)

			Dim dv As DataView = d.ExecuteDataView("sptClassGetLookup")
			' A blank sort keeps the row order the procedure returned, and a null view skips
			' sorting.
			If msSort.Length > 0 And dv IsNot Nothing Then
				dv.Sort = msSort
			End If

			SetPaging(PageList, dv)
			PageList.s = s
			PageList.Theme = mlTheme
			Me.DataBind()

			mlRecordCount = PageList.RecordCount

		End Sub

	End Class

End Namespace
