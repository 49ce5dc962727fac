' Edits one skill record and shows the full skill list for s.UserKey beneath the form. Page_Load
' fills the page fields from the query string on the first request, or through ReadForm on a
' postback. It then sends the posted command to Insert, Update, Delete or Cancel. After that it
' always rebinds the grid and writes AddMode and UserSkillKey back as hidden fields, so the next
' postback can restore them. Insert and Update reload the saved row through GetData. SkillDD and
' RatingDD render dropdowns with the current values selected, and FormatSkill and FormatSpecialty
' build each grid row's links.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Admin
	Public Class myinfo_skill_detail
		Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Always taken from s.UserKey, in both Page_Load and ReadForm, and never from the posted
		''' UserKey field.
		''' </summary>
		Protected mlUserKey As Long
		Protected mlUserSkillKey As Long
		Protected mlSkillKey As Long
		Protected mlRating As Long
		Protected miActive As String
		Protected msDescription As String
		Protected msSkillName As String

		Protected msEmployeeName As String
		Protected WithEvents PageList As GALTEVIO.Framework.Controls.DataGrid
		Protected mbHasSkills As Boolean

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		'NOTE: The following placeholder declaration is required by the Web Form Designer.
		'Do not delete or move it.
		Private designerPlaceholderDeclaration As System.Object

		Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			Dim ctlFormTabs As FormTabs
			Dim ctlFormButtons As FormButtons

			InitPage("", "")

			mlUserKey = s.UserKey
			msListingPage = BuildLink("myinfo_skills.aspx", "UserKey=" & mlUserKey, False)

			If Not IsPostBack Then
				' A missing or blank UserSkillKey becomes 0, which opens an empty form in add
				' mode; for example, UserSkillKey=17 loads that row through GetData instead.
				mlUserSkillKey = OverrideBlank(QS("UserSkillKey", False), 0, "")
				If mlUserSkillKey = 0 Then
					ClearForm()
					mbAddMode = True
				Else
					GetData()
					mbAddMode = False
				End If
			Else
				' ReadForm must run before the command dispatch, because Insert, Update and Delete
				' all use the field values and the mbAddMode it restores.
				ReadForm()

				Select Case msCommandButton
					Case "Save"
						If mbAddMode Then
							Insert()
						Else
							Update()
						End If
					Case "New"
						ClearForm()
						mbAddMode = True
					Case "Cancel"
						Cancel()
					Case "Delete"
						Delete()
					' Any other command value, including an empty one, is handled as an update.
					Case Else
						Update()
				End Select
			End If

			msEmployeeName = s.UserName

			ctlFormTabs = Me.ctlFormTabs
			ctlFormTabs.Theme = mlTheme
			ctlFormTabs.CCSection = CCSection.Staff
			ctlFormTabs.AddCrumb("My Settings", "")
			ctlFormTabs.AddSelectedTab("My Skills", 80)
			ctlFormTabs.AddTab("Labor Budgets", "myinfo_laborbudget.aspx", 80, False)

			' The grid is bound after the command has run, so it shows the list as changed by this
			' request.
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", mlUserKey, 0, 0)
			PageList.Theme = mlTheme
			PageList.DataSource = d.ExecuteDataView("sptUserSkillGetListForGrid")
			mbHasSkills = d.Populated
			PageList.DataBind()
			mlRecordCount = PageList.RecordCount

			ctlFormButtons = Me.ctlFormButtons
			ctlFormButtons.AddStandardButtons(mbAddMode, False)
			ctlFormButtons.StatusMsg = msStatus

			AddSecondButton()

			' These are written last so they carry this request's outcome into the next postback;
			' for example, AddMode is False after a successful Insert.
			AddField("AddMode", mbAddMode)
			AddField("UserKey", mlUserKey)
			AddField("UserSkillKey", mlUserSkillKey)
		End Sub

		Private Sub ClearForm()
			mlUserSkillKey = 0
			mlSkillKey = 0
			mlRating = 0
			msDescription = Nothing
		End Sub

		Private Sub ReadForm()
			GetButton("Save", "CommandButton")
			mlUserKey = s.UserKey
			mlUserSkillKey = OverrideBlank(Request.Form("UserSkillKey"), 0, "")
			mbAddMode = OverrideBlank(Request.Form("AddMode"), False, "")

			mlSkillKey = OverrideBlank(Request.Form("SkillKey"), 0, "")
			mlRating = OverrideBlank(Request.Form("Rating"), 0, "")
			msDescription = OverrideBlank(Request("Description"), "")
		End Sub

		''' <summary>
		''' Returns False when any error has been recorded during this request, not only by the
		''' skill check below, so an earlier ErrorAdd also blocks the save.
		''' </summary>
		Private Function ValidateForm() As Boolean
			If mlSkillKey = 0 Then
				ErrorAdd("You must select a skill")
			End If

			If ErrorCount > 0 Then
				Return False
			Else
				Return True
			End If
		End Function

		Private Sub Cancel()
			Response.Redirect(msListingPage)
		End Sub

		Private Sub GetData()

			d.RemoveParameters(False)
			d.AddParameter("@UserSkillKey", mlUserSkillKey, 0, 0)
			row = d.ExecuteDataRow("sptUserSkillGet")

			If d.Populated Then
				mlSkillKey = OverrideNull(row("SkillKey"), 0)
				mlRating = OverrideNull(row("Rating"), 0)
				msDescription = OverrideNull(row("Description"), "")

				msSkillName = OverrideNull(row("SkillName"), "")
			Else
				' With no row found, the fields are cleared so that no stale values are shown, and
				' the error text is copied into msErrors.
				ClearForm()
				msErrors = d.ErrorsHTML()
			End If
		End Sub


		''' <summary>
		''' Saves by user and skill key. A negative return value is reported as a duplicate; on
		''' success, the row is reloaded so the form shows the stored values.
		''' </summary>
		Private Sub Update()
			If ValidateForm() Then
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(mlUserKey), 0, 0)
				d.AddParameter("@SkillKey", SqlDbType.Int, 16, DBValue(mlSkillKey), 0, 0)
				d.AddParameter("@Rating", SqlDbType.Int, 16, DBValue(mlRating), 0, 0)
				d.AddParameter("@Description", SqlDbType.VarChar, 100, DBValue(msDescription), 0, 0)
				d.AddParameter("@Selected", 1, 0, 0)

				d.ExecNonQuery("sptUserSkillUpdate")
				If d.ReturnValue < 0 Then
					ErrorAdd("This skill already exists for this person")
				Else
					mbAddMode = False
					msStatus = "(Updated)"
					GetData()
				End If
			End If
		End Sub


		Private Sub Insert()
			If ValidateForm() Then
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(mlUserKey), 0, 0)
				d.AddParameter("@SkillKey", SqlDbType.Int, 16, DBValue(mlSkillKey), 0, 0)
				d.AddParameter("@Rating", SqlDbType.Int, 16, DBValue(mlRating), 0, 0)
				d.AddParameter("@Description", SqlDbType.VarChar, 100, DBValue(msDescription), 0, 0)
				d.AddIdentity("@oIdentity")

				' A return value of -1 adds the duplicate message. Any other negative value, such
				' as -2, adds no message but still leaves the form in add mode.
				d.ExecNonQuery("sptUserSkillInsert")
				If d.ErrorCount = 0 Then
					If d.ReturnValue < 0 Then
						If d.ReturnValue = -1 Then
							ErrorAdd("This skill already exists for this person")
						End If
						mbAddMode = True
					Else
						' The new identity must be stored before GetData, which looks the row up
						' by mlUserSkillKey; without it, the reload would query key 0.
						mlUserSkillKey = d.GetParameterValue("@oIdentity")
						mbAddMode = False
						msStatus = "(Added)"
						GetData()
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Deletes by user and skill key. A return value of -1 keeps the page open with an error;
		''' any other result from an error-free call redirects to the listing page.
		''' </summary>
		Private Sub Delete()

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(mlUserKey), 0, 0)
			d.AddParameter("@SkillKey", SqlDbType.Int, 16, DBValue(mlSkillKey), 0, 0)

			d.ExecNonQuery("sptUserSkillDelete")
			If d.ErrorCount = 0 Then
				If d.ReturnValue = -1 Then
					ErrorAdd("You can not delete a skill with specialty values")
					mbAddMode = False
				Else
					Response.Redirect(msListingPage)
				End If
			End If
		End Sub

		Private Sub AssignToProjects()
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", mlUserKey, 0, 0)

			d.ExecNonQuery("sptUserAssignToAllProjects")
		End Sub

		''' <summary>
		''' Builds the options from sptSkillGetList for s.CompanyKey, then marks as selected the
		''' option whose value equals mlSkillKey.
		''' </summary>
		Protected Function SkillDD() As String
			Dim sHTML As String
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			sHTML = DDBuildDropDown(d.ExecuteDataView("sptSkillGetList"), "SkillName", "SkillKey", "", "")
			sHTML = DDSetSelected(sHTML, mlSkillKey)
			SkillDD = sHTML
		End Function

		''' <summary>
		''' The scale is fixed at 1 to 10, and mlRating chooses the selected option; it is 0 after
		''' ClearForm.
		''' </summary>
		Protected Function RatingDD() As String
			Dim sHTML As String
			sHTML = "<option value=1>1 - Very Little Skill</option>" & _
			 "<option value='2'>2</option>" & _
			 "<option value='3'>3</option>" & _
			 "<option value='4'>4</option>" & _
			 "<option value='5'>5</option>" & _
			 "<option value='6'>6</option>" & _
			 "<option value='7'>7</option>" & _
			 "<option value='8'>8</option>" & _
			 "<option value='9'>9</option>" & _
			 "<option value='10'>10 - Expert</option>"
			sHTML = DDSetSelected(sHTML, mlRating)
			RatingDD = sHTML
		End Function

		''' <summary>
		''' Builds one row's skill cell: an edit link back to this page for its UserSkillKey, an
		''' add-specialty link for its SkillKey, then the skill name.
		''' </summary>
		Protected Function FormatSkill(ByVal row As System.Data.DataRowView) As String
			Dim sLinks As String

			sLinks = sLinks & "<a href=""" & BuildLink("myinfo_skill_detail.aspx", "UserSkillKey=" & row("UserSkillKey") & "&UserKey=" & mlUserKey, False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" alt=""Edit Skill"" align=absmiddle border=0></a>"
			sLinks = sLinks & "<a href=""" & BuildLink("myinfo_specialty_detail.aspx", "UserKey=" & mlUserKey & "&SkillKey=" & row("SkillKey"), False) & """><img src=""../images/" & mlTheme & "/icon_plus.gif"" alt=""Add a Specialty"" align=absmiddle border=0></a>"
			sLinks = sLinks & "&nbsp;&nbsp;"

			FormatSkill = sLinks & row("SkillName")
		End Function

		Protected Function FormatSpecialty(ByVal row As System.Data.DataRowView) As String
			Dim sLinks As String = ""

			' A row with an empty specialty name gives an empty cell; otherwise the name is
			' HTML-encoded after the edit link.
			If OverrideNull(row("SpecialtyName")).Length > 0 Then
				sLinks = sLinks & "<a href=""" & BuildLink("myinfo_specialty_detail.aspx", "UserSkillSpecialtyKey=" & row("UserSkillSpecialtyKey") & "&UserKey=" & mlUserKey & "&SkillKey=" & row("SkillKey"), False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" alt=""Edit the Specialty"" align=absmiddle border=0></a>"
				sLinks = sLinks & "&nbsp;&nbsp;"

				sLinks = sLinks & Server.HtmlEncode(OverrideNull(row("SpecialtyName")))
			End If

			FormatSpecialty = sLinks
		End Function
	End Class

End Namespace
