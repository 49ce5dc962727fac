' Serves a user lookup popup that lists active users for the session's company and lets the caller
' pick one or several. Users can be filtered by name, office, department, project assignment and
' skill or specialty. Page_Load reads its settings from the query string on the first request and
' from posted fields on postbacks. It then loads the company's skill-specialty list into dvSkill,
' builds the specialty script, and runs GetList only when no errors were recorded. GetList
' executes the text query assembled by BuildSQL from the same fields and binds it to PageList. The
' dropdown, availability and selection functions read the fields Page_Load sets.
Namespace Root

Public Class lookup_user
	Inherits GALTEVIO.Framework.Lookup

	Protected msSearchPhrase As String
	Protected mlSearchOption As Short
	Protected msFormName As String
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String
	Protected msPostActionValue As String
	Private msSort As String = ""
	''' <summary>
	''' Holds JavaScript built by SetSkillOptions: one if block per skill key that appends that
	''' skill's specialties to depDD.
	''' </summary>
	Protected msSpecialtyOptions As String
	''' <summary>
	''' 1 limits BuildSQL to users whose CompanyKey is the session company; any other value also
	''' matches users whose OwnerCompanyKey is that company.
	''' </summary>
	Protected miStaffOnly As Short
	Protected mbCloseForm As Boolean
	Protected mlProjectKey As Long
	Protected msProjectNumber As String
	'Staff Vars
	Protected mlOfficeKey As Long
	Protected mlDepartmentKey As Long
	Protected mlSkillKey As Long
	Protected mlSpecialtyKey As Long
	Protected msSkillKey As String
	''' <summary>
	''' Chooses the column the name search matches in BuildSQL: 0 first name, 1 last name, 2 company
	''' name; any other value adds no name filter.
	''' </summary>
	Protected mlNameType As Long
	Protected msName As String
	Protected mlSkillLevel As Long
	''' <summary>
	''' A string, not a Date; on postback an empty value turns availability off and resets the day
	''' count.
	''' </summary>
	Protected mdteStartDate As String
	Protected mlNumDays As Long
	''' <summary>
	''' 0 makes ShowAvailability return an empty string for every row.
	''' </summary>
	Protected miShowAvailability As Short

	Protected mbAllowAvailability As Boolean = True
	Private dvSkill As DataView
	''' <summary>
	''' Read from the query string on every request, not from a posted field; Multiple switches rows
	''' to checkboxes and adds the Add Selected Users button.
	''' </summary>
	Private msSelectMode As String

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
		msSelectMode = u.OverrideBlank(Request.QueryString("SelectMode"), "Single")
		SetFocus("Name")
		' First request: settings come from the query string, with fallbacks for the return
		' control, post action and day count.
		If Not IsPostBack Then
			'Sort order is not on the form so we need to create it manually
			msSort = "CompanyName, CompanyKey, UserName"

			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"), "AddUserKey")
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"), "SelectUser")
			' Staff-only falls back to 1 here but to 0 on postback.
			miStaffOnly = u.OverrideBlank(Request.QueryString("StaffOnly"), 1)
			msProjectNumber = u.OverrideBlank(Request.QueryString("ProjectNumber"))
			msName = u.OverrideBlank(Request.QueryString("Search"))
			' A project number that ValidProject maps to 0 records an error, which later stops
			' GetList, and queues the ProjectLookup() script.
			If Len(msProjectNumber) > 0 Then
				mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey)
				If mlProjectKey = 0 Then
					u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
					AddScript("Proj", "ProjectLookup();")
				End If
			End If
			mdteStartDate = u.OverrideBlank(Request.QueryString("StartDate"), Now.ToShortDateString())
			mlNumDays = u.OverrideBlank(Request.QueryString("NumDays"), 21)
			miShowAvailability = u.OverrideBlank(Request.QueryString("ShowAvailability"), 0)
			mbCloseForm = u.DBBool(u.OverrideBlank(Request.QueryString("CloseForm"), 0))
			' A NumDays value of 0 becomes 21, the same count used as the query-string fallback.
			If mlNumDays = 0 Then
				mlNumDays = 21
			End If
		Else
			' Postback: settings come back from the hidden fields written at the end of Page_Load
			' and from the search controls.
			GetButton("Save")
			msSort = u.OverrideBlank(Request.Form("_sort"))
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			miStaffOnly = u.OverrideBlank(Request.Form("StaffOnly"), 0)
			msName = u.OverrideBlank(Request.Form("Name"))
			mlNameType = u.OverrideBlank(Request.Form("NameType"), 0)
			msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
			If Len(msProjectNumber) > 0 Then
				mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey)
				If mlProjectKey = 0 Then
					u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
					AddScript("Proj", "ProjectLookup();")
				End If
			End If
			mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0)
			mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0)
			mlSkillKey = u.OverrideBlank(Request.Form("SkillKey"), 0)
			mlSpecialtyKey = u.OverrideBlank(Request.Form("SpecialtyKey"), 0)
			mlSkillLevel = u.OverrideBlank(Request.Form("SkillLevel"), 0)
			mdteStartDate = u.OverrideBlank(Request.Form("StartDate"))
			' Converts the posted date from the session culture's format before ValidateDate
			' checks it.
			mdteStartDate = u.ToSystemDate(mdteStartDate, "", s.Culture)
			mlNumDays = u.OverrideBlank(Request.Form("NumDays"), 0, "The number of days is not a valid number format")
			miShowAvailability = u.CheckBoxDBVal(Request.Form("ShowAvailability"))
			' With availability on, a zero day count becomes 21 and an empty start date becomes
			' today, so the reset below only fires when availability is off.
			If miShowAvailability = 1 And mlNumDays = 0 Then
				mlNumDays = 21
			End If
			If miShowAvailability = 1 And mdteStartDate.Length = 0 Then
				mdteStartDate = Now.ToShortDateString
			End If
			If mlNumDays < 0 Then
				u.ErrorAdd("The number of days to show must be greater than 0")
			End If
			u.ValidateDate(mdteStartDate, "The start date is not a valid date format")

			' Example: availability unchecked and NumDays at 0 gives miShowAvailability 0 and
			' mlNumDays 31.
			If mdteStartDate.Length = 0 Or mlNumDays = 0 Then
				miShowAvailability = 0
				mlNumDays = 31
			End If

			mbCloseForm = u.OverrideBlank(Request.Form("CloseForm"))

		End If

		' The skill-specialty list is loaded on every request, before SetSkillOptions and
		' SpecialtyDD read dvSkill.
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		dvSkill = d.ExecuteDataView("sptSkillSpecialtyGetCompanyList")

		SetSkillOptions()

		' Any error recorded above, such as an invalid project or date, skips the query.
		If u.ErrorCount = 0 Then
			GetList()
		End If

		' Overrides the posted PostOpener value: true whenever a post action value exists.
		If Len(msPostActionValue) > 0 Then
			mbPostOpener = True
		Else
			mbPostOpener = False
		End If
		' The Rates item is dropped from PageList unless the session holds the adminviewcostrate
		' right.
		If Not s.Right("adminviewcostrate") Then
			PageList.RemoveItem("Rates")
		End If


		PageList.DataBind()

		mlRecordCount = PageList.RecordCount
		' An empty result hides the list.
		If mlRecordCount = 0 Then
			PageList.Visible = False
		End If

		ctlFormButtons.AddButton(" Search ")

		If msSelectMode = "Multiple" Then
			ctlFormButtons.AddButton(" Add Selected Users ", "javascript:GetSelectedUsers();")
		End If

		' These hidden fields carry the first request's settings into later postbacks, where the
		' Else branch reads them back.
		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("CloseForm", mbCloseForm)
		AddField("_sort", msSort)

	End Sub

	''' <summary>
	''' Runs the BuildSQL text as a plain command and pages the result into PageList; the sort
	''' always starts with company name and key so users stay grouped by company, e.g. msSort
	''' "Email" gives "CompanyName, CompanyKey, Email".
	''' </summary>
	Private Sub GetList()
		Dim dvList As DataView

		dvList = d.ExecuteDataView(CommandType.Text, BuildSQL())

		With PageList
			.Theme = mlTheme
			.s = s
			.ImagePath = "images/"
			If msSort.Length > 0 Then
				.Sort = "CompanyName, CompanyKey, " & msSort
			Else
				.Sort = "CompanyName, CompanyKey, UserName"
			End If
			SetPaging(PageList, dvList)
			.ScrollingList = False
		End With

	End Sub

	''' <summary>
	''' Returns a SELECT over tUser left-joined to tCompany; each key field above zero, or a
	''' non-empty name, adds one AND condition.
	''' </summary>
	Private Function BuildSQL(Optional ByVal IgnoreCondition As Boolean = False) As String
		Dim sb As New System.Text.StringBuilder

		'Build the select statement based off whether we are searching on staff/users or Company/vendor
		sb.Append("Select u.UserKey, u.FirstName + ' ' + u.LastName as UserName, u.Email, u.Phone1, c.CompanyName, c.CompanyKey, u.HourlyRate, u.HourlyCost, u.HourlyRate - u.HourlyCost as Margin")
		sb.Append(" From tUser u (nolock) left outer join tCompany c (nolock) on u.CompanyKey = c.CompanyKey")
		If miStaffOnly = 1 Then
			sb.Append(" Where u.CompanyKey = " & s.CompanyKey)
		Else
			sb.Append(" Where ISNULL(u.OwnerCompanyKey, u.CompanyKey) = " & s.CompanyKey)
		End If
		sb.Append(" and u.Active = 1")

		' Names are matched as prefixes with LIKE after passing through u.DBSafe, so "Sm" matches
		' "Smith".
		If msName.Length > 0 Then
			Select Case mlNameType
				Case 0 ' First
					sb.Append(" and u.FirstName like '" & u.DBSafe(msName) & "%'")
				Case 1 ' Last
					sb.Append(" and u.LastName like '" & u.DBSafe(msName) & "%'")
				Case 2 ' Company
					sb.Append(" and CompanyName like '" & u.DBSafe(msName) & "%'")
			End Select
		End If
		If mlOfficeKey > 0 Then
			sb.Append(" and u.OfficeKey = " & mlOfficeKey)
		End If
		If mlDepartmentKey > 0 Then
			sb.Append(" and u.DepartmentKey = " & mlDepartmentKey)
		End If
		If mlProjectKey > 0 Then
			sb.Append(" and u.UserKey in (Select UserKey from tAssignment (nolock) Where ProjectKey = " & mlProjectKey & ")")
		End If
		' A specialty takes priority over its skill; either filter needs a rating of at least
		' mlSkillLevel, so with level 0 any rating of 0 or more passes.
		If mlSpecialtyKey > 0 Then
			sb.Append(" and u.UserKey in (Select UserKey from tUserSkillSpecialty (nolock) Where SkillSpecialtyKey = " & mlSpecialtyKey & " and Rating >= " & mlSkillLevel & ")")
		ElseIf mlSkillKey > 0 Then '0 Means All in Company
			sb.Append(" and u.UserKey in (Select UserKey from tUserSkill (nolock) Where SkillKey = " & mlSkillKey & " and Rating >= " & mlSkillLevel & ")")
		End If

		Return sb.ToString

	End Function


	''' <summary>
	''' Emits one if block per run of equal SkillKey values, closing the previous block when the key
	''' changes; rows (3,A),(3,B),(5,C) give a block for "3" with two options and one for "5" with
	''' one, and unsorted keys would give repeated blocks.
	''' </summary>
	Private Sub SetSkillOptions()
		Dim sbOptions As New System.Text.StringBuilder
		Dim dvw As DataRowView
		Dim lSkillKey As Long = 0


		If Not IsNothing(dvSkill) Then
			' Clears any filter SpecialtyDD set, since both share dvSkill.
			dvSkill.RowFilter = ""
			For Each dvw In dvSkill
				If lSkillKey <> dvw("SkillKey") Then
					' lSkillKey starts at 0, so no closing brace precedes the first block; this
					' relies on skill keys being positive.
					If lSkillKey > 0 Then
						sbOptions.Append("}" & vbCrLf)
					End If
					sbOptions.Append("if (chosen==""" & dvw("SkillKey") & """){" & vbCrLf)
					lSkillKey = dvw("SkillKey")
				End If

				sbOptions.Append("depDD.options[depDD.options.length] = new Option('" & u.JSSafe(dvw("SpecialtyName")) & "','" & dvw("SkillSpecialtyKey") & "');" & vbCrLf)
			Next
			' Closes the last open block; an empty view produces an empty script.
			If sbOptions.Length > 0 Then
				sbOptions.Append("}" & vbCrLf)
			End If
		End If
		msSpecialtyOptions = sbOptions.ToString

	End Sub

	''' <summary>
	''' Builds the office options with an All Offices entry and marks mlOfficeKey as selected.
	''' </summary>
	Function OfficeDD() As Object
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@OfficeKey", mlOfficeKey)
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptOfficeGetList"), "OfficeName", "OfficeKey", "All Offices", ""), mlOfficeKey)
	End Function
	Function DepartmentDD() As Object
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@DepartmentKey", mlDepartmentKey)
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptDepartmentGetList"), "DepartmentName", "DepartmentKey", "All Departments", ""), mlDepartmentKey)
	End Function

	''' <summary>
	''' All Skills carries value 0, which BuildSQL treats as no skill filter.
	''' </summary>
	Function SkillDD() As Object
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptSkillGetList"), "SkillName", "SkillKey", "All Skills", "0"), mlSkillKey)
	End Function

	''' <summary>
	''' Lists only the chosen skill's specialties by filtering dvSkill, leaving that filter in
	''' place; Any Specialty posts an empty value.
	''' </summary>
	Function SpecialtyDD() As String
		Dim sbOptions As String = "<option value=''>Any Specialty</option>"
		Dim dvw As DataRowView
		If Not dvSkill Is Nothing Then
			dvSkill.RowFilter = "SkillKey = " & mlSkillKey
			For Each dvw In dvSkill
				sbOptions &= "<option value='" & dvw("SkillSpecialtyKey") & "'>" & Server.HtmlEncode(dvw("SpecialtyName").ToString()) & "</option>"
			Next
		End If
		Return u.DDSetSelected(sbOptions, mlSpecialtyKey)
	End Function

	Function NameTypeDD() As String
		Return u.DDSetSelected("<option value='0'>First Name</option><option value='1'>Last Name</option><option value='2'>Company Name</option>", mlNameType)
	End Function

	Function SkillLevelDD() As String
		Dim sb As String = "<option value='1'>1 - Worst</option><option value='2'>2</option><option value='3'>3</option><option value='4'>4</option><option value='5'>5</option>"
		sb &= "<option value='6'>6</option><option value='7'>7</option><option value='8'>8</option><option value='9'>9</option><option value='10'>10 - Best</option>"
		Return u.DDSetSelected(sb, mlSkillLevel)
	End Function

	''' <summary>
	''' Returns availability markup from TrafficMgr for one user over mlNumDays days from
	''' mdteStartDate, in the session's time zone and culture.
	''' </summary>
	Protected Function ShowAvailability(ByVal UserKey As Long) As String
		If miShowAvailability = 0 Then Return ""
		Dim mgr As New GALTEVIO.Modules.Common.TrafficMgr

		mgr.ImagePath = "images/"
		Return mgr.DisplayAvailability(mlTheme, UserKey, , , mdteStartDate, mlNumDays, , , s.TimeZoneIndex, s.Culture)

	End Function

	''' <summary>
	''' Multiple mode gives each row a checkbox named Sel_ plus its user key; otherwise a link
	''' calling Select with that key.
	''' </summary>
	Protected Function Selected(ByVal row As System.Data.DataRowView) As String
		If msSelectMode = "Multiple" Then
			Return "<INPUT type='checkbox' value='" & row("UserKey") & "' name='Sel_" & row("UserKey") & "' >"
		Else
			Return "<a href=""javascript:Select(" & row("UserKey") & ");"">Select</a>"
		End If
	End Function


End Class

End Namespace
