' Serves a billing schedule endpoint. GET reads one schedule by an encrypted key. DELETE removes
' one when the AllowAPIDeletes setting permits it. POST and PUT both import a batch of schedules.
' Keys arrive encrypted in the query string and are turned back into Long values with Decrypt.
' They are then passed to the Projects BillingSchedule module through a RemoteObjectRequest tied
' to the caller's company and user. Batch writes go through an EDI importer one row at a time, and
' each row adds its own success or error entry, so one call can report both.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    Public Class BillingSchedule
        Inherits APIBase

        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()
            ' The setting is converted with False as the fallback, so a missing or unreadable
            ' value blocks deletes.
            Dim allowDeletes = gu.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not allowDeletes Then
                Me.responseInvalid()
                Exit Sub
            End If

            Dim billingScheduleKey As Long = 0
            Dim b As New Modules.Projects.BillingSchedule
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim key As String
            Dim return_data As New ASObject
            Try
                ' A query string with no keys, or a billingScheduleKey that is missing or empty,
                ' records error -504 and deletes nothing.
                If request.QueryString.HasKeys Then
                    If request.QueryString("billingScheduleKey") IsNot Nothing Then
                        If request.QueryString("billingScheduleKey").Length > 0 Then
                            key = request.QueryString("billingScheduleKey")
                            billingScheduleKey = Decrypt(key)
                            ro.clearParams()
                            ro.addParam("BillingScheduleKey", billingScheduleKey)
                            Dim dictBilling As ASObject = b.deleteBillingSchedule(ro)
                            return_data.Add("message", "Billing Schedule Deleted.")
                            appendSuccess(return_data)
                        Else
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch ex As Exception
                ' Failures from Decrypt or from the delete call end here as a generic 500 carrying
                ' the exception text.
                appendError("Unknown error: " & ex.Message, "", 500)
            Finally

            End Try
        End Sub

        Public Overrides Sub getHandler()
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim billingScheduleKey As Long = 0
            Dim b As New Modules.Projects.BillingSchedule
            Dim billingScheduleTable As New DataTable
            Dim key As String
            Try
                ' Unlike delete, a request with no query keys or without billingScheduleKey
                ' records no error; the table stays empty and an empty item list is returned.
                If request.QueryString.HasKeys Then
                    If request.QueryString("billingScheduleKey") IsNot Nothing Then
                        If request.QueryString("billingScheduleKey").Length > 0 Then
                            key = request.QueryString("billingScheduleKey")
                            billingScheduleKey = Decrypt(key)
                            ro.clearParams()
                            ro.addParam("BillingScheduleKey", billingScheduleKey)
                            Dim dictBilling As ASObject = b.getBillingScheduleByKey(ro)
                            ' The module's result nests the rows under "data", then "table".
                            billingScheduleTable = dictBilling("data")("table")
                        Else
                            errors.Add("-504")
                        End If
                    End If
                Else

                End If
                ' With isZap=1 the row list is wrapped in one more array, so two rows give
                ' [[row1,row2]] instead of [row1,row2].
                If u.OverrideBlank(request.QueryString("isZap"), 0L) = 1 Then
                    Dim jsonArray As New ArrayList
                    jsonArray.Add(getArrayListFromDataTable(billingScheduleTable))
                    data.Add("billingScheduleItems", jsonArray)
                Else
                    data.Add("billingScheduleItems", getArrayListFromDataTable(billingScheduleTable))
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500)
            Finally

            End Try
        End Sub

        Public Overrides Sub postHandler()
            ' POST reuses the PUT path, so the two verbs behave identically.
            Me.putHandler()
        End Sub
        Public Overrides Sub putHandler()
            Dim ed As New Framework.EDI(Framework.EDI.ImportType.BillingSchedules, companyKey, userKey)
            Dim response As New ASObject
            Dim responseData As New ASObject
            Dim responseDataTmp As New ASObject
            ' A batch of more than 100 entries is refused with -500 and status 429, and an empty
            ' array gets -501 and 400; no row is processed in either case.
            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors(-500, "billingSchedules"))
                appendError(response)
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors(-501, "billingSchedules"))
                appendError(response)
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                For Each billingRequest In parms("array")
                    ' Fresh objects on each pass keep one row's fields and result from leaking
                    ' into the next row.
                    response = New ASObject
                    responseDataTmp = New ASObject
                    responseData = New ASObject

                    addBillingScheduleFields(responseData, billingRequest)

                    responseDataTmp = ed.ProcessData(responseData)

                    If responseDataTmp.ContainsKey("BillingScheduleKey") Then
                        ' When the importer reports a key, it is sent back encrypted, in the same
                        ' form clients pass to GET and DELETE.
                        response.Add("billingScheduleKey", Encrypt(responseDataTmp("BillingScheduleKey")))
                    End If

                    If responseDataTmp.ContainsKey("errors") Then
                        Dim error_response As New ASObject
                        If u.OverrideBlank(billingRequest("gridKey")).Length > 0 Then
                            ' Me.gridKey keeps the last non-blank gridKey seen, because it is
                            ' never reset between rows.
                            Me.gridKey = billingRequest("gridKey")
                        End If
                        error_response.Add("error", responseErrors(responseDataTmp, "billingSchedules", APIBase.StatusCodes.BAD_REQUEST))
                        appendError(error_response)
                    Else

                        ' A success entry echoes the caller's own row, and the encrypted key added
                        ' above travels in the same entry.
                        response.Add("data", billingRequest)

                        appendSuccess(response)

                    End If

                Next

            End If


        End Sub
        Private Sub addBillingScheduleFields(ByRef dest As ASObject, ByRef src As ASObject)

            ' isImport is copied first so the importer receives it with every row.
            dest("isImport") = Me.isImport

            addField(dest, src, "BillingScheduleKey", "billingScheduleKey", True)
            ' ProjectKey is fed from both projectNumber and projectKey, in that order and with
            ' different final flags; reordering these two calls may change which source addField
            ' lets win.
            addField(dest, src, "ProjectKey", "projectNumber", False)
            addField(dest, src, "ProjectKey", "projectKey", True)
            addField(dest, src, "NextBillDate", "nextBillDate", False)
            addField(dest, src, "TaskAssignmentKey", "taskAssignmentKey", False)
            addField(dest, src, "Comments", "comments", False)
            addField(dest, src, "BillingKey", "billingKey", False)
            addField(dest, src, "TaskKey", "taskID", False)
            addField(dest, src, "PercentBudget", "percentBudget", False)
            addField(dest, src, "InvoiceKey", "invoiceKey", False)
            addField(dest, src, "DollarAmount", "dollarAmount", False)
            addField(dest, src, "AdvanceBill", "advanceBill", False)
            addField(dest, src, "ManualAssignBy", "manualAssignBy", False)
            addField(dest, src, "CampaignKey", "campaignID", False)

        End Sub
    End Class
End Namespace
