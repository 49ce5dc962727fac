' Edits a company's digital asset preferences: whether revisions are tracked, how many to keep,
' and each entity's read, add, add-file, change and delete rights. On a first load, an Action of
' Add or Delete in the query string inserts or removes one entity's rights row, and GetData then
' reads the stored preferences. On postback, ReadForm fills the two fields from the form, and a
' Save button runs Update, which writes the preferences and then every assigned entity's rights.
' Both entity grids are rebound after that, so they show any change made earlier in the same
' request. All database calls share the page's d object and clear its parameters before adding
' their own.
Option Explicit On

Imports GALTEVIO
Imports GALTEVIO.Framework

Namespace Admin
	Partial Public Class da_defaults
        Inherits GALTEVIO.Framework.Page

        '<WJTAG:DataField>
        Protected miTrackRevisions As Int32
        '</WJTAG:DataField>
        '<WJTAG:DataField>
        Protected mlRevisionsToKeep As Int64
        '</WJTAG:DataField>
        '<WJTAG:PageControlReference>
        Protected EntityAdded As GALTEVIO.Framework.Controls.DataGrid
        '</WJTAG:PageControlReference>
        '<WJTAG:PageControlReference>
        Protected EntityNotAdded As GALTEVIO.Framework.Controls.DataGrid
        '</WJTAG:PageControlReference>

        Protected msEntity As String = ""
        Protected mlEntityKey As Int64 = 0

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		'NOTE: The following placeholder declaration is required by the Web Form Designer.
		Private designerPlaceholderDeclaration As System.Object

