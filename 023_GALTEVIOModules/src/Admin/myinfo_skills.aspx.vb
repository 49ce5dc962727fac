' Lists the skills and specialties recorded for s.UserKey in a grid, with a New Skill button.
' Every postback without a post action is redirected to myinfo_skill_detail.aspx with no
' UserSkillKey, which opens that page in add mode, so the button needs no handler here. The _sort
' value is read from the form and written back as a hidden field, so it survives between
' postbacks. FormatSkill and FormatSpecialty build the link markup for each grid row.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Admin
	Public Class myinfo_skills
		Inherits GALTEVIO.Framework.Page

		Protected mlUserKey As Long
		Private msSort As String = ""

		Protected WithEvents PageList As GALTEVIO.Framework.Controls.DataGrid
		Protected msEmployeeName As String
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

			msSort = OverrideBlank(Request.Form("_sort"))
			AddField("_sort", msSort)

			' The And operator evaluates both sides, so msPostAction must not be Nothing even on a
			' first request. Response.Redirect ends the response, so no grid is built when the
			' redirect happens.
			If IsPostBack And msPostAction.Length = 0 Then
				Response.Redirect(BuildLink("myinfo_skill_detail.aspx", "UserKey=" & mlUserKey, False))
			End If

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", mlUserKey, 0, 0)
			PageList.Theme = mlTheme
			PageList.DataSource = d.ExecuteDataView("sptUserSkillGetListForGrid")
			PageList.DataBind()

			' Read after binding; it decides below whether the second button row is added.
			mbHasSkills = d.Populated
			mlRecordCount = PageList.RecordCount
			msEmployeeName = s.UserName

			ctlFormTabs = Me.ctlFormTabs
			ctlFormTabs.Theme = mlTheme
			ctlFormTabs.CCSection = CCSection.Staff
			ctlFormTabs.AddCrumb("My Settings", "")
			ctlFormTabs.AddSelectedTab("My Skills", 80)
			ctlFormTabs.AddTab("Labor Budgets", "myinfo_laborbudget.aspx", 80, False)

			ctlFormButtons = Me.ctlFormButtons
			ctlFormButtons.AddButton(" New Skill ")
			ctlFormButtons.StatusMsg = msStatus

			If mbHasSkills Then
				AddSecondButton()
			End If

			AddField("UserKey", mlUserKey)

		End Sub

		''' <summary>
		''' Builds the skill cell: an edit link to the detail page for this row's UserSkillKey, an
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

			' A row with an empty specialty name gives an empty cell, so a skill without
			' specialties shows nothing in this column.
			If OverrideNull(row("SpecialtyName")).Length > 0 Then
				sLinks = sLinks & "<a href=""" & BuildLink("myinfo_specialty_detail.aspx", "UserSkillSpecialtyKey=" & row("UserSkillSpecialtyKey") & "&UserKey=" & mlUserKey & "&SkillKey=" & row("SkillKey"), False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" alt=""Edit the Specialty"" align=absmiddle border=0></a>"
				sLinks = sLinks & "&nbsp;&nbsp;"

				sLinks = sLinks & row("SpecialtyName")
			End If

			FormatSpecialty = sLinks
		End Function
	End Class

End Namespace
