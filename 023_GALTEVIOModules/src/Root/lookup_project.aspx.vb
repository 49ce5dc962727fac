' Serves a project lookup page. On first load it reads its filter settings from the query string,
' and on postback it reads them from posted fields. It then builds a SELECT over projects and
' binds the result to PageList. Page_Load fills the protected fields, derives mbShowStatus and
' mbPostOpener, calls GetList, which calls BuildSQL, and finally writes the fields back as hidden
' fields so the next postback reads them again. The dropdown functions return option HTML with the
' current field value selected, so they depend on Page_Load having set those fields. BuildSQL may
' change mlUserKey, msSearchPhrase and msSort while building the query.
Imports System.Text
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework

Namespace Root
Public Class lookup_project
	Inherits GALTEVIO.Framework.Lookup

	'
	'Variables set in InitLookup
	'
	Protected msSearchPhrase As String
	''' <summary>
	''' 1 = project number, 2 = project name, 3 = client ID, 4 = client name, as used by
	''' SearchTypeDD and BuildSQL.
	''' </summary>
	Protected mlSearchOption As Short

	''' <summary>
	''' These fields round-trip between requests through the hidden fields registered at the end of
	''' Page_Load.
	''' </summary>
	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	Protected miTemplate As Short = 0
	''' <summary>
	''' Column list for ORDER BY; BuildSQL resets it to ProjectNumber unless it holds only word
	''' characters, spaces, commas and dots.
	''' </summary>
	Dim msSort As String = ""
	''' <summary>
	''' Chooses the active/closed filter in BuildSQL: 1 not closed, 2 active, 3 by project status
	''' key, 4 time-active status and not closed, 5 expense-active status and not closed.
	''' </summary>
	Protected miActiveOption As Short
	Protected mbShowStatus As Boolean
	''' <summary>
	''' Only used when miActiveOption is 3: a positive value picks one status, -1 means active
	''' projects, -2 inactive projects, -3 all projects with no condition.
	''' </summary>
	Protected mlProjectStatusKey As Long
	Protected mlProjectBillingStatusKey As Long
	Protected mlUserKey As Long
	Protected mlClientKey As Long
	Protected mlProjectTypeKey As Long
	Protected mlGLCompanyKey As Long
	Protected mlOfficeKey As Long
	''' <summary>
	''' 1 means BuildSQL filters on mlGLCompanyKey (and miSearchOffice on mlOfficeKey), provided the
	''' company setting for GL companies or offices is on.
	''' </summary>
	Protected miSearchGLCompany As Integer = 1
	Protected miSearchOffice As Integer = 1
	''' <summary>
	''' 1 makes BuildSQL test the prjChargeAny right; any other value tests prjAccessAny.
	''' </summary>
	Protected miAccountingTypeLookup As Short
	Protected miBillingMethod As Short = 0
	''' <summary>
	''' "transactions" skips the GL company access restriction in BuildSQL; any other mode applies
	''' it.
	''' </summary>
	Dim msSearchMode As String = "reports"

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
		' On first load this is overwritten with ProjectNumber below; on postback it is read again
		' from the same field.
		msSort = u.OverrideBlank(Request.Form("_sort"))
		SetFocus("SearchPhrase")
		If Not IsPostBack Then
			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
			mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
			' -1 selects "All Active Projects"; 0 for billing status and type adds no condition in
			' BuildSQL, which only filters on keys above 0.
			mlProjectStatusKey = -1
			mlProjectBillingStatusKey = 0
			mlProjectTypeKey = 0
			'Read form values from the querystring
			msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
			msSort = "ProjectNumber"
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
			miActiveOption = u.OverrideBlank(Request.QueryString("AO"), 2, "")
			miTemplate = u.OverrideBlank(Request.QueryString("Template"), 0, "")
			miAccountingTypeLookup = u.OverrideBlank(Request.QueryString("AT"), 1, "")
			miBillingMethod = u.OverrideBlank(Request.QueryString("BM"), 0, "")
			' Template lookups switch to status filtering with -3, so no active/closed condition
			' is added; BuildSQL also adds p.Template = 1 and drops the assignment restriction.
			If miTemplate = 1 Then
				miActiveOption = 3
				mlProjectStatusKey = -3
			End If
			mlUserKey = u.OverrideBlank(Request.QueryString("UserKey"), s.UserKey, "")
			' A non-empty ClientID takes precedence over ClientKey.
			If u.OverrideBlank(Request.QueryString("ClientID")).Length > 0 Then
				mlClientKey = f.ValidClient(s.CompanyKey, u.OverrideBlank(Request.QueryString("ClientID")), 0, -1)
			Else
				mlClientKey = u.OverrideBlank(Request.QueryString("ClientKey"), 0, "")
			End If
			mlGLCompanyKey = u.OverrideBlank(Request.QueryString("GLCompanyKey"), -1, "")
			' A GL company key of -1 turns the GL company filter off; the office key below works
			' the same way.
			If mlGLCompanyKey = -1 Then
				miSearchGLCompany = 0
			End If
			mlOfficeKey = u.OverrideBlank(Request.QueryString("OfficeKey"), -1, "")
			If mlOfficeKey = -1 Then
				miSearchOffice = 0
			End If
			msSearchMode = u.OverrideBlank(Request.QueryString("Mode"), "reports")
		Else
			'Read form values from the form
			msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
			' On postback the hidden fields written at the end of the previous request come back
			' here; GLCompanyKey and OfficeKey fall back to 0 here, while their on/off switches
			' travel separately.
			mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0, "")
			miActiveOption = u.OverrideBlank(Request.Form("AO"), 2, "")
			miAccountingTypeLookup = u.OverrideBlank(Request.Form("AT"), 1, "")
			msSort = u.OverrideBlank(Request.Form("_sort"))
			mlProjectStatusKey = u.OverrideBlank(Request.Form("ProjectStatusKey"), -1, "")
			mlProjectBillingStatusKey = u.OverrideBlank(Request.Form("ProjectBillingStatusKey"), 0, "")
			mlProjectTypeKey = u.OverrideBlank(Request.Form("ProjectTypeKey"), 0, "")
			miTemplate = u.OverrideBlank(Request.Form("Template"), 0, "")
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			mlUserKey = u.OverrideBlank(Request.Form("UserKey"), s.Session("LoggedUserKey", 0), "")
			mlClientKey = u.OverrideBlank(Request.Form("ClientKey"), 0, "")
			mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
			miSearchGLCompany = u.OverrideBlank(Request.Form("SearchGLCompany"), 0, "")
			mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0, "")
			miSearchOffice = u.OverrideBlank(Request.Form("SearchOffice"), 0, "")
			miBillingMethod = u.OverrideBlank(Request.Form("BM"), 0, "")
			msSearchMode = u.OverrideBlank(Request.Form("Mode"), "reports")
		End If

		' The status dropdown only applies to option 3, the one case where BuildSQL uses
		' mlProjectStatusKey.
		If miActiveOption = 3 Then
			mbShowStatus = True
		Else
			mbShowStatus = False
		End If

		' mbPostOpener is derived from msPostActionValue alone, replacing whatever PostOpener was
		' posted.
		If Len(msPostActionValue) > 0 Then
			mbPostOpener = True
		Else
			mbPostOpener = False
		End If

		' Runs after every field is set; BuildSQL may replace mlUserKey and msSort, so the hidden
		' fields below carry the adjusted values.
		GetList()

		ctlFormButtons.AddButton(" Search ")


		' Echo state into hidden fields so the postback branch above can rebuild the same query.
		RegisterHiddenField("FormName", msFormName)
		RegisterHiddenField("ReturnControl", msReturnControl)
		RegisterHiddenField("PostOpener", mbPostOpener.ToString)
		RegisterHiddenField("PostActionField", msPostActionField)
		RegisterHiddenField("PostActionValue", msPostActionValue)
		RegisterHiddenField("_sort", msSort)
		RegisterHiddenField("AO", miActiveOption)
		RegisterHiddenField("AT", miAccountingTypeLookup)
		RegisterHiddenField("UserKey", mlUserKey)
		RegisterHiddenField("ClientKey", mlClientKey)
		RegisterHiddenField("GLCompanyKey", mlGLCompanyKey)
		RegisterHiddenField("SearchGLCompany", miSearchGLCompany)
		RegisterHiddenField("OfficeKey", mlOfficeKey)
		RegisterHiddenField("SearchOffice", miSearchOffice)
		RegisterHiddenField("Mode", msSearchMode)
		RegisterHiddenField("BM", miBillingMethod)

	End Sub

	Private Sub GetList()
		Dim dvData As DataView
		Dim sSQL As String

		Try
			sSQL = BuildSQL(False)
			dvData = d.ExecuteDataView(CommandType.Text, sSQL)
			If Not IsNothing(dvData) Then
				'If no data was pulled back, run the query again without any conditions limiting the number of records returned
				If dvData.Count <= 1 And Not IsPostBack And mbShowAll Then
					sSQL = BuildSQL(True)
					dvData = d.ExecuteDataView(CommandType.Text, sSQL)
				End If
			End If

			With PageList
				.Theme = mlTheme
				.s = s
				.ImagePath = "images/"
				' The view from whichever query ran last is paged and bound to the list, and the
				' list's record count is kept in mlRecordCount.
				SetPaging(PageList, dvData)
				.ScrollingList = False
				.DataBind()
				mlRecordCount = .RecordCount
			End With

			' A non-empty logSQL app setting logs every query, even successful ones.
			If u.OverrideBlank(u.GetAppSetting("logSQL")).Length > 0 Then LogError(sSQL)

		Catch ex As Exception
			' The query text and message are logged before rethrowing, so the failure still
			' reaches the caller.
			LogError(sSQL)
			LogError(ex.Message)
			Throw
		End Try


	End Sub

	''' <summary>
	''' With a client already fixed, only project number and project name are offered; the entry
	''' matching mlSearchOption is marked selected.
	''' </summary>
	Protected Function SearchTypeDD() As String
		Dim sOptions As String

		'If bringing up lookup from Transaction screen, always make the default Client ID
		If mlClientKey = 0 Then
			sOptions = "<option value='1'>Project Number</option><option value='2'>Project Name</option><option value='3'>" & s.LangS("Client") & " ID</option><option value='4'>" & s.LangS("Client") & " Name</option>"
		Else
			sOptions = "<option value='1'>Project Number</option><option value='2'>Project Name</option>"
		End If

		Return u.DDSetSelected(sOptions, mlSearchOption.ToString)

	End Function

	Protected Function ProjectStatusDD() As String
		Dim sOptions As String
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		' The three fixed negative values come before the real statuses and match the -1, -2 and
		' -3 cases in BuildSQL.
		sOptions = "<option value='-1'>All Active Projects</option><option value='-2'>All Inactive Projects</option><option value='-3'>All Projects</option>"
		sOptions &= u.DDBuildDropDown(d.ExecuteDataView("sptProjectStatusGetList"), "DisplayName", "ProjectStatusKey", True)

		Return u.DDSetSelected(sOptions, mlProjectStatusKey)

	End Function

	''' <summary>
	''' Lists billing statuses with "Any Billing Status" as the blank choice and selects
	''' mlProjectBillingStatusKey; BuildSQL only filters when that key is above 0.
	''' </summary>
	Protected Function ProjectBillingStatusDD() As String
		Dim sOptions As String
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@ProjectBillingStatusKey", mlProjectBillingStatusKey, 0, 0)
		sOptions = u.DDBuildDropDown(d.ExecuteDataView("sptProjectBillingStatusGetList"), "DisplayName", "ProjectBillingStatusKey", "Any Billing Status")

		Return u.DDSetSelected(sOptions, mlProjectBillingStatusKey)

	End Function

	Protected Function ProjectTypeDD() As String
		Dim sOptions As String
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		' "All Types" is given value "0", which BuildSQL ignores because it only filters on type
		' keys above 0.
		sOptions = u.DDBuildDropDown(d.ExecuteDataView("sptProjectTypeGetList"), "ProjectTypeName", "ProjectTypeKey", "All Types", "0")

		Return u.DDSetSelected(sOptions, mlProjectTypeKey)

	End Function

	''' <summary>
	''' Returns the company name for mlClientKey, or an empty string when the lookup returns
	''' nothing.
	''' </summary>
	Protected Function ClientName() As String
		Dim row As DataRow

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlClientKey, 0, 0)
		row = d.ExecuteDataRow("sptCompanyGet")
		If d.Populated Then
			ClientName = row.Item("CompanyName")
		Else
			ClientName = ""
		End If

	End Function

	Private Function BuildSQL(Optional ByVal IgnoreCondition As Boolean = False) As String
		Dim sb As New Text.StringBuilder
		Dim [sTop] As String = ""
		Dim bCheckRight As Boolean = True

		' bCheckRight decides whether results are limited to projects assigned to the user; charge
		' lookups test prjChargeAny, others test prjAccessAny.
		If miAccountingTypeLookup = 1 Then
			If s.Right("prjChargeAny") Then
				bCheckRight = False	'If using CH any we will NOT be using rpjChargeAssigned.	If NOT using CH any we need to check rpjChargeAssigned.
			Else
				bCheckRight = True
			End If
		Else
			If s.Right("prjAccessAny") Then
				bCheckRight = False
			Else
				bCheckRight = True	'If not CH using GL No rgiht so we will be limited to assigned projects
			End If
		End If
		' Template lookups are never limited by assignment.
		If miTemplate = 1 Then
			bCheckRight = False
		End If
		' When assignment limits apply, the filter uses the logged-in user, overriding a UserKey
		' from the request; the new value is then written back as a hidden field.
		If bCheckRight And s.UserKey <> mlUserKey Then mlUserKey = s.UserKey

		If u.GetAppSetting("MaxRows").Length > 0 Then
			' e.g. MaxRows 200 gives "SELECT Top 200 p.ProjectNumber, ...".
			[sTop] = "Top " & u.GetAppSetting("MaxRows") & " "
		End If
		sb.Append("SELECT " & [sTop] & "p.ProjectNumber, p.ProjectName")
		sb.Append(",c.CustomerID,c.CompanyName,ps.ProjectStatus, pt.ProjectTypeName, RTRIM(p.ProjectNumber) as TrimProjectNumber FROM tProject p(nolock)")
		' The assignment join is only added when limiting by assignment, and the matching UserKey
		' condition follows the WHERE.
		If bCheckRight Then
			sb.Append(" inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey")
		End If
		' Outer joins keep projects without a client or type, but the inner status join drops
		' projects with no matching status row.
		sb.Append(" left outer join tCompany c (nolock) on p.ClientKey = c.CompanyKey")
		sb.Append(" inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey")
		sb.Append(" left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey")
		sb.Append(" WHERE p.CompanyKey=" & s.CompanyKey)
		If bCheckRight Then
			sb.Append(" AND a.UserKey = " & mlUserKey)
		End If
		' The client filter covers the whole company family: for a client whose parent is 5,
		' projects of company 5 and of every company whose parent is 5 match; a client without a
		' parent matches itself and its children.
		If mlClientKey > 0 Then
			row = f.GetCompanyRow(mlClientKey)
			If u.OverrideNull(row("ParentCompanyKey"), 0) > 0 Then
				sb.Append(" AND p.ClientKey in (Select CompanyKey from tCompany (nolock) Where CompanyKey = " & row("ParentCompanyKey") & " or ParentCompanyKey = " & row("ParentCompanyKey") & ")")
			Else
				sb.Append(" AND p.ClientKey in (Select CompanyKey from tCompany (nolock) Where CompanyKey = " & mlClientKey & " or ParentCompanyKey = " & mlClientKey & ")")
			End If
		End If
		If mlProjectBillingStatusKey > 0 Then
			sb.Append(" AND p.ProjectBillingStatusKey = " & mlProjectBillingStatusKey)
		End If
		If mlProjectTypeKey > 0 Then
			sb.Append(" AND p.ProjectTypeKey = " & mlProjectTypeKey)
		End If
		If miTemplate = 1 Then
			sb.Append(" AND p.Template = 1")
		End If
		If miBillingMethod > 0 Then
			sb.Append(" AND p.BillingMethod = " & miBillingMethod)
		End If
		' Status key -3 under option 3 adds no condition, so all projects pass.
		Select Case miActiveOption
			Case 1
				sb.Append(" AND p.Closed = 0")
			Case 2
				sb.Append(" AND p.Active = 1")
			Case 3
				If mlProjectStatusKey > 0 Then
					sb.Append(" AND p.ProjectStatusKey = " & mlProjectStatusKey)
				Else
					'ProjectStatusKey = -3 then we are searching for ALL projects
					'ProjectStatusKey = -1 then we are searching for ALL active projects
					'ProjectStatusKey = -2 then we are searching for ALL INACTIVE Projects

					Select Case mlProjectStatusKey
						Case -2
							sb.Append(" AND p.Active = 0")
						Case -1
							sb.Append(" AND p.Active = 1")
					End Select
				End If
			Case 4
				sb.Append(" AND ps.TimeActive = 1 and p.Closed = 0")
			Case 5
				sb.Append(" AND ps.ExpenseActive = 1 and p.Closed = 0")
		End Select
		' isnull maps a missing GL company or office key to 0, so a stored null matches a key of
		' 0.
		If miSearchGLCompany = 1 And s.UseGLCompanies Then sb.Append(" AND isnull(p.GLCompanyKey, 0) = " & mlGLCompanyKey)
		If miSearchOffice = 1 And s.UseOffices Then sb.Append(" AND isnull(p.OfficeKey, 0) = " & mlOfficeKey)
		' Outside "transactions" mode, unassigned lookups are limited to the GL companies listed
		' for the user in tUserGLCompanyAccess.
		If s.RestrictToGLCompany Then
			If bCheckRight = False Then
				Select Case msSearchMode
					Case "transactions"
						'Do NOTHING
					Case Else
						sb.Append(" AND isnull(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & s.UserKey & ") ")
				End Select
			End If
		End If


		' The phrase passes through u.DBSafe before being placed inside quotes below.
		msSearchPhrase = u.DBSafe(msSearchPhrase)

		'If we are ignoring the condition then we SHOW ALL so don't limit based on search phrase or search option
		If IgnoreCondition = False Then
			' Matches are prefix matches on the trimmed, upper-cased phrase: "ab " becomes LIKE
			' 'AB%'. The client name column is compared without UPPER.
			If msSearchPhrase.Length > 0 Then
				Select Case mlSearchOption	'1 Project Number 2 Project Name 3 Client ID 4 Client Name
					Case 1
						sb.Append(" AND UPPER(LTRIM(RTRIM(p.ProjectNumber))) LIKE '" & UCase(msSearchPhrase.Trim) & "%'")

					Case 2
						sb.Append(" AND UPPER(LTRIM(RTRIM(p.ProjectName))) LIKE '" & UCase(msSearchPhrase.Trim) & "%'")

					Case 3
						sb.Append(" AND UPPER(LTRIM(RTRIM(c.CustomerID))) LIKE '" & UCase(msSearchPhrase.Trim) & "%'")

					Case 4
						sb.Append(" AND LTRIM(RTRIM(c.CompanyName)) LIKE '" & UCase(msSearchPhrase.Trim) & "%'")

				End Select
			End If
		End If

		'TFS 11987
		If Not RegularExpressions.Regex.IsMatch(msSort, "^[\w\s,\.]*$") Then msSort = "ProjectNumber"
		' Unless the sort already mentions CustomerID, CustomerID becomes the first sort key:
		' "ProjectName" gives "Order By CustomerID, ProjectName", while "CustomerID desc" is used
		' as it is.
		If msSort.IndexOf("CustomerID") = -1 Then
			sb.Append(" Order By CustomerID, " & msSort)
		Else
			sb.Append(" Order By " & msSort)
		End If
		Return sb.ToString
	End Function

End Class
End Namespace
