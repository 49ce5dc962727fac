Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports WJFramework
Imports GALTEVIO.Framework.Controls

Namespace Forms
Partial Class formdef
	Inherits GALTEVIO.Framework.Page

	Private msSort As String = ""

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		InitPage("adminsetup_forms", "")

		msSort = u.OverrideBlank(Request.Form("_sort"))
		AddField("_sort", msSort)

		If IsPostBack And (msPostAction.Length = 0) Then
			'a tricky way to cheat the postback
			Response.Redirect("formdef_detail.aspx")
		End If

		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		PageList.Theme = mlTheme
		PageList.DataSource = d.ExecuteDataView("sptFormDefGetList")
		PageList.Sort = msSort
		PageList.DataBind()
		mlRecordCount = PageList.RecordCount

		With ctlFormTabs()
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Define Forms", "")
		End With
		With ctlFormButtons
			.AddButton(" New ")
		End With

	End Sub


End Class
End Namespace
