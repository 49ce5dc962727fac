' Serves a user picker that lists active users tied to s.CompanyKey, with company, email, rates
' and margin, and a checkbox on each row. It also offers a Search button and an Add Selected Users
' button that calls client-side GetSelectedUsers. Page_Load reads its settings from the query
' string on the first request and from posted fields on postbacks. It then runs GetList and writes
' the settings back with AddField for the next round. GetList runs the text query that BuildSQL
' builds, and Selected and HiddenEmail render each row's checkbox and hidden email input.
Imports GALTEVIO.Framework
Imports System.Web.UI.WebControls
Imports System.Text

Namespace Root
Public Class lookup_email
	Inherits GALTEVIO.Framework.Lookup

	Protected msSearchPhrase As String
	Protected mlSearchOption As Short

	Protected msFormName As String
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String
	Protected msPostActionValue As String
	Private msSort As String = ""
	Protected miStaffOnly As Short
	Protected mbCloseForm As Boolean
	Protected mlNameType As Long
	Protected msName As String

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

		SetFocus("Name")

		' On the first request the sort starts in UserName order and StaffOnly is given 1 as its
		' fallback, which limits the list to users whose own company is s.CompanyKey; on postbacks
		' the StaffOnly fallback is 0 instead.
		If IsPostBack = False Then
			msSort = "CompanyName, CompanyKey, UserName"
			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"), "")
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"), "")
			miStaffOnly = u.OverrideBlank(Request.QueryString("StaffOnly"), 1, "")
			msName = u.OverrideBlank(Request.QueryString("Search"))
			mbCloseForm = u.DBBool(u.OverrideBlank(Request.QueryString("CloseForm"), 0, ""))
		Else
			GetButton("Save", "CommandButton")
			msSort = u.OverrideBlank(Request.Form("_sort"))
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			miStaffOnly = u.OverrideBlank(Request.Form("StaffOnly"), 0, "")
			msName = u.OverrideBlank(Request.Form("Name"))
			mlNameType = u.OverrideBlank(Request.Form("NameType"), 0, "")
			mbCloseForm = CBool(u.OverrideBlank(Request.Form("CloseForm")))
		End If

		' The list query runs only when ErrorCount is zero, but DataBind below runs either way.
		If u.ErrorCount = 0 Then
			GetList()
		End If

		' PostOpener is recomputed here from PostActionValue, so any posted PostOpener value is
		' replaced: a non-empty action value sets it to True.
		If Len(msPostActionValue) > 0 Then
			mbPostOpener = True
		Else
			mbPostOpener = False
		End If

		PageList.DataBind()
		mlRecordCount = PageList.RecordCount

		' With no rows the list is hidden rather than shown empty.
		If mlRecordCount = 0 Then
			PageList.Visible = False
		End If


		ctlFormButtons.AddButton(" Search ")
		ctlFormButtons.AddButton(" Add Selected Users ", "javascript:GetSelectedUsers();")

		' These fields carry the settings into the next postback, where the Else branch above
		' reads them from Request.Form under the same names.
		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("CloseForm", CStr(mbCloseForm))
		AddField("_sort", msSort)

	End Sub

	Private Sub GetList()
		Dim DV As DataView

		DV = d.ExecuteDataView(CommandType.Text, BuildSQL())

		With PageList
			.Theme = mlTheme
			.s = s
			.ImagePath = "images/"
			' The sort always leads with CompanyName and CompanyKey, so a posted _sort of "Email"
			' becomes "CompanyName, CompanyKey, Email".
			If msSort.Length > 0 Then
				.Sort = "CompanyName, CompanyKey, " & msSort
			Else
				.Sort = "CompanyName, CompanyKey, UserName"
			End If

			SetPaging(PageList, DV)
			.ScrollingList = False
		End With


	End Sub

	Private Function BuildSQL(Optional ByVal IgnoreCondition As Boolean = False) As String
		Dim sSQL As New StringBuilder

		' Margin is derived in SQL as rate minus cost; for example, HourlyRate 100 and HourlyCost
		' 60 give 40.
		sSQL.Append("Select u.UserKey, u.FirstName + ' ' + u.LastName as UserName, u.Email, u.Phone1, c.CompanyName, c.CompanyKey, u.HourlyRate, u.HourlyCost, u.HourlyRate - u.HourlyCost as Margin")
		sSQL.Append(" From tUser u (nolock) inner join tCompany c (nolock) on u.CompanyKey = c.CompanyKey")
		' StaffOnly 1 keeps only users whose CompanyKey equals s.CompanyKey. Any other value also
		' takes users whose OwnerCompanyKey matches, falling back to CompanyKey when
		' OwnerCompanyKey is null.
		If miStaffOnly = 1 Then
			sSQL.Append(" Where u.CompanyKey = " & s.CompanyKey)
		Else
			sSQL.Append(" Where ISNULL(u.OwnerCompanyKey, u.CompanyKey) = " & s.CompanyKey)
		End If
		sSQL.Append(" and u.Active = 1")

		' NameType picks the column for a prefix match: 0 is first name, 1 is last name and 2 is
		' company name, so "Sm" finds "Smith". Any other NameType adds no name filter. Quotes are
		' doubled before the text goes into the literal.
		If msName.Length > 0 Then
			Select Case mlNameType
				Case 0
					sSQL.Append(" and u.FirstName like '" & u.DBSafe(u.Replace(msName, "'", "''")) & "%'")
				Case 1
					sSQL.Append(" and u.LastName like '" & u.DBSafe(u.Replace(msName, "'", "''")) & "%'")
				Case 2
					sSQL.Append(" and CompanyName like '" & u.DBSafe(u.Replace(msName, "'", "''")) & "%'")
			End Select
		End If

		Return sSQL.ToString

	End Function

	Public Function NameTypeDD() As String
		Return u.DDSetSelected("<option value='0'>First Name</option><option value='1'>Last Name</option><option value='2'>Company Name</option>", mlNameType)
	End Function
	
	
	''' <summary>
	''' Each checkbox is named Sel_ plus the UserKey and carries the key as its value, matching the
	''' Hidden_ input that HiddenEmail writes for the same row.
	''' </summary>
	Protected Function Selected(ByVal row As System.Data.DataRowView) As String

		Return "<INPUT type='checkbox' value='" & row("UserKey") & "' name='Sel_" & row("UserKey") & "' >"

	End Function

	Protected Function HiddenEmail(ByVal row As System.Data.DataRowView) As String

		Return "<INPUT type='hidden' value='" & u.OverrideNull(row("Email"), "") & "' name='Hidden_" & row("UserKey") & "' >"

	End Function

End Class
End Namespace
