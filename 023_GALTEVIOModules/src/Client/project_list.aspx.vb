' Lists the projects visible to the current client user, either active or completed, and binds
' them to PageList with the chosen sort. The sort travels in the hidden _sort field and the filter
' in the Active dropdown built by ActiveList, and both are read back on post-back.
Namespace Client
Partial Class project_list

	Inherits GALTEVIO.Framework.Page

	Protected msSort As String = "ProjectNumber"
	Protected miActive As Short = 1

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load

		UsingCalendar = False
		ClientVendorAllowed = True
		InitPage()
		If IsPostBack = True Then
			msSort = u.OverrideBlank(Request.Form.Item("_sort"))
			' A post without Active reads as 0, the completed projects.
			miActive = CShort(u.OverrideBlank(Request.Form.Item("Active"), 0))
		End If
		Dim iClientVendorKey As Long = s.Session("ClientVendorKey", 0)
		d.RemoveParameters()
		d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
		' 1 selects active projects and 0 selects completed ones, matching the options in
		' ActiveList.
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive)
		PageList.DataSource = d.ExecuteDataView("sptProjectGetClientList")
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.Sort = msSort
		PageList.DataBind()

		'Framework Tabs
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Client
			.AddCrumb("Projects")
		End With
		AddField("_sort", msSort)
	End Sub

	''' <summary>
	''' Returns the two filter options with the current miActive value selected.
	''' </summary>
	Protected Function ActiveList() As String
		Dim sHTML As String
		sHTML = "<option value='1'>Active Projects</option>" & _
		 "<option value='0'>Completed Projects</option>"
		Return u.DDSetSelected(sHTML, CStr(miActive))
	End Function
End Class
End Namespace
