Imports System.Data.SqlClient
Imports GALTEVIO.Framework.ReportManager

Namespace Admin
Partial Class view_security
	Inherits GALTEVIO.Framework.Page

	Private msSort As String = ""

	Protected moViews As ViewMgr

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
		InitPage("adminsetup_globaloptions")

		' Get and Save Sort
		msSort = u.OverrideBlank(Request.Form("_sort"))
		' The sort value is posted back into a hidden field so it is kept on the next postback.
		Me.AddField("_sort", msSort)

		moViews = New ViewMgr
		Me.PageList.DataSource = moViews.LoadViews()
		' Only report datasets are listed.
		Me.PageList.RowFilter = "Type = 'Report'"
		Me.PageList.s = Me.s
		Me.PageList.Theme = Me.mlTheme
		Me.PageList.DataBind()

		' The count is read after DataBind, once the row filter has been applied.
		mlRecordCount = PageList.RecordCount

		With Me.ctlFormTabs
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Report Dataset Security", "")
		End With
	End Sub

End Class
End Namespace
