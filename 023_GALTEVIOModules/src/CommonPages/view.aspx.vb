Imports GALTEVIO.Framework.Utilities

Namespace CommonPages
			Public Class view_specsheet : Inherits GALTEVIO.Framework.Page

					Protected mlSpecSheetKey As Long
					Protected msSubject, msDescription As String
					Protected mlCustomFieldKey As Long
					Protected msCustomFields As String

#Region " Web Form Designer Generated Code "

					'This call is required by the Web Form Designer.
					<System.Diagnostics.DebuggerStepThrough()>
					Private Sub InitializeComponent()

					End Sub

					Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
							'CODEGEN: This method call is required by the Web Form Designer
							'Do not modify it using the code editor.
							InitializeComponent()
					End Sub

#End Region

					Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
							ClientVendorAllowed = True

							InitPage()

							mlSpecSheetKey = u.OverrideBlank(Request.QueryString("SpecSheetKey"), 0)

							d.AddParameter("@SpecSheetKey", mlSpecSheetKey)
							row = d.ExecuteDataRow("sptSpecSheetGet")

							' When no row is found, the string fields stay Nothing and the page
							' renders them empty.
							If d.Populated Then

									'Add Formatting to custom fields
									msSubject = Server.HtmlEncode(u.OverrideNull(row("Subject")))
									msDescription = Server.HtmlEncode(u.OverrideNull(row("Description")))

									mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
									Dim oFields As New GALTEVIO.Framework.Controls.CustomFields
									oFields.Session = s

									' The field set comes from the sheet's own row, so each sheet
									' shows only its own custom fields.
									oFields.ObjectFieldSetKey = mlCustomFieldKey

									oFields.GetData()
									msCustomFields = oFields.RenderForDisplay(s) 'Get fields without images, we need to insert with vb.net because to the master/child object relationship

							End If

					End Sub

				End Class
		End Namespace
