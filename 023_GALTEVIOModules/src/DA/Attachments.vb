' Remote handlers for attachment records, each taking an ASObject request and returning early with
' the current response when initRequest fails. Every handler reads its inputs from parms, then
' either runs a named stored procedure or calls the Functions deletion helpers with companyKey and
' userKey. Results are stored in data under fixed keys such as "attachments" and "deletedItems".
' Handlers end either with setResponse or with setEndTime followed by returning response.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace DA

	Public Class Attachments
		Inherits RemoteObjectHandler

		'' Gets Attachments for an Entity.
		Function getForEntity(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			d.RemoveParameters()

			d.AddParameter("@AssociatedEntity", parms("Entity"))
			d.AddParameter("@EntityKey", parms("EntityKey"))
			' The entity name and key from the request select the list, which is returned under
			' "attachments".
			data("attachments") = d.ExecuteDataTable("sptAttachmentGetEntityList")

			Return setResponse()

		End Function

		'' Deletes multiple Attachments.
		Function deleteAttachments(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			Dim toDelete As Array = parms("attachments")
			Dim dete As Long
			Dim ID As ASObject
			Dim func As New Functions
			Dim deletedItems As New ASObject

			' An empty array gives the range 0 To -1, so the loop is skipped and deletedItems
			' stays empty.
			For dete = 0 To toDelete.Length - 1
				ID = toDelete(dete)
				Dim AttachmentKey As Long = ID("AttachmentKey")
				' Only successful deletions are recorded, keyed by AttachmentKey with value 1; for
				' keys 5 and 7 where 7 fails, deletedItems holds only 5, and no error is added for
				' the failure.
				If func.DeleteAttachment(AttachmentKey, companyKey, userKey) Then
					deletedItems(AttachmentKey) = 1
				End If
			Next

			data("deletedItems") = deletedItems

			setEndTime()
			Return response

		End Function

		'' Deletes a single Attachment.
		Function deleteAttachment(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			Dim func As New Functions

			' A failed deletion adds an error and returns through setResponse, skipping the
			' setEndTime path used on success.
			If Not func.DeleteAttachment(parms("AttachmentKey"), companyKey, userKey) Then
				appendError("The attachment could not be deleted.")
				Return setResponse()
			End If

			setEndTime()
			Return response

		End Function

		'' Deletes a set of Attachments.
		Function deleteAttachmentsForEntity(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			Dim func As New Functions
			Dim Entity As String = parms("Entity")
			Dim EntityKey As Long = parms("EntityKey")

			func.DeleteAttachments(Entity, EntityKey, companyKey, userKey)

			setEndTime()
			Return response

		End Function

		'' Saves an Attachment record.
		Function saveAttachment(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			' The options are requested for this company with a second argument of 0; only
			' useSafeFileName is used, as the @SafeFileName value.
			Dim options As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, 0)

			d.RemoveParameters()

			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@AssociatedEntity", u.OverrideBlank(parms("AssociatedEntity")))
			d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey"), 0, ""))
			d.AddParameter("@AddedBy", userKey)
			d.AddParameter("@FileName", u.OverrideBlank(parms("FileName")))
			' Comments are always stored as a database null, whatever the request holds.
			d.AddParameter("@Comments", DBNull.Value)
			d.AddParameter("@Path", u.OverrideBlank(parms("Path")))
			d.AddParameter("@FileID", u.DBValue(u.OverrideBlank(parms("FileID"))))
			d.AddParameter("@Size", u.OverrideBlank(parms("FileSize"), 0, ""))
			d.AddParameter("@SafeFileName", options.useSafeFileName)

			d.ExecNonQuery("sptAttachmentInsertWebDav")

			Return setResponse()

		End Function

	End Class

End Namespace