#End Region

		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			'Put user code to initialize the page here
			InitPage("adminsetup_GLSettings", "")
			SetFocus("ClassID")

			msListingPage = "class.aspx"

			If Not IsPostBack Then
				' The Action is honoured only on a non-postback request, so each Add or Delete
				' link changes the rights rows once before the preferences are loaded.
				If Len(u.OverrideBlank(QS("Action", False))) > 0 Then
					msEntity = QS("Entity", False)
					mlEntityKey = QS("EntityKey", False)

					Select Case QS("Action", False)

						Case "Add"
							AddEntity()

						Case "Delete"
							DeleteEntity()

					End Select
				End If
				' GetData runs only on the first load. On postback the two fields keep the values
				' posted by the user instead.
				GetData()
			Else
				ReadForm()

				' Only Save writes anything; any other button leaves the values just as ReadForm
				' read them.
				Select Case msCommandButton

					Case "Save"
						Update()

				End Select
			End If

			With ctlFormTabs
				.Theme = mlTheme
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
				.AddCrumb("Digital Asset Defaults", "")
			End With

			With ctlFormButtons
				.AddStandardButtons(True, False)
				.StatusMsg = msStatus
			End With

			BindLists()
			AddSecondButton()

			AddField("AddMode", mbAddMode)
		End Sub

		Private Sub ReadForm()

			GetButton("Save", "CommandButton")

			'get Data fields from form
			miTrackRevisions = u.OverrideBlank(Request.Form("TrackRevisions"), 0, "")
			mlRevisionsToKeep = u.OverrideBlank(Request.Form("RevisionsToKeep"), 0, "The number of revisions to keep specified is not a valid number")
		End Sub

		Private Function ValidateForm() As Boolean

			' Adds no checks of its own. It only reports whether u has counted any errors, so a
			' check on the posted values must raise that count before Update is allowed to write.
			If u.ErrorCount > 0 Then Return False
			Return True
		End Function

		Private Sub Cancel()
			Response.Redirect(msListingPage)
		End Sub

		Private Sub GetData()

			With d
				.RemoveParameters(False)
				.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				row = .ExecuteDataRow("sptPreferenceGet")

				If .Populated Then
					miTrackRevisions = u.OverrideNull(row("TrackRevisions"), 0)
					mlRevisionsToKeep = u.OverrideNull(row("RevisionsToKeep"), 0)
				End If
			End With

		End Sub

		Private Sub Update()

			If ValidateForm() Then
				With d
					.RemoveParameters(False)
					.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
					.AddParameter("@TrackRevisions", SqlDbType.Int, 16, miTrackRevisions, 0, 0)
					.AddParameter("@RevisionsToKeep", SqlDbType.Int, 16, mlRevisionsToKeep, 0, 0)
					.ExecNonQuery("sptPreferenceUpdateDA")
				End With
				' Rights are written after the preference row, with the same CompanyKey.
				UpdateSettings()

				AddRefreshListScript(LIST_preferences)
			End If
		End Sub

		Private Sub UpdateSettings()
			Dim rows As DataView
			Dim row As DataRowView

			With d
				.RemoveParameters(False)
				.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				' The assigned list is read again from the database, so rights are written only
				' for entities assigned at save time.
				rows = .ExecuteDataView("sptPreferenceDARightsGetAssignedList")

				For Each row In rows
					.RemoveParameters(False)
					.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
					.AddParameter("@Entity", row("Entity"), 0, 0)
					.AddParameter("@EntityKey", row("EntityKey"), 0, 0)
					' Each posted field name joins the right's name, the Entity and the EntityKey;
					' for an entity X with key 12 this reads "ReadX12". A field that is absent
					' from the post goes through OverrideBlank with 0 as its fallback.
					.AddParameter("@AllowRead", u.OverrideBlank(Request.Form.Item("Read" & row("Entity") & row("EntityKey")), 0, ""), 0, 0)
					.AddParameter("@AllowAdd", u.OverrideBlank(Request.Form.Item("Add" & row("Entity") & row("EntityKey")), 0, ""), 0, 0)
					.AddParameter("@AllowAddFile", u.OverrideBlank(Request.Form.Item("AddFile" & row("Entity") & row("EntityKey")), 0, ""), 0, 0)
					.AddParameter("@AllowChange", u.OverrideBlank(Request.Form.Item("Change" & row("Entity") & row("EntityKey")), 0, ""), 0, 0)
					.AddParameter("@AllowDelete", u.OverrideBlank(Request.Form.Item("Delete" & row("Entity") & row("EntityKey")), 0, ""), 0, 0)
					.ExecNonQuery("sptPreferenceDARightsRightUpdate")
				Next
			End With

		End Sub

		Private Sub AddEntity()

			With d
				.RemoveParameters(False)
				.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				.AddParameter("@Entity", msEntity, 0, 0)
				.AddParameter("@EntityKey", mlEntityKey, 0, 0)
				.ExecNonQuery("sptPreferenceDARightsRightInsert")
			End With

		End Sub

		Private Sub DeleteEntity()

			With d
				.RemoveParameters(False)
				.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				.AddParameter("@Entity", msEntity, 0, 0)
				.AddParameter("@EntityKey", mlEntityKey, 0, 0)
				.ExecNonQuery("sptPreferenceDARightsRightDelete")
			End With

		End Sub

		Private Sub BindLists()
			Dim myDataView As DataView

			With d
				.RemoveParameters(False)
				.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				myDataView = .ExecuteDataView("sptPreferenceDARightsGetAssignedList")
				' Both grids are sorted by Entity, then EntityName.
				myDataView.Sort = "Entity, EntityName"

				EntityAdded.Theme = mlTheme
				EntityAdded.DataSource = myDataView
				EntityAdded.DataBind()

				' This call reuses the @CompanyKey parameter added above, because the parameters
				' are not cleared between the two queries.
				myDataView = .ExecuteDataView("sptPreferenceDARightsGetUnAssignedList")
				myDataView.Sort = "Entity, EntityName"

				EntityNotAdded.Theme = mlTheme
				EntityNotAdded.DataSource = myDataView
				EntityNotAdded.DataBind()
			End With

		End Sub

	End Class

End Namespace
