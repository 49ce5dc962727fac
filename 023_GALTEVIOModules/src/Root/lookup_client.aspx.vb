' Serves a client lookup list for a popup window, either over all clients or over parent companies
' only. Page_Load gathers the caller's settings, including search option, mode, GL company key and
' the Parent flag, from the query string on first load or from posted fields on postback. It then
' calls GetList when Parent is 0 and GetParentList otherwise. GetList runs a stored procedure
' under an optional row cap, using a GL-restricted procedure when the session requires it;
' GetParentList builds its SQL inline. Both bind through PageList, and AddField writes the
' settings back so the next postback reads them again.
Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

Namespace Root

	Public Class lookup_client
		Inherits GALTEVIO.Framework.Lookup ' Used to create a custom lookup page such as employee

		Protected msSearchPhrase As String
		Protected mlSearchOption As Short ' (1) ID (2) Name
		Protected msFormName As String = "Form1"
		Protected msReturnControl As String
		Protected mbPostOpener As Boolean = False
		Protected msPostActionField As String = ""
		Protected msPostActionValue As String = ""
		Private msSort As String = ""
		Private msSearchMode As String = "reports" ' reports, calcrit
		Private mlGLCompanyKey As Long
		Private miParentCompany As Integer = 0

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

				' Defaults to 1 on first load but to 0 on postback when SearchOption is absent;
				' the CLng result is narrowed into the Short field.
				mlSearchOption = CLng(u.OverrideBlank(Request.QueryString("SO"), 1))
				msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
				msSort = "CustomerID"
				'get the web page to call no matter what action taken when user clicks on item in list
				msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
				msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
				If Len(msPostActionValue) > 0 Then
					mbPostOpener = True
				Else
					mbPostOpener = False
				End If

				msSearchMode = u.OverrideBlank(Request.QueryString("Mode"), "reports")
				mlGLCompanyKey = u.OverrideBlank(Request.QueryString("GLK"), 0)
				miParentCompany = u.OverrideBlank(Request.QueryString("Parent"), 0)
				' A nonzero Parent limits the list to parent companies and blanks the show-all
				' checkbox, since GetParentList does not use mbShowAll.
				If miParentCompany = 0 Then
					GetList()
				Else
					Me.msShowAllCheckBox = "&nbsp;"
					GetParentList()
				End If

			Else

				msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
				mlSearchOption = CLng(u.OverrideBlank(Request.Form("SearchOption"), 0))
				msSort = u.OverrideBlank(Request.Form("_sort"))
				msFormName = u.OverrideBlank(Request.Form("FormName"))
				msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))

				mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
				'get the web page to call no matter what action taken when user clicks on item in list
				msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
				msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
				If Len(msPostActionValue) > 0 Then
					mbPostOpener = True
				Else
					mbPostOpener = False
				End If

				msSearchMode = u.OverrideBlank(Request.Form("Mode"), "reports")
				mlGLCompanyKey = u.OverrideBlank(Request.Form("GLK"), 0)
				miParentCompany = u.OverrideBlank(Request.Form("Parent"), 0)
				If miParentCompany = 0 Then
					GetList()
				Else
					Me.msShowAllCheckBox = "&nbsp;"
					GetParentList()
				End If

			End If

			ctlFormButtons.AddButton(" Search ")
			ctlFormButtons.AddButton(" New ", "javascript:NewCompany();")

			' These field names match the keys read from Request.Form on postback; renaming one
			' here without renaming the matching read loses that setting after the first search.
			AddField("FormName", msFormName)
			AddField("ReturnControl", msReturnControl)
			AddField("PostOpener", mbPostOpener.ToString)
			AddField("PostActionField", msPostActionField)
			AddField("PostActionValue", msPostActionValue)
			AddField("Mode", msSearchMode)
			AddField("GLK", CStr(mlGLCompanyKey))
			AddField("Parent", CStr(miParentCompany))
			AddField("_sort", msSort)

		End Sub

		Private Sub GetList()
			Dim dvList As DataView

			'this sets the maximum number of records that will be returned for the record set
			If u.GetAppSetting("MaxRows").Length Then
				d.AutoCloseConnection = False
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, "SET ROWCOUNT " & u.GetAppSetting("MaxRows"), True)
			End If
			' With GL restriction on, the user key, GL company key and mode go to
			' spLookupRestrictClient; otherwise only the company, option and phrase go to
			' spLookupClient.
			If s.RestrictToGLCompany Then
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", s.CompanyKey)
				d.AddParameter("@SearchOption", mlSearchOption)
				d.AddParameter("@SearchPhrase", msSearchPhrase)
				d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
				d.AddParameter("@UserKey", s.UserKey)
				d.AddParameter("@SearchMode", msSearchMode)
				dvList = d.ExecuteDataView("spLookupRestrictClient")
				' On first load only, the query is rerun with an empty search phrase when
				' d.Populated is false, or when exactly one row came back and mbShowAll is set.
				' For example, an opening search of 'AC' that matches one client is replaced by
				' the empty-phrase result. Postbacks keep whatever the typed search returned.
				If Not IsPostBack Then
					If d.Populated Then
						If dvList.Count = 1 And mbShowAll Then
							d.RemoveParameters()
							d.AddParameter("@CompanyKey", s.CompanyKey)
							d.AddParameter("@SearchOption", mlSearchOption)
							d.AddParameter("@SearchPhrase", "")
							d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
							d.AddParameter("@UserKey", s.UserKey)
							d.AddParameter("@SearchMode", msSearchMode)
							dvList = d.ExecuteDataView("spLookupRestrictClient")
						End If
					Else
						d.RemoveParameters()
						d.AddParameter("@CompanyKey", s.CompanyKey)
						d.AddParameter("@SearchOption", mlSearchOption)
						d.AddParameter("@SearchPhrase", "")
						d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
						d.AddParameter("@UserKey", s.UserKey)
						d.AddParameter("@SearchMode", msSearchMode)
						dvList = d.ExecuteDataView("spLookupRestrictClient")
					End If
				End If

			Else

				d.RemoveParameters()
				d.AddParameter("@CompanyKey", s.CompanyKey)
				d.AddParameter("@SearchOption", mlSearchOption)
				d.AddParameter("@SearchPhrase", msSearchPhrase)
				dvList = d.ExecuteDataView("spLookupClient")
				If Not IsPostBack Then
					If d.Populated Then
						If dvList.Count = 1 And mbShowAll Then
							d.RemoveParameters()
							d.AddParameter("@CompanyKey", s.CompanyKey)
							d.AddParameter("@SearchOption", mlSearchOption)
							d.AddParameter("@SearchPhrase", "")
							dvList = d.ExecuteDataView("spLookupClient")
						End If
					Else
						d.RemoveParameters()
						d.AddParameter("@CompanyKey", s.CompanyKey)
						d.AddParameter("@SearchOption", mlSearchOption)
						d.AddParameter("@SearchPhrase", "")
						dvList = d.ExecuteDataView("spLookupClient")
					End If
				End If

			End If

			'this resets the maximum number of records that will be returned for the record set
			If u.GetAppSetting("MaxRows").Length Then
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, "SET ROWCOUNT 0", True)
				d.CloseConnection()
				d.AutoCloseConnection = False
			End If

			With PageList
				.Theme = mlTheme
				.s = s
				.ScrollingList = False
				.ImagePath = "images/"
				.Sort = msSort
				SetPaging(PageList, dvList)
				.DataBind()

				mlRecordCount = .RecordCount
			End With

		End Sub

		''' <summary>
		''' Lists active billable parent companies owned by the session company, matched on client
		''' ID or name according to mlSearchOption. The phrase goes through dbSafeUpperValue and is
		''' wrapped in %, so 'ab' becomes LIKE '%AB%' against the uppercased column, which is a
		''' contains match.
		''' </summary>
		Private Sub GetParentList()
			Dim sSQL As String
			Dim dv As DataView

			If s.RestrictToGLCompany Then

				' In 'reports' mode the list is limited to GL companies the user can access, and
				' further to mlGLCompanyKey only when that key is above 0. Every other mode
				' filters on mlGLCompanyKey directly, so a key of 0 matches only access rows whose
				' GL company is 0.
				Select Case msSearchMode
					Case "reports"
						sSQL = "SELECT distinct c.CompanyKey, c.CompanyName, c.CustomerID " &
								  "  FROM tCompany c (nolock)" &
								  " INNER JOIN tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany' " &
								  " INNER JOIN tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey" &
								  " WHERE c.OwnerCompanyKey = " & s.CompanyKey &
								  " AND c.BillableClient = 1" &
								  " AND uglca.UserKey = " & s.UserKey
						If mlGLCompanyKey > 0 Then
							sSQL &= " AND glca.GLCompanyKey = " & mlGLCompanyKey
						End If
						sSQL = sSQL & " AND c.ParentCompany = 1"
						sSQL = sSQL & " AND c.Active = 1"
						If mlSearchOption = lkpSO_CLIENTID Then
							sSQL = sSQL & " AND (UPPER(c.CustomerID) LIKE '%" & dbSafeUpperValue(msSearchPhrase) & "%')"
						Else
							sSQL = sSQL & " AND (UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue(msSearchPhrase) & "%')"
						End If
						sSQL &= " ORDER BY c.CustomerID, c.CompanyName"
						d.RemoveParameters()
						dv = d.ExecuteDataView(CommandType.Text, sSQL)
					Case Else

						sSQL = "SELECT distinct c.CompanyKey, c.CompanyName, c.CustomerID " &
							"  FROM tCompany c (nolock)" &
							" INNER JOIN tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany' " &
							" WHERE c.OwnerCompanyKey = " & s.CompanyKey &
							" AND c.BillableClient = 1" &
							" AND glca.GLCompanyKey = " & mlGLCompanyKey
						sSQL = sSQL & " AND c.ParentCompany = 1"
						sSQL = sSQL & " AND c.Active = 1"
						If mlSearchOption = lkpSO_CLIENTID Then
							sSQL = sSQL & " AND (UPPER(c.CustomerID) LIKE '%" & dbSafeUpperValue(msSearchPhrase) & "%')"
						Else
							sSQL = sSQL & " AND (UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue(msSearchPhrase) & "%')"
						End If
						sSQL &= " ORDER BY c.CustomerID, c.CompanyName"
						d.RemoveParameters()
						dv = d.ExecuteDataView(CommandType.Text, sSQL)

				End Select

			Else

				' Without GL restriction no access tables are joined, so every matching parent
				' company of the owner is listed.
				sSQL = "SELECT CompanyKey, CompanyName, CustomerID " &
					"  FROM tCompany (nolock)" &
					" WHERE OwnerCompanyKey = " & s.CompanyKey &
					" AND BillableClient = 1"
				sSQL = sSQL & " AND ParentCompany = 1"
				sSQL = sSQL & " AND Active = 1"
				If mlSearchOption = lkpSO_CLIENTID Then
					sSQL = sSQL & " AND (UPPER(CustomerID) LIKE '%" & dbSafeUpperValue(msSearchPhrase) & "%')"
				Else
					sSQL = sSQL & " AND (UPPER(CompanyName) LIKE '%" & dbSafeUpperValue(msSearchPhrase) & "%')"
				End If
				sSQL &= " ORDER BY CustomerID, CompanyName"
				d.RemoveParameters()
				dv = d.ExecuteDataView(CommandType.Text, sSQL)

			End If

			With PageList
				.Theme = mlTheme
				.s = s
				.ScrollingList = False
				.ImagePath = "images/"
				.Sort = msSort
				SetPaging(PageList, dv)
				.DataBind()

				mlRecordCount = .RecordCount

			End With

		End Sub
		''' <summary>
		''' Runs the value through u.DBSafe and uppercases it, to match the UPPER() columns compared
		''' in GetParentList.
		''' </summary>
		Private Function dbSafeUpperValue(ByVal value As String) As String
			Return u.DBSafe(value).ToUpper
		End Function

		''' <summary>
		''' Builds the ID and Name options with the localized client label and marks the one equal
		''' to mlSearchOption as selected. The local s shadows the page's s, so the label lookup has
		''' to go through Me.s.
		''' </summary>
		Protected Function SearchTypeDD() As String
			Dim s As String = "<option value='" & lkpSO_CLIENTID & "'>" & Me.s.LangS("Client") & " ID</option>" & _
				"<option value='" & lkpSO_CLIENTNAME & "'>" & Me.s.LangS("Client") & " Name</option>"

			Return u.DDSetSelected(s, mlSearchOption.ToString)
		End Function

	End Class

End Namespace
