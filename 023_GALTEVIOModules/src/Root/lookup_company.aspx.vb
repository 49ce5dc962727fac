' Serves a company lookup list for a popup window, drawn from tCompany together with its primary
' contact and default address. Page_Load reads the caller's settings from the query string on
' first load or from posted fields on postback. GetList then builds the SQL from the user's rights
' and the search phrase and binds it to PageList. The search option decides both whether the first
' load lists anything and whether only parent companies are shown.
Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Namespace Root

	Public Class lookup_company
		Inherits GALTEVIO.Framework.Lookup ' Used to create a custom lookup page such as employee

		Protected msSearchPhrase As String
		Protected mlSearchOption As Short ' (1) ID (2) Name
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

			msSort = u.OverrideBlank(Request.Form("_sort"))
			If Not IsPostBack Then
				msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
				msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
				mlSearchOption = CLng(u.OverrideBlank(Request.QueryString("SO"), 1))
				msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
				msSort = "CompanyName"

				msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
				msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
				If Len(msPostActionValue) > 0 Then
					mbPostOpener = True
				Else
					mbPostOpener = False
				End If

				' On first load the list is built only for the name option; with any other option
				' the list stays empty until the first postback.
				If mlSearchOption = lkpSO_CLIENTNAME Then
					GetList()
				End If

			Else
				msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
				mlSearchOption = CLng(u.OverrideBlank(Request.Form("SearchOption"), 0))
				msSort = u.OverrideBlank(Request.Form("_sort"))
				msFormName = u.OverrideBlank(Request.Form("FormName"))
				msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))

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

			ctlFormButtons.AddButton(" Search ")

			AddField("FormName", msFormName)
			AddField("ReturnControl", msReturnControl)
			AddField("PostOpener", mbPostOpener.ToString)
			AddField("PostActionField", msPostActionField)
			AddField("PostActionValue", msPostActionValue)
			' SearchOption is carried in a field, so a postback keeps both the dropdown choice and
			' the parent-company filter.
			AddField("SearchOption", CStr(mlSearchOption))
			AddField("_sort", msSort)

		End Sub

		Private Sub GetList()
			d.RemoveParameters()

			Dim sSQL As String =
				"select c.CompanyName, c.ContactOwnerKey, c.ParentCompany, a.Address1, c.CompanyKey," &
				" c.Phone as Phone, u.UserKey, isnull(u.FirstName, '') + ' ' + isnull(u.LastName,'') as ContactName"
			sSQL &=
				" FROM tCompany c (nolock)" &
				" LEFT OUTER JOIN tUser u (nolock) ON c.PrimaryContact = u.UserKey" &
				" LEFT OUTER JOIN tAddress a (nolock) on c.DefaultAddressKey = a.AddressKey"
			sSQL &=
				" WHERE c.OwnerCompanyKey = " & s.CompanyKey & " and c.Active = 1 "

			' Without the cm_showall right, only companies whose contact owner is the current user
			' are listed.
			If Not s.Right("cm_showall") Then
				sSQL &= " AND c.ContactOwnerKey = " & s.UserKey
			End If

			' Without cm_alldb, a company is kept if it is assigned to a contact database the user
			' belongs to, or if it is in none of the owner company's contact databases.
			If Not s.Right("cm_alldb") Then
				sSQL &= " AND ("
				sSQL &= " c.CompanyKey in (Select distinct cda.CompanyKey from tContactDatabaseAssignment cda (nolock)"
				sSQL &= " inner join tContactDatabaseUser cdu (nolock) on cda.ContactDatabaseKey = cdu.ContactDatabaseKey "
				sSQL &= " Where cdu.UserKey = " & s.UserKey & ")"

				sSQL &= " OR "

				sSQL &= " c.CompanyKey not in (Select cda.CompanyKey from tContactDatabaseAssignment cda (nolock)"
				sSQL &= " inner join tContactDatabase cd (nolock) on cda.ContactDatabaseKey = cd.ContactDatabaseKey "
				sSQL &= " Where cd.CompanyKey = " & s.CompanyKey & ")"

				sSQL &= ")"
			End If

			' This is a prefix match on the name: 'Acme' becomes LIKE 'Acme%', and an empty phrase
			' adds no filter.
			If Len(msSearchPhrase) > 0 Then
				sSQL &= " AND c.CompanyName LIKE '" & u.DBSafe(msSearchPhrase) & "%'"
			End If

			sSQL &=
				" ORDER BY c.CompanyName"

			With PageList
				.Theme = mlTheme
				.s = s
				.ScrollingList = False
				.ImagePath = "images/"
				' The SQL already orders by CompanyName; the posted sort, which is CompanyName on
				' first load, is handed to PageList.
				.Sort = msSort

				Dim data As DataView = d.ExecuteDataView(CommandType.Text, sSQL)
				SetPaging(PageList, data)
				' The parent-company limit is applied as a RowFilter on PageList after SetPaging
				' rather than in the SQL.
				If mlSearchOption = lkpSO_CLIENTNAME Then
					.RowFilter = "ParentCompany = 1"
				End If

				.DataBind()
				mlRecordCount = .RecordCount
			End With
		End Sub

		protected Function SearchTypeDD() As String
			Dim s As String = "<option value='" & lkpSO_CLIENTID & "'>" & Me.s.LangS("Client") & " ID</option>" & _
				"<option value='" & lkpSO_CLIENTNAME & "'>" & Me.s.LangS("Client") & " Name</option>"

			Return u.DDSetSelected(s, mlSearchOption.ToString)
		End Function

	End Class

End Namespace
