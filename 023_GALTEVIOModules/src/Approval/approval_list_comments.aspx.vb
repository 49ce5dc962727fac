' Lets a user view and save approval comments for one record identified by an entity code and key.
' On first load both values come from the query string, and spApprovalCommentsGet fills the
' comments when it returns a row. On postback the two values come back from the posted form along
' with the edited comments. Save passes all three to spApprovalCommentsUpdate, shows "(Saved)" and
' registers a close script, while Cancel only registers the close script.
Imports System.Web.UI.WebControls
Imports system.data.sqlclient

Namespace Approval
Public Class approval_list_comments
	Inherits Framework.Page

	' local properties
	Protected msComments As String
	Private msEntity As String
	Private mlEntityKey As Long

	Private designerPlaceholderDeclaration As System.Object

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim orow As DataRow

		ClientVendorAllowed = True

		InitPage("", "")

		If IsPostBack() Then

			' get passed variables
			msEntity = u.OverrideBlank(Request.Form("Entity"))
			mlEntityKey = u.OverrideBlank(Request.Form("EntityKey"), 0, "")

			msComments = u.OverrideBlank(Request.Form("Comments"))

			GetButton("Save", "CommandButton")

			Select Case msCommandButton
				Case "Cancel"
					RegisterClientScriptBlock("Close", f.CloseScript())
				Case "Save"

					d.RemoveParameters(False)
					d.AddParameter("@Entity", msEntity, 0, 0)
					d.AddParameter("@EntityKey", mlEntityKey, 0, 0)
					d.AddParameter("@Comments", msComments, 0, 0)
					d.ExecNonQuery("spApprovalCommentsUpdate")
					msStatus = "(Saved)"

					RegisterClientScriptBlock("Close", f.CloseScript())
			End Select

		Else
			' not a postback, read requested comments
			msEntity = u.OverrideBlank(Request.QueryString("Entity"))
			mlEntityKey = u.OverrideBlank(Request.QueryString("EntityKey"), 0, "")

			d.RemoveParameters(False)
			d.AddParameter("@Entity", msEntity, 0, 0)
			d.AddParameter("@EntityKey", mlEntityKey, 0, 0)
			orow = d.ExecuteDataRow("spApprovalCommentsGet")
			If d.Populated Then
				msComments = u.OverrideNull(orow("Comments"))
			End If

		End If

		' These names match the Request.Form keys read in the postback branch, which is where
		' Entity and EntityKey are expected on the next request.
		AddField("Entity", msEntity)
		AddField("EntityKey", mlEntityKey)

		With ctlFormButtons
			.AddButton(" Save ")
			.AddButton("Cancel")
			.StatusMsg = msStatus
		End With
	End Sub

End Class
End Namespace
