' Exposes service rate sheets through the API's delete, get, post and put handlers. Reads load a
' sheet by its decrypted key and reshape the header and line tables into a response object. Writes
' take a batch of one to 100 items; each item is mapped by addRateSheetFields into field names for
' the ServiceRateSheets import and passed to ProcessData one at a time. Each item gets its own
' success or error entry. Keys are decrypted when they come in and encrypted before they go out.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO.Modules.Admin
Imports MELVOTRO.Framework

Namespace WJAPP.API
    Public Class ServiceRateSheets
        Inherits APIBase

        Public Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' ?serviceRateSheetKey=x
        ''' </summary>
        Public Overrides Sub deleteHandler()
            ' Deletes are refused outright unless the AllowAPIDeletes app setting is enabled,
            ' before any request data is read.
            Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"))
            If Not allowDeletes Then
                responseInvalid()
                Return
            End If

            Dim rateSheetObject As New Billing.ServiceRateSheet
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim result As New ASObject
            Dim ts As New ASObject
            Try
                If request.QueryString.HasKeys Then
                    ' The key must be present and non-empty; otherwise error code -504 is recorded
                    ' and nothing is deleted.
                    If Not request.QueryString.Item("serviceRateSheetKey") Is Nothing AndAlso request.QueryString.Item("serviceRateSheetKey").Length > 0 Then
                        Dim dm As New GALTEVIO.Framework.DataManager
                        Dim deletes As New ArrayList
                        Dim d As New ASObject
                        ' The decrypted sheet key is wrapped as the only deleted item in a
                        ' DataManager. It is then sent as the "lines" parameter to
                        ' updateServiceRateSheetDetails, so the delete runs through the details
                        ' update path.
                        d.Item("ActivityTypeKey") = Decrypt(request.QueryString.Item("serviceRateSheetKey"))
                        deletes.Add(d)
                        dm.deletedItems = deletes.ToArray
                        ro.clearParams()
                        ro.addParam("lines", dm.toASObject)
                        rateSheetObject.updateServiceRateSheetDetails(ro)

                        result.Add("message", "Service Rate Sheet Deleted.")
                        appendSuccess(result)
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch ex As Exception
                ' Any exception, including a failed decrypt, becomes an "Unknown error" entry
                ' carrying the exception message.
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' ?serviceRateSheetKey=x
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim rateSheetKey As Long = 0
            Dim rateSheetObject As New Billing.ServiceRateSheet
            Dim result As New ASObject
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim ds As New ASObject
            Dim p() As String = u.OverrideBlank(path).Split("/")
            Try
                If request.QueryString.HasKeys Then
                    ' With no serviceRateSheetKey, the handler adds nothing to the response.
                    If u.OverrideBlank(request.QueryString.Item("serviceRateSheetKey")).Length > 0 Then
                        rateSheetKey = Decrypt(request.QueryString.Item("serviceRateSheetKey"))

                        ro.clearParams()
                        ro.addParam("TimeRateSheetKey", rateSheetKey)
                        ds = rateSheetObject.loadServiceRateSheetDetails(ro)
                        ' When access is denied, the loaded data is discarded and replaced by
                        ' error -905. The method returns before anything is added to data.
                        If rateSheetObject.accessDenied Then
                            ds.Clear()
                            ds.Add("error", responseErrors(-905, "serviceRateSheet"))
                            appendError(ds)
                            Return
                        End If
                        ' Only the "data" part of the loaded result is passed on;
                        ' generateServiceRateSheetResponse expects its "header" and "lines"
                        ' tables.
                        data.Add("serviceRateSheet", generateServiceRateSheetResponse(ds.Item("data")))
                    End If
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            End Try
        End Sub

        Public Overrides Sub postHandler()
            Dim ed As New CommonObjects.EDI(CommonObjects.EDI.ImportType.ServiceRateSheets, companyKey, userKey)
            Dim fields As New ASObject
            Dim result As New ASObject
            Dim ret As New ASObject
            Dim key As Long = 0
            ' Batches over 100 items are rejected as a whole with -900 and TOO_MANY_REQUESTS,
            ' before any item is processed.
            If parms.Item("array").Length > 100 Then
                ret.Clear()
                ret.Add("error", responseErrors(-900, "adminServiceRateSheet"))
                appendError(ret)

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Return
            End If

            ' An empty batch is rejected with -901 and BAD_REQUEST.
            If parms.Item("array").Length = 0 Then
                ret.Clear()
                ret.Add("error", responseErrors(-901, "adminServiceRateSheet"))
                appendError(ret)

                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End If

            For Each i As ASObject In parms.Item("array")
                ' The working objects are shared across iterations, so they are cleared here to
                ' keep one item's fields and results out of the next.
                ret.Clear()
                result.Clear()
                fields.Clear()
                key = 0

                addRateSheetFields(fields, i)

                ed.parentChildMode = True
                result = ed.ProcessData(fields)

                ' A blank or missing key becomes 0. An encrypted key is returned only when it is
                ' positive, so a failed item may still report a key if one was produced.
                key = u.OverrideBlank(result("serviceRateSheetKey"), 0, "")
                If key > 0 Then
                    ret.Add("serviceRateSheetKey", Encrypt(key))
                End If

                If result.ContainsKey("errors") Then
                    ' When errors are present, the error replaces the data echo. Otherwise the
                    ' original input item is returned as "data".
                    ret.Add("error", responseErrors(result, "adminServiceRateSheet", StatusCodes.BAD_REQUEST))
                Else
                    ret.Add("data", i)
                End If
                If result.ContainsKey("errors") Then
                    If u.OverrideBlank(i.Item("gridKey")).Length > 0 Then
                        ' A failed item's gridKey, when it has one, is kept in gridKey so the
                        ' error can be matched to the caller's grid row.
                        gridKey = i.Item("gridKey")
                    End If
                    appendError(ret)
                Else
                    appendSuccess(ret)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Follows the same steps as postHandler, including the batch limits and per-item
        ''' reporting. The only difference is the extra True argument passed to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim ed As New CommonObjects.EDI(CommonObjects.EDI.ImportType.ServiceRateSheets, companyKey, userKey)
            Dim fields As New ASObject
            Dim result As New ASObject
            Dim ret As New ASObject
            Dim key As Long = 0
            If parms.Item("array").Length > 100 Then
                ret.Clear()
                ret.Add("error", responseErrors(-900, "adminServiceRateSheet"))
                appendError(ret)

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Return
            End If

            If parms.Item("array").Length = 0 Then
                ret.Clear()
                ret.Add("error", responseErrors(-901, "adminServiceRateSheet"))
                appendError(ret)

                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End If

            For Each i As ASObject In parms.Item("array")
                ret.Clear()
                result.Clear()
                fields.Clear()
                key = 0

                addRateSheetFields(fields, i)

                ed.parentChildMode = True
                result = ed.ProcessData(fields, True)

                key = u.OverrideBlank(result("serviceRateSheetKey"), 0, "")
                If key > 0 Then
                    ret.Add("serviceRateSheetKey", Encrypt(key))
                End If

                If result.ContainsKey("errors") Then
                    ret.Add("error", responseErrors(result, "adminServiceRateSheet", StatusCodes.BAD_REQUEST))
                Else
                    ret.Add("data", i)
                End If
                If result.ContainsKey("errors") Then
                    If u.OverrideBlank(i.Item("gridKey")).Length > 0 Then
                        gridKey = i.Item("gridKey")
                    End If
                    appendError(ret)
                Else
                    appendSuccess(ret)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Builds the response from the "header" table. The encrypted TimeRateSheetKey becomes
        ''' serviceRateSheetKey, and the whole "lines" table is attached as an array under "lines".
        ''' </summary>
        Private Function generateServiceRateSheetResponse(data As ASObject) As ASObject
            Dim result As New ASObject
            Dim dl As New ArrayList
            Dim d As New ASObject
            Dim dt As DataTable = data.Item("header")
            For Each r As DataRow In dt.Rows
                ' The internal TimeRateSheetKey is encrypted before it leaves the API, matching
                ' the Decrypt call in the get and delete handlers.
                result.Add("serviceRateSheetKey", Encrypt(r("TimeRateSheetKey")))
                result.Add("rateSheetName", u.OverrideBlank(r("RateSheetName")))
                result.Add("active", u.OverrideBlank(r("Active")))
                result.Add("lastModified", u.OverrideBlank(r("LastModified")))

                Dim lines As DataTable = data.Item("lines")
                result.Add("lines", getArrayListFromDataTable(lines))
            Next

            Return result
        End Function

        Private Sub addRateSheetFields(ByRef dest As ASObject, ByRef src As ASObject)
            ' The isImport flag is copied onto every field set, so ProcessData always receives it.
            dest.Item("isImport") = isImport

            Dim details As New ArrayList
            Dim row As New ASObject

            ' Each addField call maps a camelCase request property onto the field name used by the
            ' import.
            addField(dest, src, "RateSheetName", "rateSheetName")
            addField(dest, src, "Active", "active")

            ' Details are optional. Without a "details" property, no "details" entry is written to
            ' dest.
            If src.ContainsKey("details") Then
                Dim rowKey As Integer = 0
                For Each d As ASObject In src.Item("details")
                    ' The parent's importMap is copied onto each detail before mapping, so every
                    ' detail row carries the same map.
                    If src.ContainsKey("importMap") Then
                        d.Item("importMap") = src.Item("importMap")
                    End If

                    row = New ASObject
                    ' rowKey is decremented before use and passed with the detail key, so each row
                    ' gets a distinct negative value. For three details, the rows get -1, -2 and
                    ' -3 in order.
                    rowKey -= 1
                    addField(row, d, "TimeRateSheetDetailKey", "timeRateSheetDetailKey", False, rowKey)
                    addField(row, d, "ChildGridKey", "childGridKey")
                    ' The incoming serviceCode property is written to the ServiceKey field.
                    addField(row, d, "ServiceKey", "serviceCode")
                    addField(row, d, "Rate1", "rate1")
                    addField(row, d, "Rate2", "rate2")
                    addField(row, d, "Rate3", "rate3")
                    addField(row, d, "Rate4", "rate4")
                    addField(row, d, "Rate5", "rate5")
                    addField(row, d, "Description", "description")
                    addField(row, d, "InvoiceLabel", "invoiceLabel")
                    addField(row, d, "HourlyCost", "hourlyCost")
                    details.Add(row)
                Next
                ' The rows are added as an array only after the loop finishes, so dest gets a
                ' single "details" entry holding all rows.
                dest.Add("details", details.ToArray)
            End If
        End Sub

    End Class
End Namespace
