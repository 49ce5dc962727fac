' Lists the current company's field sets for one associated entity and sends the user on to the
' detail page. On first load the entity comes from the query string. On a postback it comes from
' the hidden AssociatedEntity field, and the page either redirects to spec-sheet import or to
' fieldset_entity_detail.aspx. The sort order and the entity are written back as hidden fields so
' the next post can read them.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace CustomFields
Public Class fieldset
	Inherits Framework.Page

	Dim msSort As String = ""
	Protected msAssociatedEntity As String

	Dim msHeader As String

#Region "Page Init"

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		InitPage()

		' The sort posted from the list is echoed back as a hidden field, so it survives between
		' requests.
		msSort = OverrideBlank(Request.Form("_sort"))
		AddField("_sort", msSort)

		' Response.Redirect ends the response, so a postback without a post action never reaches
		' the list-building code below. "Import" leaves first; any other button, such as New,
		' opens the detail page with no FieldSetKey, which makes that page start in add mode for
		' named sets.
		If IsPostBack And msPostAction.Length = 0 Then
			ReadForm()
			Select Case msCommandButton
				Case "Import"
					Response.Redirect("../dataexchange/import_specsheets.aspx")
			End Select

			msAssociatedEntity = OverrideBlank(Request.Form("AssociatedEntity"), "")
			Response.Redirect(BuildLink("fieldset_entity_detail.aspx", "AssociatedEntity=" & msAssociatedEntity, False))
		Else
			msAssociatedEntity = OverrideBlank(QS("AssociatedEntity", False), "")
		End If

		d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, msAssociatedEntity, 0, 0)

		PageList.Theme = mlTheme
		PageList.DataSource = d.ExecuteDataView("spCF_tFieldSetGetList")
		PageList.Sort = msSort
		PageList.DataBind()

		mlRecordCount = PageList.RecordCount

		' Only these three entity values get a header; any other value leaves msHeader unassigned
		' for the crumb.
		Select Case msAssociatedEntity
			Case "PO_Header"
				msHeader = "Define PO Header Field Groups"
			Case "PO_Detail"
				msHeader = "Define PO Line Field Groups"
			Case "Spec"
				msHeader = "Project Spec Sheets"
		End Select

		With ctlFormTabs
			.CCSection = CCSection.Admin
			.AddCrumb(msHeader, "")
		End With

		With ctlFormButtons
			.AddButton(" New ")
			' Import is offered only for spec sheets, matching the "Import" redirect handled on
			' postback.
			If (msAssociatedEntity = "Spec") Then
				.AddButton("Import")
			End If
		End With

		' Written last so the postback branch above can read the entity from Request.Form.
		AddField("AssociatedEntity", msAssociatedEntity)

	End Sub

	Private Sub ReadForm()
		GetButton("Save", "CommandButton")
	End Sub

End Class
End Namespace
