' Shows a project's creative brief. Page_Load reads ProjectKey from the query string and runs the
' brief lookup procedure with it. It then copies eight subject/description pairs into protected
' fields that the page markup prints. Every value is HTML-encoded before it is stored, and when no
' row comes back all sixteen fields stay empty strings.
Imports System
Imports System.Web.Mail
Imports GALTEVIO.Framework


Namespace CommonPages
			Public Class view_creativebrief : Inherits GALTEVIO.Framework.Page
					Protected mlProjectKey As Long 'value passed over in querystring
					Protected msSubject1 As String = ""
					Protected msDescription1 As String = ""
					Protected msSubject2 As String = ""
					Protected msDescription2 As String = ""
					Protected msSubject3 As String = ""
					Protected msDescription3 As String = ""
					Protected msSubject4 As String = ""
					Protected msDescription4 As String = ""
					Protected msSubject5 As String = ""
					Protected msDescription5 As String = ""
					Protected msSubject6 As String = ""
					Protected msDescription6 As String = ""
					Protected msSubject7 As String = ""
					Protected msDescription7 As String = ""
					Protected msSubject8 As String = ""
					Protected msDescription8 As String = ""
          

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
							'Put user code to initialize the page here
							ClientVendorAllowed = True

							' InitPage runs after ClientVendorAllowed is set and before the page's
							' d and u helpers are used below.
							InitPage()

							' A missing or blank ProjectKey becomes 0, and that value is still
							' passed to the procedure.
							mlProjectKey = u.OverrideBlank(Request.QueryString("ProjectKey"), 0)

							'grab creative brief
							d.AddParameter("@ProjectKey", mlProjectKey)
							' d.Populated, checked next, tells whether this lookup returned a row;
							' row is read only in that case.
							row = d.ExecuteDataRow("sptProjectCreativeBriefGet")

							If d.Populated Then
									'the creative brief exists on this project, fill the fields

									msSubject1 = Server.HtmlEncode(u.OverrideNull(row("Subject1")))
									' OverrideNull guards against null database columns. Encoding
									' here means that text containing characters such as < or & in
									' a brief is shown literally and is not read as HTML when the
									' markup outputs these fields.
									msDescription1 = Server.HtmlEncode(u.OverrideNull(row("Description1")))

									msSubject2 = Server.HtmlEncode(u.OverrideNull(row("Subject2")))
									msDescription2 = Server.HtmlEncode(u.OverrideNull(row("Description2")))

									msSubject3 = Server.HtmlEncode(u.OverrideNull(row("Subject3")))
									msDescription3 = Server.HtmlEncode(u.OverrideNull(row("Description3")))

									msSubject4 = Server.HtmlEncode(u.OverrideNull(row("Subject4")))
									msDescription4 = Server.HtmlEncode(u.OverrideNull(row("Description4")))

									msSubject5 = Server.HtmlEncode(u.OverrideNull(row("Subject5")))
									msDescription5 = Server.HtmlEncode(u.OverrideNull(row("Description5")))

									msSubject6 = Server.HtmlEncode(u.OverrideNull(row("Subject6")))
									msDescription6 = Server.HtmlEncode(u.OverrideNull(row("Description6")))

									msSubject7 = Server.HtmlEncode(u.OverrideNull(row("Subject7")))
									msDescription7 = Server.HtmlEncode(u.OverrideNull(row("Description7")))

									msSubject8 = Server.HtmlEncode(u.OverrideNull(row("Subject8")))
									msDescription8 = Server.HtmlEncode(u.OverrideNull(row("Description8")))

							End If

					End Sub

			End Class
		End Namespace
