' Shows a popup list of payment vouchers for one vendor, taken from sptPaymentGetVoucherLookup and
' paged in PageList. Page_Load reads its settings from the query string on the first request and
' from hidden fields on postbacks. It then calls GetList and writes the settings back with
' AddField so the next postback can restore them. The search phrase here serves as a vendor key
' rather than free text.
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


Namespace Root 
	
Public Class lookup_voucher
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

		' The first load sorts by InvoiceNumber; later sorts come from the _sort hidden field,
		' which is written back at the end of this method.
		If Not IsPostBack Then

			msFormName = u.OverrideBlank(request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(request.QueryString("RC"))
			mlSearchOption = u.OverrideBlank(request.QueryString("SO"), 1, "")
			msSearchPhrase = u.OverrideBlank(request.QueryString("Search"))
			msSort = "InvoiceNumber"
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
			' mbPostOpener ends up True only when a post-action value is present, whatever the
			' posted PostOpener field said.
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If
			GetList()
		End If

		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString())
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("_sort", msSort)
	End Sub

	Private Sub GetList()

		' The phrase must hold a numeric vendor key. A blank or other text passes vendor key 0.
		d.AddParameter("@VendorKey", If(IsNumeric(msSearchPhrase), CLng(msSearchPhrase), 0L))

		Dim dv		As DataView = d.ExecuteDataView( "sptPaymentGetVoucherLookup")
		' The sort is applied to the view itself rather than through PageList.Sort. It is skipped
		' when no sort was given or no view came back, so a blank _sort keeps the procedure's own
		' row order.
		If msSort.Length > 0 And dv IsNot Nothing Then dv.Sort = msSort

		' Theme and session go onto PageList before SetPaging and DataBind, and mlRecordCount is
		' taken only after binding.
		PageList.s = s
		PageList.Theme = mlTheme
		SetPaging(PageList, dv)
		DataBind()
		mlRecordCount = PageList.RecordCount


	End Sub

End Class

End Namespace
