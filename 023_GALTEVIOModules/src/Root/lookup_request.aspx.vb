Namespace Root
Public Class lookup_request
	Inherits GALTEVIO.Framework.Lookup

	'
	'Variables set in InitLookup
	'
	Protected msSearchPhrase As String
	Protected mlSearchOption As Short

	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	Protected msClientID As String = ""
	Dim msSort As String = ""

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	'NOTE: The following procedure is required by the Web Form Designer
	'Do not modify it using the code editor.
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		ClientVendorAllowed = True
		InitPage("", "")
		InitLookup()
		msStyle = "styles.aspx?CK=" & s.CompanyKey
		msSort = u.OverrideBlank(Request.Form("_sort"))

		If Not (IsPostBack) Then
			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
			mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
			'Read form values from the querystring
			msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
			msClientID = u.OverrideBlank(Request.QueryString("ClientID"))
			msSort = "RequestID"
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If
			GetList()
		Else
			'Read form values from the form
			msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
			mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0, "")
			msSort = u.OverrideBlank(Request.Form("_sort"))
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			msClientID = u.OverrideBlank(Request.QueryString("ClientID"))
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
		AddField("SearchOption", mlSearchOption)
		AddField("ClientID", msClientID)
		AddField("_sort", msSort)

	End Sub

	Private Sub GetList()
		Dim lCompanyKey As Long

		If s.Session("LoggedOwnerCompanyKey", 0) = 0 Then
			lCompanyKey = f.ValidClient(s.CompanyKey, msClientID, 0, 0)
		Else
			lCompanyKey = s.Session("ClientVendorKey", 0)
		End If

		'get the list of requests(views) associated with this client
		d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"), 0, 0)
		d.AddParameter("@Status", 4, 0, 0)
		d.AddParameter("@ClientKey", lCompanyKey, 0, 0)
		d.AddParameter("@RequestDefKey", 0, 0, 0)
		With PageList
			.ImagePath = "images/"
			.s = s
			.Theme = mlTheme
			.Sort = msSort

			Dim dv As DataView = d.ExecuteDataView("sptRequestGetList")

			SetPaging(PageList, dv)
			Me.DataBind()
			mlRecordCount = PageList.RecordCount
		End With

	End Sub

	Protected Function SearchTypeDD() As String
		Dim sOptions As String

		sOptions = "<option value='1'>" & s.LangS("Client") & " ID</option><option value='2'>" & s.LangS("Client") & " Name</option>"
		Return u.DDSetSelected(sOptions, mlSearchOption.ToString)

	End Function

End Class
End Namespace
