' Serves the HTTP verbs for project spec sheets by overriding the APIBase handlers. GET takes
' either an encrypted specSheetKey or a plain specID and resolves it to a key. It checks that the
' record exists, loads it through the Specs module and returns it with an encrypted copy of its
' key. POST and PUT take a batch of 1 to 100 items and map each item's fields into an EDI import
' record. Each record goes through the EDI processor, and each item gets its own success or error
' entry. DELETE runs only when the AllowAPIDeletes app setting reads as true.
Namespace WJAPP.API
    Public Class ProjectSpecSheets
        Inherits APIBase

        ''' <summary>
        ''' Keeps the route path in the inherited path field so the base class can use it.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()
            '  security check
            Dim allowAPIDeletes As Boolean = convertBoolean(GetAppSetting("AllowAPIDeletes"), False)
            If allowAPIDeletes = False Then
                responseInvalid()
            Else
                Dim objSpec As New WJAPP.Modules.Projects.Specs
                Dim objRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                Dim reply As New com.TheSilentGroup.Fluorine.ASObject
                Try
                    ' All three checks must pass. A query string without keys, without specID or
                    ' with an empty specID falls through to the -504 code below.
                    If request.QueryString.HasKeys Then
                        If request.QueryString("specID") IsNot Nothing Then
                            If request.QueryString("specID").Length > 0 Then
                                ' validSpecSheet turns the user-facing specID into the internal
                                ' key for this company. Any result at or below zero is answered
                                ' with 404 before deleteSpec is reached.
                                Dim SpecSheetKey As Integer = (ProjectFunctions.validSpecSheet(companyKey, request.QueryString("specID"), -1))
                                If SpecSheetKey <= 0 Then
                                    appendError("The project spec sheet was not found.", "", 0, WJAPP.API.APIBase.StatusCodes.NOT_FOUND)
                                    WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.NOT_FOUND, 0, "application/json")
                                    Return
                                End If
                                ' Clearing first means deleteSpec sees only the SpecSheetKey
                                ' parameter.
                                objRequest.clearParams()
                                objRequest.addParam("SpecSheetKey", SpecSheetKey)
                                objSpec.deleteSpec(objRequest)
                                reply.Add("message", "Project Spec Sheet Deleted.")
                                appendSuccess(reply)
                                Return
                            End If
                        End If
                    End If
                    ' Reached only when no usable specID was given, because the delete branch
                    ' returns on both its success path and its not-found path.
                    errors.Add("-504")
                Catch ex As Exception
                    ' An exception from the lookup or from deleteSpec becomes a 500 entry carrying
                    ' its message instead of propagating.
                    appendError("Unknown error: " & ex.Message, "", 500, Nothing)
                Finally

                End Try
            End If
        End Sub

        Public Overrides Sub getHandler()
            Dim reply As New com.TheSilentGroup.Fluorine.ASObject
            Dim objSpec As New WJAPP.Modules.Projects.Specs
            Dim specSheetKey As Long = 0
            Dim objRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim dr As DataRow
            Try
                ' A record can be named two ways. If both specSheetKey and specID are present,
                ' specSheetKey wins because it is tested first.
                Dim encSpecSheetKey As String = OverrideBlank(request.QueryString("specSheetKey"))
                Dim paramSpecID As String = OverrideBlank(request.QueryString("specID"))

                If encSpecSheetKey.Length > 0 Then
                    ' tryResolveLegacyAPIKey writes the decoded key into specSheetKey by
                    ' reference. A False return ends the request with 400 before any query runs.
                    If tryResolveLegacyAPIKey(encSpecSheetKey, specSheetKey) = False Then
                        appendError("specSheetKey is invalid.", "", 0, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST)
                        WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                        Return
                    End If
                    ' Parameters left on the shared db object from earlier calls are removed
                    ' first. Only the company and the key are supplied, with @ID passed as null.
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", companyKey, 0, 0)
                    db.AddParameter("@ID", DBNull.Value, 0, 0)
                    db.AddParameter("@SpecSheetKey", specSheetKey, 0, 0)
                    dr = db.ExecuteDataRow("sptSpecSheetValid")
                    ' When no row comes back, the key is set to 0 so it falls into the shared
                    ' not-found check below.
                    If db.Populated = False OrElse dr Is Nothing Then
                        specSheetKey = 0
                    End If
                ElseIf paramSpecID.Length > 0 Then
                    specSheetKey = (ProjectFunctions.validSpecSheet(companyKey, paramSpecID, -1))
                Else
                    appendError("specSheetKey or specID is required.", "", 0, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST)
                    WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                    Return
                End If
                ' Both lookup paths meet here. A decoded key with no row (now 0) and a specID that
                ' validSpecSheet could not resolve both give 404.
                If specSheetKey <= 0 Then
                    appendError("The project spec sheet was not found.", "", 0, WJAPP.API.APIBase.StatusCodes.NOT_FOUND)
                    WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.NOT_FOUND, 0, "application/json")
                    Return
                End If

                objRequest.clearParams()
                objRequest.addParam("specSheetKey", specSheetKey)
                ' The record arrives under data.spec in the reply. accessDenied on the module is
                ' checked before the reply is read.
                reply = objSpec.initEditSingle(objRequest)

                ' Permission failures go through appendAccessDenied rather than the not-found
                ' path, so the two cases stay distinct for callers.
                If objSpec.accessDenied Then
                    appendAccessDenied("specSheets")
                    Return
                End If

                ' TryCast yields Nothing when data.spec is not an ASObject, and an empty object is
                ' treated as missing too.
                Dim specSheet = TryCast(reply("data")("spec"), com.TheSilentGroup.Fluorine.ASObject)
                If specSheet Is Nothing OrElse specSheet.Count = 0 Then
                    appendError("The project spec sheet was not found.", "", 0, WJAPP.API.APIBase.StatusCodes.NOT_FOUND)
                    WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.NOT_FOUND, 0, "application/json")
                    Return
                End If

                ' Adds the encrypted key so a client can send it back as the specSheetKey query
                ' value, which the first branch above decodes.
                specSheet("EncryptedSpecSheetKey") = Encrypt(specSheetKey)
                ' ProjectKey may be absent from the record, in which case Nothing is passed.
                setProjectResponseKey(specSheet, If(specSheet.ContainsKey("ProjectKey"), specSheet("ProjectKey"), Nothing))
                data.Add("specSheet", specSheet)
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500, Nothing)
            End Try
        End Sub

        Public Overrides Sub postHandler()
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.ProjectSpecSheets, companyKey, userKey)
            Dim reply As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim response As New com.TheSilentGroup.Fluorine.ASObject
            Dim row As Integer

            ' The batch is capped before any item is touched. For example, 101 items get code -900
            ' with 429, and an empty array gets -901 with 400.
            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors("-900", "specSheets", Nothing))
                appendError(response)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Return
            ElseIf parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors("-901", "specSheets", Nothing))
                appendError(response)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If
            ' Each item gets fresh ASObjects so fields and results from one item don't carry into
            ' the next, and each adds its own success or error entry.
            For Each item In parms("array")
                response = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                reply = New com.TheSilentGroup.Fluorine.ASObject
                row = 0

                ' ItemKey is copied only when the item supplies a non-blank one.
                If OverrideBlank(item("itemKey")).Length > 0 Then
                    addField(reply, item, "ItemKey", "itemKey", True, Nothing)
                End If

                Dim fullSpecID As String = OverrideBlank(item("fullSpecID"), "")
                Dim specSheetPrefix As String = OverrideBlank(item("specSheetPrefix"), String.Empty)
                ' The field set is looked up from the full spec ID or the prefix. It selects which
                ' custom fields addSpecSheetFields maps.
                Dim fieldSetKey As Long = getFieldSetKeyForFullSpecOrFSID(companyKey, fullSpecID, specSheetPrefix, 0)

                addSpecSheetFields(reply, item, fieldSetKey)

                ' This call passes False, and putHandler passes True. That flag and putHandler's
                ' validSpecSheet step are what separate the two verbs.
                result = edi.ProcessData(reply, False)

                ' When a key comes back, it is returned encrypted, and fullSpecID is read again
                ' from the stored key rather than echoed from the input.
                If result.ContainsKey("specSheetKey") Then
                    response.Add("specSheetKey", Encrypt(result("specSheetKey")))
                    fullSpecID = getFSID(result("specSheetKey"))
                    response.Add("fullSpecID", fullSpecID)
                End If

                If result.ContainsKey("errors") Then
                    ' Sets the inherited gridKey from the item before responseErrors builds the
                    ' error entry.
                    If OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If
                    response.Add("error", responseErrors(result, "specSheets", WJAPP.API.APIBase.StatusCodes.BAD_REQUEST))
                    appendError(response)
                Else
                    ' The success entry echoes the submitted item along with any key and
                    ' fullSpecID added above.
                    response.Add("data", item)
                    appendSuccess(response)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Follows the same per-item flow as postHandler, with a validSpecSheet check before each
        ''' import and True passed to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.ProjectSpecSheets, companyKey, userKey)
            Dim reply As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim response As New com.TheSilentGroup.Fluorine.ASObject

            Dim row As Integer

            ' Same limits as postHandler: more than 100 items gets -900 with 429, and none gets
            ' -901 with 400.
            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors("-900", "specSheets", Nothing))
                appendError(response)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Return
            ElseIf parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors("-901", "specSheets", Nothing))
                appendError(response)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If
            For Each item In parms("array")
                response = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                reply = New com.TheSilentGroup.Fluorine.ASObject
                row = 0

                If OverrideBlank(item("itemKey")).Length > 0 Then
                    addField(reply, item, "ItemKey", "itemKey", True, Nothing)
                End If

                Dim fullSpecID As String = OverrideBlank(item("fullSpecID"), "")
                Dim specSheetPrefix As String = OverrideBlank(item("specSheetPrefix"), String.Empty)
                Dim fieldSetKey As Long = getFieldSetKeyForFullSpecOrFSID(companyKey, fullSpecID, specSheetPrefix, 0)

                addSpecSheetFields(reply, item, fieldSetKey)

                ' An item that fails validation is skipped, and the rest of the batch is still
                ' processed.
                If validSpecSheet(reply, item, response) = False Then
                    Continue For
                End If
                ' Only items that passed validSpecSheet reach this point.
                result = edi.ProcessData(reply, True)

                If result.ContainsKey("specSheetKey") Then
                    response.Add("specSheetKey", Encrypt(result("specSheetKey")))
                    fullSpecID = getFSID(result("specSheetKey"))
                    response.Add("fullSpecID", fullSpecID)
                End If

                If result.ContainsKey("errors") Then
                    If OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If
                    response.Add("error", responseErrors(result, "specSheets", WJAPP.API.APIBase.StatusCodes.BAD_REQUEST))
                    appendError(response)
                Else
                    response.Add("data", item)
                    appendSuccess(response)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Maps the request's camelCase keys onto import column names. For example, specID maps to
        ''' SpecSheetKey, projectID to ProjectKey and specSheetPrefix to FSID.
        ''' </summary>
        Private Sub addSpecSheetFields(ByVal specSheetData As com.TheSilentGroup.Fluorine.ASObject, ByVal item As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal fieldSetKey As Long = 0)
            ' The inherited isImport flag is stamped on every record sent to the EDI processor.
            specSheetData("isImport") = isImport

            addField(specSheetData, item, "SpecSheetKey", "specID", False, Nothing)
            addField(specSheetData, item, "ProjectKey", "projectID", False, Nothing)
            addField(specSheetData, item, "Subject", "subject", False, Nothing)
            addField(specSheetData, item, "Description", "description", False, Nothing)
            addField(specSheetData, item, "FSID", "specSheetPrefix", False, Nothing)
            addField(specSheetData, item, "FullSpecID", "fullSpecID", False, Nothing)

            ' Custom fields from the item are added for the Spec area under the CF_Spec_ prefix,
            ' and fieldSetKey chooses which set applies.
            addCustomFields("Spec", "CF_Spec_", specSheetData, item, "CF", "CustomFieldKey", fieldSetKey)

        End Sub

    End Class

End Namespace
