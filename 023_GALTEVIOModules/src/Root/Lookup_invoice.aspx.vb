' Serves an invoice picker that lists rows from sptCheckGetInvoiceLookup for the phrase typed as
' the client. Page_Load reads settings from the query string on the first request or from posted
' fields afterwards, and calls GetList in both cases. It then writes the settings back with
' AddField, including the search phrase and option, so the next postback finds them.
Namespace Root
Public Class lookup_invoice
	Inherits GALTEVIO.Framework.Lookup

	Protected msSearchPhrase As String
	Protected mlSearchOption As Short

	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	Private msSort As String = ""

#Region "  Web Form Designer Generated Code  "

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
			mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
			msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
			' The initial sort is by invoice number; later sorts come from the posted _sort field.
			msSort = "InvoiceNumber"
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))

			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			GetList()
		Else
			msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
			mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0, "")
			msSort = u.OverrideBlank(Request.Form("_sort"))

			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))

			' PostOpener is recomputed from PostActionValue, so any posted PostOpener value is
			' replaced.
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
		AddField("SearchOption", CStr(mlSearchOption))
		AddField("_sort", msSort)

	End Sub

	Private Sub GetList()

		' The typed search phrase is what the procedure receives as @ClientKey.
		d.AddParameter("@ClientKey", msSearchPhrase)
		Dim DV As DataView = d.ExecuteDataView("sptCheckGetInvoiceLookup")

		' The posted sort is applied straight to the DataView, so "InvoiceNumber" orders by that
		' column. An empty sort or a missing view keeps the order the procedure returned.
		If msSort.Length > 0 And DV IsNot Nothing Then
			DV.Sort = msSort
		End If

		SetPaging(PageList, DV)
		PageList.s = s
		PageList.Theme = mlTheme
		' This binds the whole page rather than only PageList, so data-binding expressions
		' elsewhere on the page are evaluated too.
		Me.DataBind()
		mlRecordCount = PageList.RecordCount

	End Sub

	Protected Function SearchTypeDD() As String
		Dim sDD As String

		' The option labels are built from LangS("Client") text, giving an ID choice with value 1
		' and a Name choice with value 2.
		sDD = "<option value='1'>" & s.LangS("Client") & " ID</option><option value='2'>" & s.LangS("Client") & " Name</option>"

		Return u.DDSetSelected(sDD, mlSearchOption.ToString)

	End Function


End Class
End Namespace
