' Serves the media plan endpoint. DELETE and GET read a planID from the query string, turn it into
' a plan key with ag.ValidMediaPlan, and hand that key to the Modules.Media.Plan module. POST and
' PUT take a batch in parms("array"). Each plan in it is reshaped by addMediaPlanFields into a
' parent row with detail rows and run through Framework.EDI.ProcessData, with a separate success
' or error entry added per plan. PUT also returns the encrypted plan key and, for imports, swaps
' each detail's temporary key for its new key through setDetailKeysForUpdates. All handlers share
' inherited state: request, parms, data, errors, gridKey, companyKey and userKey.
Imports GALTEVIO
Imports MELVOTRO.ag

Namespace WJAPP.API
    Public Class MediaPlans
        Inherits APIBase
        Sub New(ByVal path As String)
            MyBase.New()
            Me.path = path
        End Sub
        Public Overrides Sub deleteHandler()
            Dim myModule As New Modules.Media.Plan
            ' This local request holds the module parameters and hides the inherited one, so the
            ' query string must be read through Me.request.
            Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim data As New com.TheSilentGroup.Fluorine.ASObject
            Dim m As String
            Dim mpk As Long = 0
            Try
                ' Four nested checks guard the delete: the query must have keys, planID must be
                ' present and non-empty, and the resolved key must be positive. Each failure adds
                ' the same code, -504, so the caller cannot tell which check failed.
                If Me.request.QueryString.HasKeys Then
                    If Me.request.QueryString("planID") IsNot Nothing Then
                        If Me.request.QueryString("planID").Length > 0 Then
                            m = Me.request.QueryString("planID")
                            mpk = ag.ValidMediaPlan(companyKey, m, -1)
                            If mpk > 0 Then
                                request.clearParams()
                                request.addParam("MediaPlanKey", mpk)
                                ' accessDenied is checked before the result, so a denied call
                                ' reports access denied even if the result also holds errors.
                                Dim result = myModule.deleteData(request)
                                If myModule.accessDenied Then
                                    appendAccessDenied("mediaplan")
                                ElseIf result("errors") IsNot Nothing Then
                                    ' Only the message of the first entry in the errors collection
                                    ' is passed back.
                                    data.Add("error", result("errors")(0)("message"))
                                    appendError(data)
                                Else
                                    data.Add("message", "Media Plan Deleted.")
                                    appendSuccess(data)
                                End If
                            Else
                                errors.Add("-504")
                            End If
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
                ' Any exception inside the try becomes a status 500 error carrying the exception
                ' message. The Finally block does nothing.
                appendError("Unknown error: " & ex.Message, "", 500, Nothing)
            Finally
            End Try
        End Sub

        Public Overrides Sub getHandler()
            Dim m As String
            Dim mpk As Long = 0
            Dim data As New com.TheSilentGroup.Fluorine.ASObject
            Dim myModule As New Modules.Media.Plan
            Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Try
                If Me.request.QueryString.HasKeys Then
                    If Me.request.QueryString("planID") IsNot Nothing Then
                        If Me.request.QueryString("planID").Length > 0 Then
                            m = Me.request.QueryString("planID")
                            ' Resolution and validation work the same way as in deleteHandler, and
                            ' the same -504 code covers each failed check.
                            mpk = ag.ValidMediaPlan(companyKey, m, -1)
                            If mpk > 0 Then
                                request.clearParams()
                                request.addParam("MediaPlanKey", mpk)
                                Dim result = myModule.getData(request)
                                If myModule.accessDenied Then
                                    appendAccessDenied("mediaplan")
                                    ' Leaving here keeps any partial plan data out of the response
                                    ' once access is denied.
                                    Exit Sub
                                End If
                                ' The same list of names goes to both the header conversion and
                                ' the detail conversion, so the two parts of the plan handle these
                                ' four fields alike.
                                Dim h As New ArrayList
                                h.Add("estimatelinkid")
                                h.Add("linkid")
                                h.Add("errmsgvoucher")
                                h.Add("status")
                                data.Add("header", getArrayListFromASObject(result("data")("mediaplan"), h))
                                data.Add("detail", getArrayListFromDataTable(result("data")("mediaplan")("details"), h, Nothing))
                                ' The plan's header and detail are nested under "mediaPlan" in the
                                ' inherited data object, not the local one.
                                Me.data.Add("mediaPlan", data)
                            Else
                                errors.Add("-504")
                            End If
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
                appendError("Unknown error: " & ex.Message, "", 500, Nothing)
            Finally
            End Try
        End Sub
        Public Overrides Sub postHandler()
            log("Inside post handler", Me.context.Request.HttpMethod, False)
            Dim edi As New Framework.EDI(Framework.EDI.ImportType.MediaPlans, companyKey, userKey)
            Dim tdata As New com.TheSilentGroup.Fluorine.ASObject
            Dim imp As New com.TheSilentGroup.Fluorine.ASObject
            Dim fss As New com.TheSilentGroup.Fluorine.ASObject
            Dim mpk As Long = 0
            Dim lineNumber As Long = 0
            ' The batch limit is inclusive. An array of 100 plans is processed, 101 gets
            ' TOO_MANY_REQUESTS with code -900, and an empty array gets BAD_REQUEST with code
            ' -901. In both rejected cases no plan is processed.
            If parms("array").Length > 100 Then
                tdata.Clear()
                tdata.Add("error", responseErrors("-900", "mediaplan", Nothing))
                appendError(tdata)
                setupResponse(Me.context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            ElseIf parms("array").Length = 0 Then
                tdata.Clear()
                tdata.Add("error", responseErrors("-901", "mediaplan", Nothing))
                appendError(tdata)
                setupResponse(Me.context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else
                For Each item In parms("array")
                    ' Fresh objects for each plan keep one plan's result or error from carrying
                    ' into the next entry.
                    tdata = New com.TheSilentGroup.Fluorine.ASObject
                    imp = New com.TheSilentGroup.Fluorine.ASObject
                    fss = New com.TheSilentGroup.Fluorine.ASObject
                    mpk = 0
                    ' A plan with a blank planID gets code -902 and is skipped, and the rest of
                    ' the batch still runs.
                    If OverrideBlank(item("planID")).Length = 0 Then
                        tdata.Add("error", responseErrors("-902", "mediaplan", Nothing))
                        appendError(tdata)
                        Continue For
                    End If
                    addMediaPlanFields(fss, item)
                    edi.parentChildMode = True
                    ' POST passes False as the second argument here, where putHandler passes True.
                    ' The rest of the per-plan flow is the same.
                    imp = edi.ProcessData(fss, False)
                    If imp.ContainsKey("errors") Then
                        ' When the failing plan has a gridKey, it is copied into the inherited
                        ' gridKey before the error response is built.
                        If OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                        Dim t As String = ""
                        Try
                            ' The error type comes from the first error. If the errors value lacks
                            ' that shape, the exception falls back to "mediaPlan".
                            t = imp("errors")(0)("errorType")
                        Catch ex As Exception
                            t = "mediaPlan"
                        End Try

                        tdata.Add("error", responseErrors(imp, t, StatusCodes.BAD_REQUEST))
                        appendError(tdata)
                        Continue For
                    Else
                        ' On success the caller's own input item is echoed back, not the processed
                        ' import.
                        tdata.Add("data", item)
                        appendSuccess(tdata)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds the import row in dest from the API field names in src. The parent fields are
        ''' mapped first, then each entry in src("details") becomes a detail row. The detail rows
        ''' are written into dest("details") as an array, which is empty when src has no details.
        ''' </summary>
        Private Sub addMediaPlanFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByRef src As com.TheSilentGroup.Fluorine.ASObject)
            ' The inherited isImport flag travels with the row into EDI processing.
            dest("isImport") = isImport
            Dim src2 As New ArrayList
            Dim item As New com.TheSilentGroup.Fluorine.ASObject
            addField(dest, src, "ProjectKey", "projectNumber", False, Nothing)
            addField(dest, src, "PlanID", "planID", False, Nothing)
            addField(dest, src, "Description", "description", False, Nothing)
            addField(dest, src, "PlanName", "planName", False, Nothing)
            addField(dest, src, "CurrencyID", "currency", False, Nothing)
            Dim mpk As Long = 0
            Dim mpdetailkey As Long
            Dim effLink As String = ""
            If src.ContainsKey("details") Then
                For Each itm As com.TheSilentGroup.Fluorine.ASObject In src("details")
                    ' The parent's importMap is copied onto every detail so that each detail
                    ' carries the same mapping.
                    If src.ContainsKey("importMap") Then itm("importMap") = src("importMap")
                    item = New com.TheSilentGroup.Fluorine.ASObject
                    mpk -= 1000
                    mpdetailkey = 0
                    effLink = OverrideBlank(itm("spotLinkID"), "")
                    'DOL-1939, do not try and match on spotlinks

                    If mpdetailkey > 0 Then
                        item("MediaPlanDetailKey") = mpdetailkey
                        itm("mediaPlanDetailKey") = mpdetailkey
                    Else
                        ' Every detail gets a distinct negative temporary key that drops by 1000
                        ' per detail, so the third detail gets -3000. The key is written both to
                        ' the import row and back onto the caller's detail, where
                        ' setDetailKeysForUpdates later finds it under "mediaPlanDetailKey".
                        item("MediaPlanDetailKey") = mpk
                        itm("mediaPlanDetailKey") = mpk
                    End If

                    addField(item, itm, "ItemKey", "itemID", False, Nothing)
                    addField(item, itm, "VendorKey", "vendorID", False, Nothing)
                    addField(item, itm, "StationKey", "stationID", False, Nothing)
                    addField(item, itm, "SpotLinkID", "spotLinkID", False, Nothing)
                    addField(item, itm, "OrderLinkID", "orderLinkID", False, Nothing)
                    ' StartDate and EndDate pass Now as the last argument, where the other fields
                    ' pass Nothing.
                    addField(item, itm, "StartDate", "startDate", False, Now)
                    addField(item, itm, "EndDate", "endDate", False, Now)
                    addField(item, itm, "Description", "description", False, Nothing)
                    addField(item, itm, "OrderDays", "orderDays", False, Nothing)
                    addField(item, itm, "OrderTime", "orderTime", False, Nothing)

                    addField(item, itm, "OrderLength", "orderLength", False, Nothing)

                    addField(item, itm, "Date1", "spaceClose", False, Nothing)
                    addField(item, itm, "Date2", "materialsDue", False, Nothing)

                    addField(item, itm, "Quantity", "quantity", False, Nothing)
                    addField(item, itm, "Cost", "cost", False, Nothing)
                    ' Several API names differ from their import columns: commission feeds Markup,
                    ' unitRate feeds UnitCost, spaceClose feeds Date1 and materialsDue feeds
                    ' Date2.
                    addField(item, itm, "Markup", "commission", False, Nothing)
                    addField(item, itm, "UnitCost", "unitRate", False, Nothing)
                    addField(item, itm, "Gross", "gross", False, Nothing)
                    addField(item, itm, "AmountToBill", "amountToBill", False, Nothing)
                    addField(item, itm, "LineNumber", "lineNumber", False, Nothing)

                    addField(item, itm, "Action", "action", False, "")


                    ' Only a positive detail key marks an existing detail. Such a detail is
                    ' flagged for update unless its action is DELETE, in which case it is flagged
                    ' for deletion. The action is compared in upper case, so "delete" matches as
                    ' well.
                    If OverrideBlank(item("MediaPlanDetailKey"), 0L, "") > 0 And
                UCase(OverrideBlank(itm("action"), "")) <> "DELETE" Then
                        item("updateItem") = 1
                    End If
                    If OverrideBlank(item("MediaPlanDetailKey"), 0L, "") > 0 And
                UCase(OverrideBlank(itm("action"), "")) = "DELETE" Then
                        item("deleteItem") = 1
                    End If

                    ' A missing or blank action counts as not deleting, so Deleted is set to 0.
                    If UCase(OverrideBlank(itm("action"), "")) = "DELETE" Then
                        addField(item, itm, "Deleted", "Deleted", False, 1)
                    Else
                        addField(item, itm, "Deleted", "Deleted", False, 0)
                    End If

                    addField(item, itm, "ChildGridKey", "childGridKey", False, Nothing)

                    src2.Add(item)
                Next
            End If

            dest.Add("details", src2.ToArray)
        End Sub

        Public Overrides Sub putHandler()
            log("Inside put Handler", Me.context.Request.HttpMethod, False)
            Dim edi As New Framework.EDI(Framework.EDI.ImportType.MediaPlans, companyKey, userKey)
            Dim tdata As New com.TheSilentGroup.Fluorine.ASObject
            Dim imp As New com.TheSilentGroup.Fluorine.ASObject
            Dim fss As New com.TheSilentGroup.Fluorine.ASObject
            Dim mpk As Long = 0
            Dim lineNumber As Long = 0
            If parms("array").Length > 100 Then
                tdata.Clear()
                tdata.Add("error", responseErrors("-900", "mediaplan", Nothing))
                appendError(tdata)
                setupResponse(Me.context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            ElseIf parms("array").Length = 0 Then
                tdata.Clear()
                tdata.Add("error", responseErrors("-901", "mediaplan", Nothing))
                appendError(tdata)
                setupResponse(Me.context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else
                For Each item In parms("array")
                    tdata = New com.TheSilentGroup.Fluorine.ASObject
                    imp = New com.TheSilentGroup.Fluorine.ASObject
                    fss = New com.TheSilentGroup.Fluorine.ASObject
                    mpk = 0
                    ' Batch limits, planID checks and the per-plan flow mirror postHandler up to
                    ' the ProcessData call.
                    If OverrideBlank(item("planID")).Length = 0 Then
                        tdata.Add("error", responseErrors("-902", "mediaplan", Nothing))
                        appendError(tdata)
                        Continue For
                    End If

                    addMediaPlanFields(fss, item)
                    edi.parentChildMode = True
                    imp = edi.ProcessData(fss, True)
                    If imp.ContainsKey("errors") Then
                        If OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                        Try
                            ' When errors is a plain string it is returned as-is. Otherwise the
                            ' first error's errorType shapes the response, and any failure along
                            ' the way falls back to "mediaPlan".
                            If imp("errors").GetType.Name = "String" Then
                                tdata.Add("error", imp("errors"))
                            Else
                                tdata.Add("error", responseErrors(imp, imp("errors")(0)("errorType"), StatusCodes.BAD_REQUEST))
                            End If
                        Catch ex As Exception
                            tdata.Add("error", responseErrors(imp, "mediaPlan", StatusCodes.BAD_REQUEST))
                        End Try
                        appendError(tdata)
                        Continue For
                    Else
                        ' The plan key from the import is encrypted before it is returned, and it
                        ' is omitted when it is not positive.
                        mpk = CLng(imp("MediaPlanKey"))
                        If mpk > 0 Then
                            tdata.Add("mediaPlanKey", Encrypt(mpk))
                        End If
                        If isImport Then
                            ' Only imports get their detail keys rewritten. This relies on the
                            ' temporary keys that addMediaPlanFields wrote back onto the caller's
                            ' details.
                            setDetailKeysForUpdates(item, imp("keyMap"), "mediaPlanDetailKey")
                        End If
                        tdata.Add("data", item)
                        appendSuccess(tdata)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Replaces each detail's key under keyName with an encrypted key. If the key appears as an
        ''' OldKey in keyMap, its NewKey is encrypted. Otherwise the detail's own key is encrypted.
        ''' A key of zero is left as it is.
        ''' </summary>
        Private Sub setDetailKeysForUpdates(ByVal item As com.TheSilentGroup.Fluorine.ASObject, ByVal keyMap As Array, ByVal keyName As String)
            ' A plan sent without details needs no key changes.
            If item("details") Is Nothing Then Exit Sub
            Dim keyList As New Hashtable
            Dim mpdetailkey As Long
            Dim nmpdetailkey As Long
            Dim newKey As String
            ' Builds a lookup from old key to new key. When an OldKey repeats, the first pairing
            ' wins.
            For i As Long = 0 To keyMap.Length - 1
                mpdetailkey = CLng(keyMap(i).OldKey)
                nmpdetailkey = CLng(keyMap(i).NewKey)
                If Not keyList.ContainsKey(mpdetailkey) Then
                    keyList.Add(mpdetailkey, nmpdetailkey)
                End If
            Next

            For Each detail In item("details")
                ' A missing or blank key reads as 0 and is skipped by the check below.
                mpdetailkey = OverrideBlank(detail(keyName), 0L, "")
                If mpdetailkey <> 0 Then
                    If keyList.ContainsKey(mpdetailkey) Then
                        ' For example, a detail holding -1000 with a keyMap entry of OldKey -1000
                        ' and NewKey 512 ends up with Encrypt(512).
                        nmpdetailkey = keyList(mpdetailkey)
                        newKey = Encrypt(nmpdetailkey)
                        detail(keyName) = newKey
                    Else
                        ' A key with no mapping is still encrypted, so every returned nonzero key
                        ' has the same encrypted form.
                        detail(keyName) = Encrypt(mpdetailkey)
                    End If
                End If
            Next
        End Sub

    End Class
End Namespace
