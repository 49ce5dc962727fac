' Handles attachment requests from remote clients. Every public method starts with initRequest and
' returns the current response unchanged when that fails. Inputs come from parms, and results are
' placed in data or response. Saving or deleting an attachment that belongs to a ProjectRequest
' also writes an event to that request's log. The filename and entity key for that event come from
' the attachment row returned by sptAttachmentGet.
Imports GALTEVIO.Framework.Utilities
Namespace WJAPP.Framework.CommonObjects
Public Class Attachments
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Public Function getForEntity(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        sp.RemoveParameters(False)
        sp.AddParameter("@AssociatedEntity", parms("Entity"))
        sp.AddParameter("@EntityKey", parms("EntityKey"))
        ' When ExcludeInlineImages is not supplied, 0 is passed.
        sp.AddParameter("@ExcludeInlineImages", U.OverrideBlank(parms("ExcludeInlineImages"), 0))

        data("attachments") = sp.ExecuteDataTable("sptAttachmentGetEntityList")

        Return setResponse()
    End Function

    Public Function deleteMultipleAttachmentsByKey(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' The keys parameter is a comma list, and each entry is converted to Integer as the loop
        ' reads it.
        Dim keys As Array = parms("keys").Split(",")

        Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        'we need to down call this to delete the appropriate attachment information rather than just a blanket delete
        For Each key As Integer In keys
            req.addParam("AttachmentKey", key)
            ' Each deletion goes through deleteAttachment, so project request logging still
            ' happens for each key. The loop stops at the first error. For example, with keys
            ' "5,6,7" where 6 fails, 5 stays deleted and 7 is never tried.
            response = Me.deleteAttachment(req)
            If U.responseErrorsExist(response) Then
                Me.appendError(U.getResponseErrorMessage(response))
                Return setResponse()
            End If
        Next

        ' On success, the response from the last deletion is returned.
        Return response
    End Function

    Public Function deleteAttachment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim attachmentKey As Long = U.OverrideBlank(parms("AttachmentKey"), 0)

        sp.RemoveParameters(False)
        sp.AddParameter("@AttachmentKey", attachmentKey)
        ' The row is read before deleting, because the entity, filename and key it holds are
        ' needed for the log entry afterwards.
        Dim attachmentRow As DataRow = sp.ExecuteDataRow("sptAttachmentGet")

        Dim blDeleted As Boolean = fx.DeleteAttachment(parms("AttachmentKey"), companyKey, userKey)
        If blDeleted Then
            ' Only deletions of project request attachments with a positive key are logged. Event
            ' type and the request's RequestID come from the request row.
            If U.OverrideBlank(attachmentRow("AssociatedEntity")) = "ProjectRequest" And attachmentKey > 0 Then
                Dim projectRequest As DataRow = fx.GetProjectRequestRow(U.OverrideBlank(attachmentRow("EntityKey")))
                fx.LogEvent(companyKey, userKey, "Project Request", U.OverrideBlank(attachmentRow("EntityKey"), 0), "File Deleted", 0, "Attachment '" & U.OverrideBlank(attachmentRow("FileName")) & "' was deleted.", projectRequest("RequestID"))
            End If

        Else
            ' When the delete fails, the error is reported and no log entry is written.
            Me.appendError("The attachment could not be deleted.")
            Return setResponse()
        End If
        setEndTime()
        Return response
    End Function

    Public Function saveAttachment(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        ' The company's WebDAV options supply the safe-file-name flag stored with the attachment.
        Dim sObj As GALTEVIO.Framework.WebDAVServerOptions = fx.GetWebDAVServerOptions(companyKey)

        sp.RemoveParameters(False)
        sp.AddParameter("@CompanyKey", companyKey)
        sp.AddParameter("@AssociatedEntity", U.OverrideBlank(parms("AssociatedEntity")))
        sp.AddParameter("@EntityKey", U.OverrideBlank(parms("EntityKey"), 0))
        sp.AddParameter("@AddedBy", userKey)
        sp.AddParameter("@FileName", U.OverrideBlank(parms("FileName")))
        sp.AddParameter("@Comments", DBNull.Value)
        sp.AddParameter("@Path", U.OverrideBlank(parms("Path")))
        sp.AddParameter("@FileID", U.DBValue(U.OverrideBlank(parms("FileID"))))
        sp.AddParameter("@Size", U.OverrideBlank(parms("FileSize"), 0))
        sp.AddParameter("@SafeFileName", sObj.useSafeFileName)
        sp.ExecNonQuery("sptAttachmentInsertWebDav")
        ' The return value of the insert procedure is used as the new attachment key, and it is
        ' handed back in data.
        Dim returnKey As Long = sp.ReturnValue

        data.Add("AttachmentKey", returnKey)
        data.Add("CompanyKey", companyKey)

        'add log entry for project request
        sp.RemoveParameters(False)
        sp.AddParameter("@AttachmentKey", returnKey)
        ' The saved row is read back so the log decision uses the stored AssociatedEntity and
        ' EntityKey.
        Dim attachmentRow As DataRow = sp.ExecuteDataRow("sptAttachmentGet")

        If U.OverrideBlank(attachmentRow("AssociatedEntity")) = "ProjectRequest" Then
            Dim projectRequest As DataRow = fx.GetProjectRequestRow(U.OverrideBlank(attachmentRow("EntityKey")))
            fx.LogEvent(companyKey, userKey, "Project Request", U.OverrideBlank(attachmentRow("EntityKey"), 0), "File Uploaded", 0, "Attachment '" & U.OverrideBlank(attachmentRow("FileName")) & "' was added.", projectRequest("RequestID"))
        End If

        Return setResponse()
    End Function

End Class
End Namespace
