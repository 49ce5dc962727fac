' Edits which company security groups may use one report dataset, identified by ViewKey in the
' query string. A save posts the chosen group keys as one SelectedKeys string and passes that
' string, unparsed, to a single stored procedure along with the view and company keys. Every
' request then reloads the view description and both group lists, so a save is shown from stored
' data.
Imports GALTEVIO.Framework.ReportManager

Namespace Admin
Partial Class view_security_detail
	Inherits GALTEVIO.Framework.Page

	Protected mlCompanyKey As Long
	Protected msAvailableDD As String
	Protected msSelectedDD As String
	Protected msSelectedKeys As String
	Protected moViews As ViewMgr

	Protected mlViewKey As Long
	Protected msViewName As String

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
		msListingPage = "view_security.aspx"

		mlCompanyKey = s.CompanyKey
		' The key comes only from the query string, even on postback.
		mlViewKey = u.OverrideBlank(QS("ViewKey"), CType(0, Long), "")

		' Action
		If IsPostBack Then
			ReadForm()

			Select Case msCommandButton
				Case "Save"
					Update()
				Case "Cancel"
					Cancel()
			End Select

		End If

		GetData()
		' Runs after GetData and after any save, so the selected list reflects the stored groups.
		GetSecurityGroups()

		With Me.ctlFormButtons
			.AddButton("  Save  ")
			.AddButton("  Cancel  ")
			.StatusMsg = msStatus
		End With
		AddSecondButton()


		With Me.ctlFormTabs
			.Theme = CType(mlTheme, Short)
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Report Dataset Security", msListingPage)
			.AddCrumb("Dataset: " & msViewName, "")
		End With

		' Save for DataMgr
		AddField("ViewKey", mlViewKey)

	End Sub

	Private Sub ClearForm()
	End Sub

	Private Sub ReadForm()
		GetButton("Save")

		msSelectedKeys = u.OverrideBlank(Request.Form("SelectedKeys"))
	End Sub

	Private Function ValidateForm() As Boolean
		' Handle Validation
		If u.ErrorCount > 0 Then
			Return False
		Else
			Return True
		End If
	End Function

	Private Sub Cancel()
		Response.Redirect(msListingPage)
	End Sub

	Private Sub GetData()
		Dim drw As DataRowView
		moViews = New ViewMgr

		drw = moViews.LoadView(mlViewKey)

		If Not IsNothing(drw) Then
			msViewName = u.OverrideNull(drw("Description"))
		Else
			' No records
			ClearForm()
			' When LoadView returns nothing, the data layer's errors are shown instead.
			msErrors = d.ErrorsHTML()
		End If
	End Sub

	Private Sub Update()
		If ValidateForm() = False Then Return

		' Insert Record
		d.RemoveParameters()
		d.AddParameter("@ViewKey", mlViewKey)
		' The posted string goes to the procedure as is; any splitting happens there.
		d.AddParameter("@MyKeys", msSelectedKeys)
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.ExecNonQuery("sptViewSecurityGroupInsert")

	End Sub

	Private Sub GetSecurityGroups()
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)

		msAvailableDD = u.DDBuildDropDown(d.ExecuteDataView("spSecurityGroupGetCompanyGroups"), "GroupName", "SecurityGroupKey", True)

		' CompanyKey from the call above is still set, so the selected-list query receives both
		' company and view keys.
		d.AddParameter("@ViewKey", CObj(mlViewKey))
		msSelectedDD = u.DDBuildDropDown(d.ExecuteDataView("sptViewSecurityGetList"), "GroupName", "SecurityGroupKey", False)


	End Sub

End Class
End Namespace
