Option Explicit On

Imports GALTEVIO
Imports GALTEVIO.Framework

Namespace Admin
	Partial Public Class estimatetemplate
		Inherits GALTEVIO.Framework.Page

        Private msSort As String = ""
        Private miActive As Int16 = 1

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		'NOTE: The following placeholder declaration is required by the Web Form Designer.
		Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Form Events"

		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			'Put user code to initialize the page here
			InitPage("adminsetup_billing", "")

			' Sort and filter are read from the post, then written back with AddField for the next
			' post.
			msSort = u.OverrideBlank(Request.Form("_sort"))
			' Defaults to 1, so the first visit lists active layouts only.
			miActive = u.OverrideBlank(Request.Form("_active"), 1, "")

			AddField("_sort", msSort)

			If IsPostBack And msPostAction.Length = 0 Then

				GetButton("Save", "CommandButton")

				Select Case msCommandButton

					Case "New"
						Response.Redirect("estimatetemplate_detail.aspx")

					Case "Show All"
						' Set before the list query below, so the new filter applies to this same
						' response.
						miActive = 0

					Case "Show Active"
						miActive = 1

					Case Else
						'Click on Grid
						Response.Redirect("estimatetemplate_detail.aspx")

				End Select
			End If
			AddField("_active", miActive)
			With d
				.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				.AddParameter("@Active", miActive, 0, 0)

				PageList.Theme = mlTheme
				PageList.DataSource = .ExecuteDataView("sptEstimateTemplateGetList")
				PageList.Sort = msSort
				PageList.DataBind()
			End With
			mlRecordCount = PageList.RecordCount

			With ctlFormTabs
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
				.AddCrumb("Estimate Layouts", "")
			End With

			With ctlFormButtons
				.AddButton(" New ")
				' Offers the opposite of the current filter.
				If miActive = 1 Then
					.AddButton("Show All")
				Else
					.AddButton("Show Active")
				End If
			End With

		End Sub

#End Region

	End Class
End Namespace
