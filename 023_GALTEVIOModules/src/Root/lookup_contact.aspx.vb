' Serves a contact lookup list for a popup window from sptCompanyGetContactLookup, filtered by a
' search phrase and a record type. Page_Load reads the settings from the query string on first
' load or from posted fields afterwards. GetList runs the procedure and binds PageList, and
' FormatContact renders each row's Select link.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Root
	Public Class lookup_contact
		Inherits GALTEVIO.Framework.Lookup ' Used to create a custom lookup page such as employee

		Protected msSearchPhrase As String
		Protected mlSearchOption As Short ' (1) ID (2) Name
		Protected msFormName As String = "Form1"
		Protected msReturnControl As String
		Protected mbPostOpener As Boolean = False
		Protected msPostActionField As String = ""
		Protected msPostActionValue As String = ""
		Private msSort As String = ""
		Protected miType As Short = 0 'id of the user record type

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
			InitLookup()

			InitPage() 'Must be called to setup all common page variable
			msStyle = "styles.aspx?CK=" & s.CompanyKey

			msSort = u.OverrideBlank(Request.Form("_sort"))
			If Not IsPostBack Then
				msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
				msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
				msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
				msSort = "UserName"

				msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
				msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
				' Type comes from the query string on first load and is kept in a field, so every
				' postback sends the same @Type.
				miType = CShort(u.OverrideBlank(Request.QueryString("Type"), 0))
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

				mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
				msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
				msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
				miType = CShort(u.OverrideBlank(Request.Form("Type"), 0))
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
			AddField("Type", CStr(miType))
			AddField("_sort", msSort)

		End Sub

		Private Sub GetList()

			' The company key comes from the session's LoggedCompanyKey value, and the typed
			' phrase is passed as @CustomerID.
			d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
			d.AddParameter("@CustomerID", msSearchPhrase)
			d.AddParameter("@Type", miType)

			Dim dv As DataView = d.ExecuteDataView("sptCompanyGetContactLookup")
			' A null view skips sorting; on first load the sort is UserName.
			If msSort.Length > 0 And dv IsNot Nothing Then
				dv.Sort = msSort
			End If

			SetPaging(PageList, dv)
			PageList.s = s
			PageList.Theme = mlTheme
			' Me.DataBind binds the whole page, including PageList and any data-binding
			' expressions in the markup.
			Me.DataBind()

			mlRecordCount = PageList.RecordCount
		End Sub

		''' <summary>
		''' Builds the Select link that hands the contact's user name to the client-side Select
		''' function. Apostrophes become '|', so O'Neil is passed as O|Neil. The name is then
		''' JavaScript-string encoded, and % is turned into %25 because a javascript: URL is
		''' percent-decoded before it runs. Finally it is HTML-attribute encoded so it can sit
		''' inside the href.
		''' </summary>
		protected Function FormatContact(ByVal row As DataRowView) as String
			Dim sUserName As String = u.OverrideNull(row("UserName"))
			sUserName = sUserName.Replace("'", "|")
			sUserName = HttpUtility.JavaScriptStringEncode(sUserName).Replace("%", "%25")
			sUserName = HttpUtility.HtmlAttributeEncode(sUserName)
			Return "<a class=ul href=""javascript:Select('" & sUserName & "');"">Select</a>"
		End Function
	End Class
End Namespace
