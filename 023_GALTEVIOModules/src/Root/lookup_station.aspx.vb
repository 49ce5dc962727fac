' Lists a company's stations in a paged lookup, searching the vendor list by the entered phrase
' within the chosen media type and showing only active rows. Page_Load takes its settings from the
' query string on the first request and from the posted form on postbacks. It then calls GetList
' to query and bind, and stores the settings with AddField for the next postback.
Namespace Root
Public Class lookup_station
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
		'CODEGEN: The Web Form Designer requires this method call
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here

		ClientVendorAllowed = True

		InitPage()
		InitLookup()  'All Lookups must include this call
		msStyle = "styles.aspx?CK=" & s.CompanyKey
		msSort = u.OverrideBlank(Request.Form("_sort"))

		If Not IsPostBack Then

			'Load up user entered values from URL query string
			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
			' SO picks the media type sent to the query. It is 1 when absent on the first request,
			' while a postback missing SearchOption gives 0.
			mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
			msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
			msSort = "StationID"
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))

			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			GetList()

		Else

			' Postbacks read the phrase and option from the page's own posted fields rather than
			' from the query string.
			msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
			mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0, "")
			msSort = u.OverrideBlank(Request.Form("_sort"))
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))

			' Recomputed from the posted action value, replacing the posted PostOpener flag.
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			GetList()
		End If

		'Save opener values
		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("_sort", msSort)
		AddField("SearchOption", mlSearchOption)
	End Sub

	Private Sub GetList()

		'Populate the ListView List
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		' The search phrase is sent, through DBValue, as the vendor ID filter.
		d.AddParameter("@VendorID", u.DBValue(msSearchPhrase), 0, 0)
		d.AddParameter("@MediaType", mlSearchOption, 0, 0)
		Dim DV As DataView
		DV = d.ExecuteDataView("sptCompanyMediaGetVendorList")

		If Not IsNothing(DV) Then
			' Only on the first request with mbShowAll set, a search returning at most one row is
			' rerun with "%" so the whole list for the media type appears.
			If DV.Count <= 1 And Not IsPostBack And mbShowAll Then
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				d.AddParameter("@VendorID", u.DBValue("%"), 0, 0)
				d.AddParameter("@MediaType", mlSearchOption, 0, 0)
				DV = d.ExecuteDataView("sptCompanyMediaGetVendorList")
			End If
		End If

		' Only rows with Active = 1 are listed, and the sort column is applied only when one was
		' given.
		DV.RowFilter = "Active=1"
		If msSort.Length > 0 And DV IsNot Nothing Then
			DV.Sort = msSort
		End If

		SetPaging(PageList, DV)

		PageList.s = s
		PageList.Theme = mlTheme
		DataBind()

		mlRecordCount = PageList.RecordCount

	End Sub

End Class
End Namespace
