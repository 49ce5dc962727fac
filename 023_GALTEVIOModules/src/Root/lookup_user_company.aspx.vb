' Serves a lookup popup that lists users through the sptUserCompanyGet procedure for a given
' company key, with an optional search phrase and option. Page_Load reads its settings from the
' query string on the first request and from posted fields afterwards, then calls GetList on both
' paths. GetList queries, pages and binds PageList. Hidden fields written at the end carry the
' company key, target form, return control, post action and sort into the next postback.
Namespace Root

Public Class lookup_user_company
	Inherits GALTEVIO.Framework.Lookup

	Protected msSearchPhrase As String
	Protected mlSearchOption As Short
	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	Private msSort As String = ""
	Protected mlCompanyKey As Long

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
		msSort = u.OverrideBlank(Request.Form("_sort"))

		If Not IsPostBack Then

			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
			' The search option falls back to 1, Last Name in SearchTypeDD, here but to 0 on
			' postback.
			mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1)
			' The phrase is cut to 20 characters to fit the VarChar 20 parameter in GetList.
			msSearchPhrase = Left(u.OverrideBlank(Request.QueryString("Search")), 20)
			msSort = "LastName"

			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
			' A post action value sets mbPostOpener; it is recomputed the same way on postback,
			' ignoring the posted flag.
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			mlCompanyKey = u.OverrideBlank(Request.QueryString("CompanyKey"), 0)

			GetList()

		Else

			msSearchPhrase = Left(u.OverrideBlank(Request.Form("SearchPhrase"), ""), 20)
			mlSearchOption = CShort(u.OverrideBlank(Request.Form("SearchOption"), 0))
			msSort = u.OverrideBlank(Request.Form("_sort"))
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If
			mlCompanyKey = u.OverrideBlank(Request.Form("CompanyKey"), 0)

			GetList()

		End If


		ctlFormButtons.AddButton(" Search ")
		AddField("CompanyKey", mlCompanyKey)

		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("_sort", msSort)

	End Sub

	''' <summary>
	''' Sends the search option and phrase only when a phrase exists; otherwise both parameters get
	''' u.DBValue("").
	''' </summary>
	Private Sub GetList()
		Dim dv As DataView

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))

		If msSearchPhrase.Length > 0 Then
			d.AddParameter("@SearchOption", SqlDbType.Int, 16, mlSearchOption)
			d.AddParameter("@SearchPhrase", SqlDbType.VarChar, 20, msSearchPhrase)
		Else
			d.AddParameter("@SearchOption", SqlDbType.Int, 16, u.DBValue(""))
			d.AddParameter("@SearchPhrase", SqlDbType.VarChar, 20, u.DBValue(""))
		End If

		dv = d.ExecuteDataView(CommandType.StoredProcedure, "sptUserCompanyGet")

		' Only on the first request: when d.Populated is false the procedure reruns without a
		' search, and with one match and mbShowAll set it also reruns unfiltered.
		If Not IsPostBack Then
			If d.Populated Then
				If dv.Count = 1 And mbShowAll Then
					'If there is only one record we need to grab it and set it to select
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
					d.AddParameter("@SearchOption", SqlDbType.Int, 16, u.DBValue(""))
					d.AddParameter("@SearchPhrase", SqlDbType.VarChar, 20, u.DBValue(""))
					dv = d.ExecuteDataView(CommandType.StoredProcedure, "sptUserCompanyGet")

				End If
			Else
				'GET ALL
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
				d.AddParameter("@SearchOption", SqlDbType.Int, 16, u.DBValue(""))
				d.AddParameter("@SearchPhrase", SqlDbType.VarChar, 20, u.DBValue(""))

				dv = d.ExecuteDataView(CommandType.StoredProcedure, "sptUserCompanyGet")
			End If
		End If

		With PageList
			.Theme = mlTheme
			.s = s
			.ScrollingList = False
			.ImagePath = "images/"
			' Sort comes straight from msSort, LastName on the first request.
			.Sort = msSort

			SetPaging(PageList, dv)

			.DataBind()

			' Record count is taken after binding so it reflects the final view.
			mlRecordCount = .RecordCount
		End With

	End Sub


	''' <summary>
	''' Option 1 is Last Name and 2 First Name; mlSearchOption is passed as a string, so the
	''' postback fallback of 0 matches neither option.
	''' </summary>
	Protected Function SearchTypeDD() As String
		Dim sb As String

		sb = "<option value='1'>Last Name</option><option value='2'>First Name</option>"

		Return u.DDSetSelected(sb, mlSearchOption.ToString())
	End Function

End Class

End Namespace
