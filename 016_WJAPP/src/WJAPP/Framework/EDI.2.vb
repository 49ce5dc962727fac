' Saves one imported parent record through an entity module, with a separate path for media plans
' whose detail lines are sent to the module as a worker table. ProcessData picks the path.
' ProcessDataMediaPlans looks up an existing record, validates a row built from the input, copies
' the validated values onto the output record, then calls the module's updateData through the
' shared request. It reads class state set elsewhere (entityModule, impType, companyKey,
' parentChildMode, req, d, u) and writes hasErrors, v and resp, so calls on one instance must not
' overlap. Lookup, validation and save errors are reported by adding them to records.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web.HttpContext
Imports wjCryptEngine
Imports com.TheSilentGroup.Fluorine
Imports Google.Ads.Common

Namespace WJAPP.Framework
Partial Public Class EDI

    Public Function ProcessData(ByVal data As Object, Optional ByVal UpdateExisiting As Boolean = True) As ASObject
        ' The media-plan path is taken only for a Media.Plan module when isImport is blank or
        ' false; plan imports and all other modules use the standard path. And evaluates both
        ' operands, so data("isImport") is read even when the module is not a plan.
        If TypeOf entityModule Is WJAPP.Modules.Media.Plan And Not u.OverrideBlank(data("isImport"), False, "") Then
            Return ProcessDataMediaPlans(data, UpdateExisiting)
        Else
            Return ProcessDataStandard(data, UpdateExisiting)
        End If
    End Function
    Public Function ProcessDataMediaPlans(ByVal data As Object, Optional ByVal UpdateExisiting As Boolean = True) As ASObject

        Dim record As ASObject = data

        ' Cleared first so the check after the lookup sees only errors raised for this record.
        hasErrors = False
        Dim parentOutputRecord As ASObject = New ASObject
        ' Company and contact imports store the owner under OwnerCompanyKey; the other types use
        ' CompanyKey.
        If impType = ImportType.Companies Or impType = ImportType.Contacts Then
            parentOutputRecord.Item("OwnerCompanyKey") = companyKey
        Else
            parentOutputRecord.Item("CompanyKey") = companyKey
        End If
        If UpdateExisiting Then
            ' The lookup result replaces the new record, so the company key set above survives
            ' only when UpdateExisiting is False.
            parentOutputRecord = FindMatchingEntityRecord(impType, record)
        End If
        ' On a failed lookup the caller gets its own input back, with no validation or save.
        If hasErrors Then Return record

        Dim parentInputValidationRow As ASObject = createValidateRow(record)

        ' In parent-child mode only header fields are validated here. Imports use the standard
        ' validation mode; the other callers use cell mode.
        v = New Validation(entityModule, columnMapValidationHeader, parentInputValidationRow, IIf(parentChildMode, ValidationScope.HeaderOnly, ValidationScope.AllFields), s, If(u.OverrideBlank(data("isImport"), False, ""), Validation.ValidationMode.standard, Validation.ValidationMode.cell))
        v.errorColumn = "errors"
        ' Copies the validated input values onto the record that will be saved.
        updateFields(parentOutputRecord, parentInputValidationRow, Validation.ValidationFieldScope.AllFields)
        If validateEntity(impType, parentOutputRecord, entityModule, IIf(parentChildMode, ValidationScope.HeaderOnly, ValidationScope.AllFields)) Then
            req.clearParams()
            req.addParam(GetEntity(impType, EntityUsage.Update), parentOutputRecord)
            Dim dataSet As Array
            Dim detailArray As ArrayList = Nothing
            Dim detailRecord As ASObject
            ' Detail lines are built only in parent-child mode, and only if no error has been
            ' flagged so far.
            If parentChildMode = True And hasErrors = False Then
                dataSet = parentInputValidationRow("details")
                detailArray = New ArrayList
                If dataSet IsNot Nothing Then
                    For i As Integer = 0 To dataSet.Length - 1
                        detailRecord = New ASObject
                        ' Incoming lines are paired with stored lines by position. For example,
                        ' with 3 stored lines and 5 incoming ones, indexes 0 to 2 reuse the stored
                        ' lines. Indexes 3 and 4 fall back to the incoming lines when indexing
                        ' past the end raises IndexOutOfRangeException.
                        If UpdateExisiting = True And Not IsNothing(parentOutputRecord(DetailObjectName)) Then
                            If parentOutputRecord(DetailObjectName).length > 0 Then
                                Try
                                    detailRecord = parentOutputRecord(DetailObjectName)(i)
                                Catch ex As IndexOutOfRangeException
                                    detailRecord = record("details")(i)
                                End Try
                            Else
                                detailRecord = record("details")(i)
                            End If
                        Else
                            detailRecord = record("details")(i)
                        End If

                        ' The validated values for line i are laid over the chosen record, so the
                        ' stored keys are kept while the edited fields change.
                        updateFields(detailRecord, parentInputValidationRow("details")(i), Validation.ValidationFieldScope.AllFields)
                        detailArray.Add(detailRecord)

                        Dim isLive As Boolean
                        If UpdateExisiting = True And Not u.OverrideBlank(data("isImport"), False, "") Then
                            isLive = True
                        Else
                            isLive = False
                        End If

                    Next
                    Dim dtMediaPlanDetailWorker As DataTable = New DataTable
                    Dim mediaDetailLinesASObject As New ASObject
                    d.RemoveParameters(False)
                    ' The 1=2 filter returns no rows, only the table's columns, so new rows get
                    ' the worker table's exact schema.
                    dtMediaPlanDetailWorker = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tMediaPlanDetailWorker WHERE 1=2")
                    Dim drMediaPlanDetailWorkerNew As DataRow
                    For Each asoMediaPlanDetailLine In detailArray
                        drMediaPlanDetailWorkerNew = dtMediaPlanDetailWorker.NewRow
                        drMediaPlanDetailWorkerNew("CompanyKey") = companyKey
                        drMediaPlanDetailWorkerNew("MediaPlanID") = parentOutputRecord("PlanID")
                        ' A blank plan key is replaced by -69.
                        drMediaPlanDetailWorkerNew("MediaPlanKey") = u.OverrideBlank(parentOutputRecord("MediaPlanKey"), -69, "")
                        drMediaPlanDetailWorkerNew("MediaPlanDetailKey") = asoMediaPlanDetailLine("MediaPlanDetailKey")
                        drMediaPlanDetailWorkerNew("SpotLinkID") = asoMediaPlanDetailLine("SpotLinkID")
                        drMediaPlanDetailWorkerNew("StartDate") = asoMediaPlanDetailLine("StartDate")
                        drMediaPlanDetailWorkerNew("EndDate") = asoMediaPlanDetailLine("EndDate")
                        drMediaPlanDetailWorkerNew("Description") = asoMediaPlanDetailLine("Description")
                        drMediaPlanDetailWorkerNew("OrderDays") = asoMediaPlanDetailLine("OrderDays")
                        drMediaPlanDetailWorkerNew("OrderTime") = asoMediaPlanDetailLine("OrderTime")
                        drMediaPlanDetailWorkerNew("OrderLength") = asoMediaPlanDetailLine("OrderLength")
                        ' Both dates go through DBDateValue so that they can be stored in date
                        ' columns.
                        drMediaPlanDetailWorkerNew("Date1") = u.DBDateValue(asoMediaPlanDetailLine("Date1"), False)
                        drMediaPlanDetailWorkerNew("Date2") = u.DBDateValue(asoMediaPlanDetailLine("Date2"), False)
                        ' A blank quantity counts as 1, and a blank unit cost as 0.
                        drMediaPlanDetailWorkerNew("Quantity") = u.OverrideBlank(asoMediaPlanDetailLine("Quantity"), 1, "")
                        drMediaPlanDetailWorkerNew("Cost") = asoMediaPlanDetailLine("Cost")
                        drMediaPlanDetailWorkerNew("UnitCost") = u.OverrideBlank(asoMediaPlanDetailLine("UnitCost"), 0, "")
                        drMediaPlanDetailWorkerNew("Markup") = asoMediaPlanDetailLine("Markup")
                        drMediaPlanDetailWorkerNew("Gross") = asoMediaPlanDetailLine("Gross")
                        drMediaPlanDetailWorkerNew("AmountToBill") = asoMediaPlanDetailLine("AmountToBill")

                        ' Both stamps hold today's date with no time part.
                        drMediaPlanDetailWorkerNew("DateAdded") = Now.Date
                        drMediaPlanDetailWorkerNew("DateModified") = Now.Date

                        ' Status and error columns start empty.
                        drMediaPlanDetailWorkerNew("PurchaseOrderDetailKey") = DBNull.Value
                        drMediaPlanDetailWorkerNew("Status") = DBNull.Value
                        drMediaPlanDetailWorkerNew("ErrMsg") = DBNull.Value
                        drMediaPlanDetailWorkerNew("ErrMsgOrder") = DBNull.Value
                        drMediaPlanDetailWorkerNew("ErrMsgVoucher") = DBNull.Value

                        ' A blank line number or deleted flag becomes 0.
                        drMediaPlanDetailWorkerNew("LineNumber") = u.OverrideBlank(asoMediaPlanDetailLine("LineNumber"), 0, "")
                        drMediaPlanDetailWorkerNew("Deleted") = u.OverrideBlank(asoMediaPlanDetailLine("Deleted"), 0, "")
                        drMediaPlanDetailWorkerNew("OrderLinkID") = asoMediaPlanDetailLine("OrderLinkID")
                        ' The ID columns are filled from the line's Key fields.
                        drMediaPlanDetailWorkerNew("VendorID") = asoMediaPlanDetailLine("VendorKey")
                        drMediaPlanDetailWorkerNew("StationID") = asoMediaPlanDetailLine("StationKey")
                        drMediaPlanDetailWorkerNew("ItemID") = asoMediaPlanDetailLine("ItemKey")
                        dtMediaPlanDetailWorker.Rows.Add(drMediaPlanDetailWorkerNew)

                    Next
                    ' The filled table reaches the module under the "lines" request parameter, key
                    ' "insertedDataTable".
                    mediaDetailLinesASObject("insertedDataTable") = dtMediaPlanDetailWorker
                    req.addParam("lines", mediaDetailLinesASObject)
                End If
            End If

            ' The module's response is kept in the shared resp field and is what this method
            ' returns.
            resp = entityModule.updateData(req)

            If resp.ContainsKey("errors") Then
                For i As Integer = 0 To resp("errors").Count - 1
                    If resp("errors")(i).ContainsKey("message") Then
                        ' Each error is added to parentOutputRecord at index 0, using its message
                        ' when it has one and otherwise its string form.
                        addRowError(parentOutputRecord, resp("errors")(i)("message"), 0)
                    Else
                        addRowError(parentOutputRecord, resp("errors")(i).ToString, 0)
                    End If
                Next
            ElseIf resp.ContainsKey("accessDenied") Then
                addRowError(resp, "Access Denied", 0)
            Else
                ' Makes sure the new entity key sits at the top level of the response, copying it
                ' from resp("data") when the module put it only there.
                If Not resp.ContainsKey(GetEntityKeyField(impType, ValidationScope.AllFields)) Then
                    resp(GetEntityKeyField(impType, ValidationScope.AllFields)) = resp("data")(GetEntityKeyField(impType, ValidationScope.AllFields))
                End If
            End If
        Else
            ' On failed validation, the error text from the validation row replaces any earlier
            ' errors list, and the output record becomes the response.
            Dim errType As String = v.row("errors")
            parentOutputRecord("errors") = New ArrayList
            addRowError(parentOutputRecord, errType, 0)
            Me.resp = parentOutputRecord
        End If

        Return resp
    End Function

End Class
End Namespace
