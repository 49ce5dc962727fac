' Lets a user pick a source project by number, lists its spec sheets, and copies the ones they
' tick to the destination project named by DestProjectKey. Page_Load sends a "Copy Spec Sheets"
' post through the parameterless CopySpecs, then CopySpecs(key) for each ticked sheet, and each
' sheet's custom fields are cloned by CopyCustomFields before its insert. All steps share the data
' helper d, so each query clears its parameters first. When the copy raises no errors the opener
' is refreshed and the window closes; otherwise the list is rebuilt so the errors show beside it.
Imports System
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI.HtmlControls

Namespace Project
	Public Class copy_specs
		Inherits Framework.ReportPage

		Protected mlDestProjectKey, mlProjectKey As Long
		Protected msProjectNumber As String
		Protected msEntity As String = "Project"

		Protected PageList As Framework.Controls.DataGrid
		Protected tblDetail As HtmlTable
		Protected mbCustomFieldCopyError As Boolean = False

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

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			InitPage("prjviewspecs")
			DualModeQS = True
			' The destination key arrives in the query string and is written back as a form field
			' at the end of the load, so it is still there when the page posts back.
			mlDestProjectKey = u.OverrideBlank(QS("DestProjectKey"), 0)
			If IsPostBack Then
				' A post without a CommandButton is treated as "Refresh"; since only "Copy Spec
				' Sheets" has a case, any other value just validates the project and rebuilds the
				' list.
				msCommandButton = u.OverrideBlank(Request.Form("CommandButton"), "Refresh")
				msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))

				Select Case msCommandButton
					Case "Copy Spec Sheets"
						CopySpecs()
						' Exit Sub skips the list rebuild and the AddField call, because the
						' window closes itself. If any sheet failed, control falls through and the
						' list is shown again with the errors.
						If u.ErrorCount = 0 Then
							AddScript("Refresh", "window.opener.Submit('Refresh');")
							AddRaiseEventScript("projectSpecs")
							AddScript("CloseWindow", "window.close();")
							Exit Sub
						End If
				End Select

				If msProjectNumber.Length > 0 Then
					' ValidProject checks the number against the session's company and user and
					' returns 0 when it rejects it.
					mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey)
					If mlProjectKey = 0 Then
						u.ErrorAdd("The project number is invalid. Verify that it is active and you are assigned to the project.")
						tblDetail.Visible = False
					Else
						GetList()
					End If
				Else
					u.ErrorAdd("A project is required")
					tblDetail.Visible = False
				End If
			Else
				' On the first GET no project number has been posted yet, so the detail table
				' stays hidden until one is.
				tblDetail.Visible = False
			End If
			AddField("DestProjectKey", mlDestProjectKey)
		End Sub

		Private Sub GetList()

			Dim oChild As New DataItem()
			With oChild
				.Width = 20
				.Image = "icon_view.gif"
				' [SpecSheetKey] is a column placeholder in the link, so each row's icon opens its
				' own sheet.
				.JavaScriptLink = "javascript:OpenSpec([SpecSheetKey]);"
			End With
			PageList.DataItem = oChild

			oChild = New DataItem()
			With oChild
				.Width = 400
				.DataField = "Subject"
				.HeaderText = "Specifications"
			End With
			PageList.DataItem = oChild
			oChild = Nothing

			PageList.SelectedField = "SpecSheetKey"

			' The data helper is shared by every query on the page, so parameters left over from
			' an earlier call must be cleared first.
			d.RemoveParameters()
			d.AddParameter("@Entity", msEntity)
			d.AddParameter("@EntityKey", mlProjectKey)

			PageList.DataSource = d.ExecuteDataView("sptSpecSheetGetList")
			PageList.s = s
			PageList.Theme = mlTheme
			PageList.DataBind()
			' Populated reflects the query just run; an empty result hides the table and reports
			' the project as having no spec sheets.
			If d.Populated Then
				tblDetail.Visible = True
			Else
				u.ErrorAdd("No spec sheets are attached to this project")
				tblDetail.Visible = False
			End If

		End Sub

		Private Sub CopySpecs()
			Dim sKey As String
			Dim keys() As String = Request.Form.AllKeys
			Dim sSpecSheetKey As String = ""
			' 5 is the length of the "Copy_" prefix. A posted key "Copy_42" therefore yields "42"
			' from position 6 and copies sheet 42.
			Dim iLen As Integer = 5
			Dim bFound As Boolean

			' Every matching key is copied on its own, so one sheet failing does not stop the
			' rest.
			For Each sKey In keys
				If Left(sKey, iLen) = "Copy_" Then
					bFound = True
					sSpecSheetKey = Mid(sKey, iLen + 1)
					CopySpecs(u.DBValue(sSpecSheetKey, 0))
				End If
			Next
			If Not bFound Then
				u.ErrorAdd("You must select at lease one specification to copy")
			End If
		End Sub

		Function CopySpecs(ByVal SpecSheetKey As Long)

			d.RemoveParameters()
			d.AddParameter("@SpecSheetKey", SpecSheetKey)
			row = d.ExecuteDataRow("sptSpecSheetGet")

			' A key with no matching sheet is passed over without any error.
			If d.Populated = True Then
				Dim lNewCustomfieldKey, lCustomFieldKey As Long

				lCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
				' The custom-field record is cloned before the insert, because the new sheet must
				' point at the clone and not at the source's record.
				lNewCustomfieldKey = CopyCustomFields(lCustomFieldKey)

				' The sheet is inserted when it has no custom fields (source key 0, so the new key
				' stays 0) or when the clone returned a new key. If source key 57 fails to clone
				' and 0 comes back, the sheet is skipped and only the errors remain.
				If lCustomFieldKey = 0 OrElse lNewCustomfieldKey > 0 Then
					d.RemoveParameters()

					d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project")

					' The copy is always attached to the destination project, never to the source
					' project mlProjectKey.
					d.AddParameter("@EntityKey", SqlDbType.Int, mlDestProjectKey)
					d.AddParameter("@FieldSetKey", SqlDbType.Int, u.OverrideNull(row("FieldSetKey")))
					d.AddParameter("@CustomFieldKey", SqlDbType.Int, lNewCustomfieldKey)
					d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.OverrideNull(row("Subject")))
					' The Text parameter's size is set from the description's own length.
					d.AddParameter("@Description", SqlDbType.Text, Len(u.OverrideNull(row("Description"))), u.OverrideNull(row("Description")))
					d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
					d.AddIdentity("@oIdentity")
					d.ExecNonQuery("sptSpecSheetInsert")

				End If
			End If
		End Function

		Function CopyCustomFields(ByVal lCustomFieldKey As Long) As Long
			Dim oCustomFields As New Framework.Controls.CustomFields
			Dim sValue As String

			If lCustomFieldKey > 0 Then
				Try
					oCustomFields.Session = s
					' The function's result is the key returned by Copy. If Copy also reports
					' errors through ErrorGetHTML, that key is still returned, so a positive key
					' still lets the sheet be inserted.
					CopyCustomFields = oCustomFields.Copy(lCustomFieldKey)

					sValue = oCustomFields.ErrorGetHTML
					If Len(sValue) > 0 Then
						u.ErrorAdd("There was an error saving a project spec custom fields ")
						u.ErrorAdd(sValue)
						mbCustomFieldCopyError = True
					End If
				Catch ex As Exception
					' An exception makes the result 0, and for a nonzero source key that keeps the
					' caller from inserting the sheet.
					CopyCustomFields = 0
					u.ErrorAdd("There was an error saving a project spec custom fields ")
					u.ErrorAdd(ex.Message)
					mbCustomFieldCopyError = True
				End Try
			Else
				Return 0
			End If
		End Function

	End Class

End Namespace
