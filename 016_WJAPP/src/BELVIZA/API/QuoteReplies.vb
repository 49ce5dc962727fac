' Serves a read-only API endpoint that returns one quote reply as a nested record, addressed by an
' encrypted key taken from the query string. QuoteReplies decodes that key and checks the caller's
' quote_edit right. It then passes the numeric key to QuoteReplyService.Load, and the status
' returned chooses a 404, a 403, or storing the record under "quoteReply" in the response data.
' Load reads a header row and a lines table from a stored procedure and checks access against the
' parent quote. buildRecord then assembles the quote, an optional project, the vendor, lines,
' totals, custom fields and attachments, and re-encrypts the reply, quote and project keys. POST,
' PUT and DELETE are all handed to responseInvalid.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.Utility

Namespace WJAPP.API
Public Class QuoteReplies
    Inherits APIBase

    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub getHandler()
        ' Appending "" turns a missing parameter into an empty string, so Trim cannot fail and the
        ' empty value is rejected by the resolver.
        Dim opaqueQuoteReplyKey As String = (request.QueryString("quoteReplyKey") & "").Trim()

        Dim quoteReplyKey As Long
        ' The key is validated before any rights lookup, so a malformed key always gets 400 rather
        ' than 401.
        If Not tryResolveOpaqueQuoteReplyKey(opaqueQuoteReplyKey, quoteReplyKey) Then
            appendError("A valid encrypted quoteReplyKey is required.", "", 0, APIBase.StatusCodes.BAD_REQUEST)
            setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        Try
            Dim r As New Rights(userKey, companyKey, True)
            
            ' This is only a coarse right check. Load still checks access to the specific parent
            ' quote afterwards.
            If Not r.hasRight("quote_edit", True) Then 
                appendError("Access denied.", "", 0, APIBase.StatusCodes.UNAUTHORIZED)
                setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
                Exit Sub
            End If

            Dim loadResult As QuoteReplyLoadResult = New QuoteReplyService(companyKey, userKey).Load(quoteReplyKey)

            ' Only Allowed fills the response data. NotFound and AccessDenied map to distinct 404
            ' and 403 responses.
            Select Case loadResult.Status
                Case QuoteReplyLoadStatus.NotFound
                    appendError("Quote Reply not found.", "", 0, APIBase.StatusCodes.NOT_FOUND)
                    setupResponse(context, APIBase.StatusCodes.NOT_FOUND, 0, "application/json")
                Case QuoteReplyLoadStatus.AccessDenied
                    appendError("Access denied.", "", 0, APIBase.StatusCodes.FORBIDDEN)
                    setupResponse(context, APIBase.StatusCodes.FORBIDDEN, 0, "application/json")
                Case QuoteReplyLoadStatus.Allowed
                    DirectCast(data, Hashtable)("quoteReply") = loadResult.Record
            End Select
        Catch ex As Exception
            ' The full exception goes to the log with the company key, while the client sees only
            ' a generic message. This also covers the attachment authorization failure thrown in
            ' buildRecord.
            u.logError("Quote Reply API failed for company " & companyKey & ": " & ex.ToString())
            appendError("Unable to load Quote Reply.", "", 0, APIBase.StatusCodes.INTERNAL_SERVER_ERROR)
            setupResponse(context, APIBase.StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the value is non-empty, is not a plain integer, and decrypts to a
    ''' positive Long. On True, quoteReplyKey holds that Long.
    ''' </summary>
    Private Function tryResolveOpaqueQuoteReplyKey(ByVal value As String, ByRef quoteReplyKey As Long) As Boolean
        quoteReplyKey = 0
        If value.Length = 0 Then Return False

        ' Existing API callers send surrogate keys as integers. They must fail
        ' closed instead of being interpreted as encrypted opaque identifiers.
        If Long.TryParse(value, Nothing) Then Return False

        Try
            ' TryParse writes the out value before the positivity test. A decrypted "-5" therefore
            ' returns False with quoteReplyKey left at -5. Callers must ignore the key when the
            ' result is False.
            Return Long.TryParse(Decrypt(value), quoteReplyKey) AndAlso quoteReplyKey > 0
        Catch
            ' Decrypt can throw on malformed input. The key is reset so a failed decode never
            ' leaves a partial value.
            quoteReplyKey = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The endpoint is read-only, so every write verb is refused the same way.
    ''' </summary>
    Public Overrides Sub postHandler()
        responseInvalid()
    End Sub

    Public Overrides Sub putHandler()
        responseInvalid()
    End Sub

    Public Overrides Sub deleteHandler()
        responseInvalid()
    End Sub

End Class

''' <summary>
''' Loads a quote reply and enforces record-level access for one company and user. It returns a
''' status rather than throwing for not-found or denied cases.
''' </summary>
Public Class QuoteReplyService
    Private ReadOnly companyKey As Long
    Private ReadOnly userKey As Long
    ''' <summary>
    ''' One DAL instance is reused across calls, which is why Load clears its parameters first.
    ''' </summary>
    Private ReadOnly d As New DAL
    Private ReadOnly u As New Utilities
    ''' <summary>
    ''' Built once in the constructor and shared by the quote and project access checks.
    ''' </summary>
    Private ReadOnly rights As Rights

    Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)
        Me.companyKey = companyKey
        Me.userKey = userKey
        Me.rights = New Rights(userKey, companyKey, True)
    End Sub

    Public Function Load(ByVal quoteReplyKey As Long) As QuoteReplyLoadResult
        ' Non-positive keys are treated as not found without touching the database.
        If quoteReplyKey <= 0 Then Return New QuoteReplyLoadResult With {.Status = QuoteReplyLoadStatus.NotFound}

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@QuoteReplyKey", quoteReplyKey, 0, 0)

        Dim ds As DataSet = d.ExecuteDataset("spApiQuoteReplyGet")
        ' The procedure must return a header table and a lines table, and exactly one header row.
        ' Zero or several header rows both count as not found.
        If ds Is Nothing OrElse ds.Tables.Count < 2 OrElse ds.Tables(0).Rows.Count <> 1 Then
            Return New QuoteReplyLoadResult With {.Status = QuoteReplyLoadStatus.NotFound}
        End If

        Dim row As DataRow = ds.Tables(0).Rows(0)
        Dim quoteKey As Long = longValue(row("quoteKey"))
        ' Without a parent quote the inherited access check cannot run, so the reply is reported
        ' as missing.
        If quoteKey <= 0 Then
            Return New QuoteReplyLoadResult With {.Status = QuoteReplyLoadStatus.NotFound}
        End If

        ' Quote Reply access is inherited from its parent Quote. A direct record
        ' id is never treated as sufficient authorization.
        If Not rights.checkAccess(companyKey, "tQuote", quoteKey, "", True, False, False, "") Then
            ' A separate status lets getHandler answer 403 instead of hiding the record as a 404.
            Return New QuoteReplyLoadResult With {.Status = QuoteReplyLoadStatus.AccessDenied}
        End If

        Dim record As ASObject = buildRecord(row, ds.Tables(1), quoteReplyKey, quoteKey)
        Return New QuoteReplyLoadResult With {.Status = QuoteReplyLoadStatus.Allowed, .Record = record}
    End Function

    ''' <summary>
    ''' Flattens the header row and line rows into nested ASObjects. Internal keys are exposed only
    ''' in encrypted form, the same form getHandler expects back.
    ''' </summary>
    Private Function buildRecord(ByVal header As DataRow, ByVal lines As DataTable,
                                 ByVal quoteReplyKey As Long, ByVal quoteKey As Long) As ASObject
        Dim record As New ASObject
        record("quoteReplyKey") = APIBase.Encrypt(quoteReplyKey.ToString())
        record("quoteKey") = APIBase.Encrypt(quoteKey.ToString())

        Dim quote As New ASObject
        quote("number") = dbValue(header("quoteNumber"))
        quote("subject") = dbValue(header("subject"))
        quote("status") = dbValue(header("quoteStatus"))
        quote("statusLabel") = dbValue(header("quoteStatusLabel"))
        quote("quoteDate") = dbValue(header("quoteDate"))
        quote("dueDate") = dbValue(header("dueDate"))
        quote("description") = dbValue(header("description"))
        ' A database null stays Nothing rather than becoming False.
        quote("multipleQuantity") = booleanOrNull(header("multipleQuantity"))
        quote("approvedOption") = dbValue(header("approvedOption"))

        Dim projectKey As Long = longValue(header("projectKey"))
        ' The project is nested only when its key is positive and the user may access it.
        ' Otherwise it is silently omitted, not treated as an error.
        If projectKey > 0 AndAlso rights.checkAccess(companyKey, "tProject", projectKey, "", True, False, False, "") Then
            Dim project As New ASObject
            project("projectKey") = APIBase.Encrypt(projectKey.ToString())
            project("projectNumber") = dbValue(header("projectNumber"))
            project("projectName") = dbValue(header("projectName"))
            quote("project") = project
        End If

        Dim headerFields As ArrayList = loadCustomFields(longValue(header("headerCustomFieldKey")), "Quote_Header")
        ' An empty list means customFields is left out entirely rather than sent as empty.
        If headerFields.Count > 0 Then quote("customFields") = headerFields
        record("quote") = quote

        Dim vendor As New ASObject
        vendor("vendorID") = dbValue(header("vendorID"))
        vendor("vendorName") = dbValue(header("vendorName"))
        record("vendor") = vendor
        record("status") = dbValue(header("replyStatus"))
        record("statusLabel") = dbValue(header("replyStatusLabel"))
        record("selected") = booleanOrNull(header("selected"))
        record("specialComments") = dbValue(header("specialComments"))

        Dim records As New ArrayList
        For Each row As DataRow In lines.Rows
            Dim item As New ASObject
            item("lineNumber") = dbValue(row("lineNumber"))
            item("shortDescription") = dbValue(row("shortDescription"))
            item("longDescription") = dbValue(row("longDescription"))
            item("vendorComments") = dbValue(row("vendorComments"))
            item("quantityOptions") = QuoteReplyProjection.BuildQuantityOptions(header, row)
            ' Line custom fields are accepted for either entity name, and each line costs its own
            ' custom-field load.
            Dim lineFields As ArrayList = loadCustomFields(longValue(row("lineCustomFieldKey")),
                                                           "Quote_Detail", "PO_Detail")
            If lineFields.Count > 0 Then item("customFields") = lineFields
            records.Add(item)
        Next
        record("lines") = records

        record("quantityTotals") = QuoteReplyProjection.BuildQuantityTotals(header, lines)

        Dim attachmentService As New AttachmentMediaService(companyKey, userKey)
        ' Unlike the project, a failed attachment check throws. The whole record is then discarded
        ' and getHandler returns 500.
        If Not attachmentService.CanAccessAttachments("QuoteReply", quoteReplyKey) Then
            Throw New UnauthorizedAccessException("Quote Reply attachment authorization failed.")
        End If

        record("attachments") = QuoteReplyProjection.NormalizeAttachments(
            attachmentService.BuildAttachmentList(
                attachmentService.GetAttachments("QuoteReply", quoteReplyKey)
            )
        )

        Return record
    End Function

    ''' <summary>
    ''' A key of 0 or less, or any load failure, yields an empty list. Custom-field problems are
    ''' logged and never fail the request.
    ''' </summary>
    Private Function loadCustomFields(ByVal customFieldKey As Long,
                                      ByVal ParamArray expectedEntities() As String) As ArrayList
        If customFieldKey <= 0 Then Return New ArrayList

        Try
            Dim cfCollection As ASObject = New CFManager().loadCF(0, customFieldKey, False,
                                                                  CInt(userKey), "", False, 0)
            Return QuoteReplyProjection.BuildCustomFields(cfCollection, expectedEntities)
        Catch ex As Exception
            u.logError("Quote Reply custom fields omitted for company " & companyKey & ": " & ex.ToString())
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Null, DBNull and unparsable values become 0, which callers treat as absent. For example,
    ''' 12.5 converts to "12.5", which Long.TryParse rejects, so the result is 0.
    ''' </summary>
    Private Shared Function longValue(ByVal value As Object) As Long
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0
        Dim result As Long
        If Long.TryParse(Convert.ToString(value), result) Then Return result
        Return 0
    End Function

    ''' <summary>
    ''' Maps DBNull to Nothing so absent columns serialize as null.
    ''' </summary>
    Private Shared Function dbValue(ByVal value As Object) As Object
        Return If(value Is Nothing OrElse Convert.IsDBNull(value), Nothing, value)
    End Function

    Private Shared Function booleanOrNull(ByVal value As Object) As Object
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
        ' Numeric 0 and 1 convert to False and True. A non-boolean string such as "yes" throws,
        ' and that propagates up to getHandler.
        Return Convert.ToBoolean(value)
    End Function
End Class
End Namespace
