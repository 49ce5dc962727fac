' Serves remote requests that list, count, save, reorder and delete notes attached to an entity
' such as the company or the current user, each through a stored procedure run on the shared data
' object d. Every public method calls initRequest, then requires the notes_view right, then fills
' response. Changes to company notes, or to notes found in the company list, also need notes_edit.
' d's parameters are cleared before each procedure call, so the isCompanyNote check must finish
' before the main call adds its parameters.
Namespace WJAPP.Modules.Notes
	Public Class Notes
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		Private s As New GALTEVIO.Framework.DBSession

		Public Function loadModule(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			If Not checkAccess("", 0, "notes_view") Then Return setResponseAccessDenied()

			' The notes rights go to packageSetup only while loaded("loaded") is false, but the
			' admin setup rights and the Use* option names are passed on every call.
			If Not loaded("loaded") Then
				packageSetup(data, "", "notes_view,notes_edit")
			End If

			packageSetup(data, "", _
				 "adminsetup_templates" _
				 & ",adminsetup" _
				 & ",adminsetup_acctinfo" _
				 & ",adminsetup_globaloptions" _
				 & ",adminsetup_globaloptionslists" _
				 & ",adminsetup_GLSettings" _
				 & ",adminsetup_CM" _
				 & ",adminsetup_timeoptions" _
				 & ",adminsetup_media" _
				 & ",adminsetup_specsheet" _
				 & ",adminsetup_projrequest" _
				 & ",adminsetup_forms" _
				 & ",adminsetup_purchasing" _
				 & ",adminsetup_custfields" _
				 & ",adminsetup_glcompanyaccess" _
				 & ",adminsetup_billing" _
				 & ",gl_currencyrates" _
				 & ",adminsetup_scheduleReports", _
				 "UseBillingTitles" _
				 & ",UseMedia" _
				 & ",UseStatusOnDeliverables" _
				 & ",UseStatusOnToDo" _
				 & ",UseTypeOnToDo" _
				 & ",UseGLCompany" _
				 & ",UseClass" _
				 & ",MultiCurrency")

			Return response
		End Function

		Public Function getNotes(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			If Not checkAccess("", 0, "notes_view") Then Return setResponseAccessDenied()

			d.RemoveParameters()
			d.AddParameter("@Entity", parms("Entity"))
			' A blank EntityKey falls back to companyKey, so a request without a key lists the
			' company's notes.
			d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey"), companyKey))
			addTable(d.ExecuteDataTable("sptNoteGetWidgetList"), "notes")

			' Each count re-runs the list procedure and counts the returned rows, reusing d after
			' the "notes" table has already been added.
			data("companyCount") = getNoteCount("Company", companyKey)
			data("personalCount") = getNoteCount("User", userKey)

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Clears d's parameters first, so it must not run between adding parameters for another
		''' call and executing that call.
		''' </summary>
		Private Function getNoteCount(ByVal entity As String, ByVal entityKey As Long) As Integer
			d.RemoveParameters()
			d.AddParameter("@Entity", entity)
			d.AddParameter("@EntityKey", entityKey)
			Return d.ExecuteDataTable("sptNoteGetWidgetList").Rows.Count
		End Function

		''' <summary>True when the key is one of the company's notes, the list getNotes counts as companyCount.</summary>
		Private Function isCompanyNote(ByVal noteKey As Object) As Boolean
			d.RemoveParameters()
			d.AddParameter("@Entity", "Company")
			d.AddParameter("@EntityKey", companyKey)
			' A blank key becomes 0, so the filter reads "NoteKey = 0" and finds no note; key 42
			' gives "NoteKey = 42".
			Return d.ExecuteDataTable("sptNoteGetWidgetList").Select("NoteKey = " & u.OverrideBlank(noteKey, 0L, "")).Length > 0
		End Function

		Public Function saveNotes(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			If Not checkAccess("", 0, "notes_view") Then Return setResponseAccessDenied()

			' OrElse skips the company-list lookup when entity is already "Company", while the
			' non-short-circuit And still evaluates hasRight either way.
			If (parms("entity") = "Company" OrElse isCompanyNote(parms("note")("NoteKey"))) And _
				Not hasRight("notes_edit") Then
				Return setResponseAccessDenied()

			End If

			Dim n As com.TheSilentGroup.Fluorine.ASObject = parms("note")
			' A blank or zero NoteKey selects the insert branch and creates a new note.
			Dim NoteKey As Long = u.OverrideBlank(n("NoteKey"), 0L, "")
			' FormatHTML is applied before storage in both the insert and update branches.
			Dim NoteField As String = u.FormatHTML(u.OverrideBlank(n("NoteField")))
			If NoteKey = 0 Then
				'insert
				d.RemoveParameters()
				d.AddParameter("@NoteGroupKey", 0L)
				d.AddParameter("@Subject", u.OverrideBlank(n("Subject")))
				d.AddParameter("@NoteField", SqlDbType.Text, NoteField)
				d.AddParameter("@InactiveDate", u.DBValue(n("InactiveDate")))

				' The created and updated dates are the server's local date as short date strings.
				d.AddParameter("@DateCreated", Now.ToShortDateString)
				d.AddParameter("@CreatedBy", userKey)
				d.AddParameter("@DateUpdated", Now.ToShortDateString)
				d.AddParameter("@UpdatedBy", userKey)

				d.AddIdentity("@oIdentity")

				d.AddParameter("@Entity", u.OverrideBlank(parms("entity")))
				d.AddParameter("@EntityKey", u.OverrideBlank(parms("entityKey"), companyKey))

				d.ExecNonQuery("sptNoteInsert")

				' The output identity can only be read after ExecNonQuery, and it replaces 0 so
				' the client receives the new key.
				NoteKey = d.GetIdentity("@oIdentity")

			Else
				'update
				d.RemoveParameters()
				d.AddParameter("@NoteKey", NoteKey, 0)
				d.AddParameter("@NoteGroupKey", DBNull.Value)
				d.AddParameter("@Subject", u.OverrideBlank(n("Subject")))
				d.AddParameter("@NoteField", SqlDbType.Text, NoteField)
				d.AddParameter("@InactiveDate", u.DBValue(n("InactiveDate")))

				d.AddParameter("@DateUpdated", Now.ToShortDateString)
				d.AddParameter("@UpdatedBy", userKey)

				d.AddParameter("@Entity", u.OverrideBlank(parms("entity")))
				d.AddParameter("@EntityKey", u.OverrideBlank(parms("entityKey"), companyKey))

				d.ExecNonQuery("sptNoteUpdate")

			End If

			' Returns the key that was used, new or existing, together with the note object
			' exactly as it was sent.
			response("noteKey") = NoteKey
			response("note") = n

			setEndTime()
			Return response
		End Function

		Public Function updateNoteOrder(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			If Not checkAccess("", 0, "notes_view") Then Return setResponseAccessDenied()

			' A blank entity defaults to "Company" here and in the @Entity parameter, so
			' reordering without an entity always needs notes_edit unless the user holds that
			' right.
			If (u.OverrideBlank(parms("entity"), "Company") = "Company" OrElse isCompanyNote(parms("dragKey"))) And _
				Not hasRight("notes_edit") Then
				Return setResponseAccessDenied()

			End If

			d.RemoveParameters()
			d.AddParameter("@Entity", u.OverrideBlank(parms("entity"), "Company"))
			d.AddParameter("@EntityKey", parms("entityKey"))
			d.AddParameter("@InsertedNoteKey", parms("dragKey"))
			d.AddParameter("@InsertedNoteOrder", parms("displayOrder"))
			' The procedure's result, the reordered list, is returned to the client as "list".
			addTable(d.ExecuteDataTable("sptNoteUpdateOrder"), "list")
			Return setResponse()
		End Function

		Public Function deleteNote(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			If Not checkAccess("", 0, "notes_view") Then Return setResponseAccessDenied()

			' The same edit rule applies as in saveNotes, checked against the noteKey that is
			' about to be deleted.
			If (parms("entity") = "Company" OrElse isCompanyNote(parms("noteKey"))) And _
				Not hasRight("notes_edit") Then
				Return setResponseAccessDenied()

			End If

			d.RemoveParameters()
			' Only the key is sent, so the delete does not depend on the entity in the request.
			d.AddParameter("@NoteKey", parms("noteKey"))
			d.ExecNonQuery("sptNoteDelete")
			Return setResponse()

		End Function

	End Class

End Namespace
