' Serves remote calls for a file import flow. getCustomFields lists custom field definitions as
' label/value objects. parseFile and importFile pass the uploaded file and the column mapping to
' FileImport, and uploadCCTransactions passes the file to credit card entry. Those three methods
' first call unpackImportParms, which fills the private fields from the pipe-delimited string
' written by Import_Upload, so the fields hold request values only after it has run. Each entry
' point calls initRequest first and returns the bare response when that fails.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DB
Imports GALTEVIO.Framework.Util
Imports com.TheSilentGroup.Fluorine

Namespace Services
Public Class Import_Process
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    Private fi As FileImport
    Private data As Array
    Private columnMap As Array
    ''' <summary>
    ''' This field and the ones below it are filled by unpackImportParms and read only after it runs
    ''' in the same call.
    ''' </summary>
    Private importMap As Array
    Private importParmsVal As String
    Private importParms As String()
    Private delimiter As String
    Private inclFieldNames As String
    Private importType As Int32
    Private fullPath As String
    Private parentChildMode As Boolean
    Private linkField As String
    Private headerFields As Array

    ''' <summary>
    ''' Reads cfEntities as entities separated by pipes, each one an entity name followed by
    ''' comma-separated key:value pairs that are copied onto every field of that entity. For
    ''' "Item,section:detail", a field named Colour becomes label and value "CF_Item_Colour" with
    ''' section "detail". Definitions whose DisplayType is 8 are skipped.
    ''' </summary>
    Public Function getCustomFields(ByVal request As ASObject) As ASObject
        Dim dr As DataRow
        Dim rowList As New ArrayList(300)
        Dim custFld As ASObject

        If Not initRequest(request, True, False) Then Return response

        Dim customFields As New Framework.CustomFields
        Dim entities As String = OverrideBlank(parms.Item("cfEntities"))
        Dim entityTokens As String() = entities.Split("|"c)
        For idx As Integer = 0 To entityTokens.Length - 1
            d.RemoveParameters(False)
            Dim tokens() = entityTokens(idx).Split(","c)
            dt = customFields.getFieldDefinitions(companyKey, tokens(0), -1)
            For Each dr In dt.Rows
                If dr("DisplayType") <> 8 Then
                    custFld = New ASObject
                    custFld.Add("label", "CF_" & tokens(0) & "_" & dr("FieldName"))
                    custFld.Add("value", "CF_" & tokens(0) & "_" & dr("FieldName"))
                    For ctr As Integer = 1 To tokens.Length - 1
                        ' A token without a colon adds nothing to the field object.
                        Dim sTokens = tokens(ctr).Split(":"c)
                        If sTokens.Length > 1 Then
                            custFld.Add(sTokens(0), sTokens(1))
                        End If
                    Next
                    ' Duplicates are detected by label across all entities, so the first entity
                    ' that yields a label keeps it.
                    If getFieldIndex(rowList.ToArray(), custFld) = -1 Then rowList.Add(custFld)
                End If
            Next
        Next

        response.Add("customFields", rowList)

        Return setResponse()

    End Function

    Public Function parseFile(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        Try

            unpackImportParms()

            fi = New FileImport
            fi.remoteObjectHandler = Me

            ' With parent/child mode on and a link field holding more than one pipe-separated
            ' part, two hidden map entries are appended, both labelled with the whole link field
            ' string: one for the detail section and one for the header section.
            If (parentChildMode And OverrideBlank(linkField).Split("|").Length > 1) Then
                Dim cf As ASObject
                Dim importArray As New ArrayList(importMap)

                cf = New ASObject
                cf.Item("label") = linkField
                cf.Item("value") = "_HIDDEN"
                cf.Item("section") = "detail"
                importArray.Add(cf)

                cf = New ASObject
                cf.Item("label") = linkField
                cf.Item("value") = "_HIDDEN"
                cf.Item("section") = "header"
                importArray.Add(cf)

                importMap = importArray.ToArray
            End If

            fi.importMap = importMap

            'Comma Delimiter = 1
            'Asterisk Delimiter = 2
            'Tabed Delimiter = 3
            'Pipe Delimiter = 4
            'Semicolon Delimiter = 5
            'Period Delimiter = 6
            'Percent Delimiter = 7
            'Dash Delimiter = 8
            'Custom Delimiter = 9

            fi.inclFieldNames = inclFieldNames
            ' Only comma, asterik and tab are recognised here; any other value falls back to comma
            ' (1).
            Select Case delimiter
                Case "comma"
                    fi.Delimiter = 1
                Case "asterik"
                    fi.Delimiter = 2
                Case "tab"
                    fi.Delimiter = 3
                Case Else
                    fi.Delimiter = 1
            End Select

            'String Qualifier Key n/a = 1
            'String Qualifier Key Double Quote = 2
            'String Qualifier Key Single Quote = 3
            'String Qualifier Key User Defined = 4

            fi.StringQualifier = 2
            fi.ImportFileName = fullPath
            fi.parentChildMode = parentChildMode
            fi.linkField = linkField
            fi.headerFields = headerFields

            fi.parseFile()

        Catch ex As Exception
            ' Any failure, including a session mismatch thrown by unpackImportParms, is reported
            ' with this one generic message, and the raw parameter string is still added to the
            ' response.
            appendError("A problem was encountered when parsing this file.", "row", "", "")
        End Try

        response.Add("importParms", importParmsVal)

        Return setResponse()

    End Function

    Public Function importFile(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        Dim import As FileImport = New FileImport
        Dim sess As DBSession = New DBSession()

        ' The session is loaded with the user key from initRequest, before unpackImportParms runs
        ' and outside the Try, so an error here is not turned into the generic import message.
        sess.Load("user", userKey, False)
        import.s = sess

        Try

            unpackImportParms()

            import.remoteObjectHandler = Me
            import.importMap = Me.importMap
            import.ImportCompanyKey = Me.companyKey
            import.ImportUserKey = userKey
            ' The column map, column count and data rows come straight from the request, not from
            ' an earlier parseFile call.
            import.importColumnMap = parms.Item("columnMap")
            import.importColumnCount = parms.Item("columnCount")
            import.importDataArray = parms.Item("data")
            import.importFile(importType)

        Catch ex As Exception
            appendError("A problem was encountered when importing the data", "row", "", "")
        End Try

        response.Add("importParms", importParmsVal)

        Return setResponse()

    End Function

    Public Function uploadCCTransactions(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        Try

            unpackImportParms()

            Dim ftier As New GALTEVIO.Modules.Purchasing.CreditCardEntry
            ftier.ImportCompanyKey = companyKey
            ' Unlike the other handlers, this one returns the exception text itself to the caller.
            addIdentity(ftier.ImportTransactionFile(fullPath, OverrideBlank(parms.Item("glAccountKey"))))

        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Expects importParms as companyKey|userKey|delimiter|inclFieldNames|importType|path, the
    ''' order Import_Upload writes it in. A string with fewer than six parts makes an index lookup
    ''' throw.
    ''' </summary>
    Private Sub unpackImportParms()

        importMap = parms.Item("importMap")

        importParmsVal = OverrideBlank(parms.Item("importParms"))
        importParms = importParmsVal.Split("|")

        ' Outside synchronous mode, the keys in the string must equal the session's keys; in
        ' synchronous mode, they replace them.
        If Not isSynchronous AndAlso (Convert.ToInt64(importParms(0)) <> companyKey OrElse Convert.ToInt64(importParms(1)) <> userKey) Then
            Throw New Exception("Import parameters do not match the current session.")
        End If
        companyKey = Convert.ToInt64(importParms(0))
        userKey = Convert.ToInt64(importParms(1))
        delimiter = importParms(2)
        inclFieldNames = importParms(3)
        ' A blank importType becomes -1 through the OverrideBlank fallback argument.
        importType = Convert.ToInt32(OverrideBlank(importParms(4), -1, ""))
        ' Import_Upload saves the file in report_files and hands back its path; only a file there is read.
        fullPath = IO.Path.Combine(HttpContext.Current.Server.MapPath("~/report_files"), IO.Path.GetFileName(importParms(5).Replace("\", "/")))

        parentChildMode = CBool(parms.Item("parentChild"))
        linkField = parms.Item("linkField")
        headerFields = parms.Item("headerFields")

    End Sub

    ''' <summary>
    ''' Searches linearly and returns the index of the first element whose attribute (label by
    ''' default) equals the field's. It returns -1 when nothing matches or the array is empty.
    ''' </summary>
    Private Function getFieldIndex(ByVal fieldArray As Array, ByVal field As ASObject, Optional ByVal attribute As String = "label") As Long

        Dim idx As Long = -1
        Dim cf As ASObject
        For ctr As Long = 0 To fieldArray.Length - 1
            cf = CType(fieldArray(ctr), ASObject)
            If cf.Item(attribute) = field.Item(attribute) Then
                idx = ctr
                Exit For
            End If
        Next
        Return idx

    End Function

End Class
End Namespace
