Imports System
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.DigitalAssets

Namespace Client

	Public Class da_reviews

        Inherits GALTEVIO.Framework.Page
		
        Protected mlProjectKey As Long
        Protected msProjectNumber As String
        Dim msSort As String = ""

		'NOTE: The following placeholder declaration is required by the Web Form Designer.
		'Do not delete or move it.
		Private designerPlaceholderDeclaration As System.Object

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

		Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
			ClientVendorAllowed = True
			mlProjectKey = CLng(OverrideBlank(QS("ProjectKey", False), 0L, ""))
			If mlProjectKey = 0 Then Response.Redirect("project_list.aspx")
			msProjectNumber = f.GetProjectNumber(mlProjectKey)
			InitPage("client_daviewprior", "")
			LoadProjectHeader("project", False, "")
			AddField("ProjectKey", mlProjectKey)

			d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			PageList.s = s
            PageList.Theme = mlTheme
			PageList.DataSource = d.ExecuteDataView("sptApprovalCompletedGetList")
			PageList.Sort = msSort
			PageList.DataBind()
            mlRecordCount = PageList.RecordCount

			With ctlFormTabs
				.Theme = mlTheme
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Client
				.AddCrumb("Project - " + msProjectNumber, "")

			End With
			

		End Sub


	End Class
End Namespace
