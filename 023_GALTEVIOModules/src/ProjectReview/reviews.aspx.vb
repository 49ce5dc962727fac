Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace ProjectReview

Public Class reviews
    Inherits Page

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

	Private msSort As String = ""

	Protected WithEvents PageList As GALTEVIO.Framework.Controls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' 
		'  Boilerplate logic for security and menu hilite
		InitPage("approveadd", "")
		SetProject("", True)
		LoadProjectHeader("dar", False, "pages/projectreview/Digital_Art_Review_Overview.htm")

		' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' '
		'  Initialize variables and load data

		msSort = u.OverrideBlank(Request.Form("_sort"))
		AddField("_sort", msSort)

		If IsPostBack And msPostAction.Length = 0 Then
			' If we enter the page with no action, it is not a legitimate Submit.
			' We probably got here through recycling a Post transaction.  Time to redirect...
			Response.Redirect(u.BuildLink("review_detail.aspx", "ProjectKey=" & glProjectKey, False))
		End If


		' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' 
		'  Attempt a Find

		If msSort.Length > 0 Then msSort = "Status, " & msSort

		d.RemoveParameters(False)
		d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataSource = d.ExecuteDataView("sptApprovalGetProjectList")
		If msSort.Length > 0 Then
			PageList.Sort = msSort
		Else
			PageList.Sort = "Status"
		End If
		PageList.DataBind()
		mlRecordCount = PageList.RecordCount

		ctlFormTabs.AddCrumb("Digital Art Review", "")

		' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' ' 
		'  Create Buttons

		ctlFormButtons.AddButton(" New ")

		AddField("ProjectKey", glProjectKey)

	End Sub

	Protected Function StatusName(ByVal Status As Int16) As String
		Select Case Status
			Case 0 'Unsent
				Return "Unsent"

			Case 1 'Pending Approvals
				Return "Pending Approvals"

			Case Else
				Return "All Reviews Complete"

		End Select

	End Function


End Class

End Namespace
