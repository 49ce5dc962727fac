' Serves the media revision reason setup screen: one remote call lists the company's reasons, and
' another saves a batch of added, edited and deleted rows through updateDM. Both calls run
' initRequest first and then an "adminsetup_media" access or right check before any database work.
' The row callbacks clear the shared db parameters before each stored procedure and report
' failures against the row with appendError.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager
Imports GALTEVIO.Framework.Validation
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Public Class MediaX
    Inherits RemoteObjectHandler

#Region "Revision Reasons"
    Public Function loadRevisionReasons(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
        ElseIf Not checkAccess("", 0, "adminsetup_media", True) Then
            Return setResponseAccessDenied()
        Else
            packageSetup(data, , "adminsetup_media", , "revisionReasons", )

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            ' @Active is sent as a database null rather than a flag; the delete check sends the
            ' same value, so it searches the same list this call returns.
            db.AddParameter("@Active", DBNull.Value)

            Dim list As DataTable = db.ExecuteDataTable("sptMediaRevisionReasonGetList")
            addTable(list, "list")
            Return setResponse()
        End If
        Return response
    End Function

    Public Function updateRevisionReason(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
        ElseIf Not hasRight("adminsetup_media", True) Then
            Return setResponseAccessDenied()
        Else
            ' The same save routine handles new and changed rows, keyed on MediaRevisionReasonKey,
            ' and the delete lambda handles removed ones; updateDM's result is returned as
            ' "keyMap".
            response("keyMap") = updateDM(parms("lines"), "lines", "MediaRevisionReasonKey", New UpdateMethodCall(AddressOf updateRevisionReasonLine), New UpdateMethodCall(AddressOf updateRevisionReasonLine), New DeleteMethodCall(Function(a) deleteRevisionReasonLine(a)))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns the saved key, or -1 when an exception is caught; unlike the market save, it stores
    ''' the key only in data, not in response.
    ''' </summary>
    Private Function updateRevisionReasonLine(ByVal dataItem As ASObject) As Long
        Try
            db.RemoveParameters()

            db.AddParameter("@MediaRevisionReasonKey", OverrideBlank(dataItem("MediaRevisionReasonKey"), 0))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ReasonID", DBValue(dataItem("ReasonID")))
            db.AddParameter("@Description", DBValue(dataItem("Description")))
            db.AddParameter("@Active", OverrideBlank(dataItem("Active"), 0))
            db.ExecNonQuery("sptMediaRevisionReasonUpdate")

            ' Example: a return of -1 appends the duplicate message, yet -1 is still stored in
            ' data and returned.
            Dim key As Long = db.ReturnValue

            Select Case db.ReturnValue
                Case -1
                    appendError("A duplicate Media Revision Reason is preventing this record from being saved.", "row")
                Case Else
            End Select

            MyBase.data("MediaRevisionReasonKey") = key
            Return key
        Catch ex As Exception
            ' The exception message is kept as a row error so that the rest of the batch
            ' continues.
            appendError(ex.Message, "row")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes a reason only after confirming that its key is in the current company's list.
    ''' </summary>
    Private Function deleteRevisionReasonLine(ByVal dataItem As ASObject) As Long
        Dim MediaRevisionReasonKey As Long = OverrideBlank(dataItem("MediaRevisionReasonKey"))
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Active", DBNull.Value)
        ' Reuses the list procedure with the company key to check ownership before anything is
        ' removed.
        Dim companyReasons As DataTable = db.ExecuteDataTable("sptMediaRevisionReasonGetList")
        ' Example: a key of 7 builds the filter "MediaRevisionReasonKey = 7"; no match means the
        ' reason is not the company's.
        If companyReasons.Select("MediaRevisionReasonKey = " & MediaRevisionReasonKey.ToString).Length = 0 Then
            appendError("The Media Revision Reason could not be found.", "row")
            Return False
        End If
        db.RemoveParameters()
        db.AddParameter("@MediaRevisionReasonKey", MediaRevisionReasonKey)
        db.ExecNonQuery("sptMediaRevisionReasonDelete")
        ' Any negative return from the delete procedure is reported against this row, tagged
        ' "adminRevisionReason".
        If db.ReturnValue < 0 Then
            appendError((db.ReturnValue - 1).ToString, "row", MediaRevisionReasonKey, "adminRevisionReason")
            Return False
        End If
        Return True
    End Function
#End Region

End Class
End Namespace
