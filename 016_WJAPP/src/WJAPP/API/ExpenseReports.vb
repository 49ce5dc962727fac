' Serves the expense report API: deleting, fetching and batch-creating expense reports. GET
' decrypts the requested key and hands it to LoadAPIDetail, which reads the report through the
' ExpenseReport module. It reshapes the result with generateExpenseReportResponse and layers
' attachment metadata on top. POST and PUT walk the request's array of reports and map each one's
' client field names onto import field names with addExpenseReportFields. Each mapped report is
' run through one EDI importer in parent-child mode. Every handler reports per-item outcomes
' through the inherited appendSuccess/appendError, and DELETE runs only when the AllowAPIDeletes
' app setting permits it.
Imports WJAPP.Framework
Imports WJAPP.Framework.Utility
Imports u = WJFramework.Utils
Imports p = WJFramework.Parameters
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace WJAPP.API

    Public Class ExpenseReports

        Inherits APIBase

        ''' <summary>
        ''' Stores the request path on the inherited field; the handlers read everything else from
        ''' state supplied by APIBase.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()
            ' Deletes stay refused unless AllowAPIDeletes converts to True; the False argument is
            ' what convertBoolean falls back to when the setting is absent or not a boolean.
            Dim deleteEnabled As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not deleteEnabled Then
                responseInvalid()
                Return
            End If

            Dim rs As New WJAPP.Modules.User.ExpenseReport
            Dim roq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim response As New ASObject
            Dim result As New ASObject
            Try
                ' A query string with no keys, no expenseReportKey, or an empty one adds -504 to
                ' the inherited errors list and appends no response entry of its own.
                If request.QueryString.HasKeys Then
                    If request.QueryString("expenseReportKey") IsNot Nothing Then
                        If request.QueryString("expenseReportKey").Length > 0 Then
                            roq.clearParams()
                            ' The client only ever sees encrypted keys, so the value is decrypted
                            ' before it is sent as ExpenseEnvelopeKey.
                            roq.addParam("ExpenseEnvelopeKey", Decrypt(request.QueryString("expenseReportKey")))
                            result = rs.deleteData(roq)
                            ' A module-level failure is surfaced as BAD_REQUEST under "error";
                            ' otherwise a fixed confirmation message is appended.
                            If result.ContainsKey("errors") Then
                                ' Error
                                response.Clear()
                                response.Add("error", responseErrors(result, "expenseReport", StatusCodes.BAD_REQUEST))
                                appendError(response)
                            Else
                                response.Add("message", "Expense Report Deleted.")
                                appendSuccess(response)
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
                ' Any exception, including one from Decrypt on a malformed key, becomes a single
                ' error entry carrying the exception message.
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

        Public Overrides Sub getHandler()
            Dim response As New ASObject
            Dim rs As New WJAPP.Modules.User.ExpenseReport
            Dim key As Long = 0
            Dim roq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim result As New ASObject

            Try
                If request.QueryString.HasKeys Then
                    ' OverrideBlank turns a missing value into a blank so Length can be read; a
                    ' missing or empty key leaves the response with no data and no error.
                    If u.OverrideBlank(request.QueryString("expenseReportKey")).Length > 0 Then
                        key = Decrypt(request.QueryString("expenseReportKey"))
                        Dim detailResult As APIEntityDetailResult = LoadAPIDetail(key)
                        ' Three outcomes: the record goes under data("expenseReport"), an
                        ' access-denied entry is appended, or anything else is treated as not
                        ' found.
                        If detailResult.Status = APIEntityDetailStatus.Allowed Then
                            data.Add("expenseReport", detailResult.Record)
                        ElseIf detailResult.Status = APIEntityDetailStatus.AccessDenied Then
                            appendAccessDenied("expenseReport")
                        Else
                            ' Not found both appends the error entry and sets the HTTP status to
                            ' 404 on the context.
                            appendError("Expense report not found.", "", 0, StatusCodes.NOT_FOUND)
                            setupResponse(Me.context, StatusCodes.NOT_FOUND, 0, "application/json")
                        End If
                    End If
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Friend, so other code in the assembly can reuse it; it returns a status object instead
        ''' of writing to the response, leaving the caller to decide how to report each outcome.
        ''' </summary>
        Friend Function LoadAPIDetail(key As Long) As APIEntityDetailResult
            Dim rs As New WJAPP.Modules.User.ExpenseReport
            Dim roq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            roq.addParam("ExpenseEnvelopeKey", key)
            ' Passes "lists" as an empty string alongside the envelope key in the module request.
            roq.addParam("lists", String.Empty)
            Dim result As ASObject = rs.getData(roq)
            ' accessDenied is checked on the module object before the result is examined, so a
            ' denial wins even if data came back.
            If rs.accessDenied Then
                Return APIEntityDetailResult.DeniedResult("expensereports", key)
            ElseIf TypeOf result Is ASObject AndAlso
                Not GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(result) AndAlso
                result.ContainsKey("data") Then
                ' The data payload holds the envelope and its receipts, which
                ' generateExpenseReportResponse expects under "expenseEnvelope" and
                ' "expenseReceipts".
                Dim data As ASObject = CType(result("data"), ASObject)
                Dim record As ASObject = generateExpenseReportResponse(data)
                Dim attachmentService As AttachmentMediaService = New AttachmentMediaService(companyKey, userKey)

                ' Runs once with no attachment list before the guarded call, so if GetAttachments
                ' throws, the record still has whatever this first call applied.
                attachmentService.ApplyAttachmentsToRecord("tExpenseEnvelope", record, Nothing)
                Try
                    attachmentService.ApplyAttachmentsToRecord("tExpenseEnvelope", record, attachmentService.GetAttachments("tExpenseEnvelope", key))
                Catch ex As Exception
                    ' Attachment metadata should not make the expense report GET fail.
                    u.logWarning("Expense report attachment metadata could not be loaded for key " & CStr(key) & ": " & ex.Message)
                End Try

                ' Reaching here means the record was built, whether or not attachment loading
                ' succeeded.
                Return APIEntityDetailResult.AllowedResult("expensereports", key, record)
            Else
                ' Covers a result with errors or with no "data" entry.
                Return APIEntityDetailResult.NotFoundResult("expensereports", key)
            End If
        End Function

        Public Overrides Sub postHandler()
            Dim ei As New EDI(EDI.ImportType.ExpenseReports, companyKey, userKey)
            Dim data As New ASObject
            Dim result As New ASObject
            Dim response As New ASObject
            Dim index As Long = 0

            ' The batch is checked before anything is processed: 101 items are refused whole with
            ' -900 and 429, and an empty array with -901 and 400.
            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors("-900", "expenseReport"))
                appendError(response)
                setupResponse(Me.context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Return
            End If
            If parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors("-901", "expenseReport"))
                appendError(response)
                setupResponse(Me.context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If

            ' The data, result and response objects are shared across iterations, so each is
            ' cleared first to stop the previous item's fields leaking into this one.
            For Each expRpt As ASObject In parms("array")
                response.Clear()
                result.Clear()
                data.Clear()
                index = 0

                ' An item that already carries expenseReportKey is refused with -5 and skipped;
                ' the remaining items in the batch are still processed.
                If u.OverrideBlank(expRpt("expenseReportKey")).Length > 0 Then
                    response.Add("error", responseErrors("-5", "expenseReport"))
                    appendError(response)
                    Continue For
                End If

                addExpenseReportFields(data, expRpt)

                ' Set on each pass before ProcessData so the mapped "details" array is handled as
                ' child lines of the envelope.
                ei.parentChildMode = True
                result = ei.ProcessData(data, False)
                ' A key can come back alongside errors, so one response entry may hold both
                ' expenseReportKey and error.
                If result.ContainsKey("key") Then
                    response.Add("expenseReportKey", Encrypt(result("key")))
                End If
                If result.ContainsKey("errors") Then
                    response.Add("error", responseErrors(result, "expenseReport", StatusCodes.BAD_REQUEST))
                Else
                    ' On success the client's own item is echoed back, not the mapped import data.
                    response.Add("data", expRpt)
                End If

                If result.ContainsKey("errors") Then
                    ' The inherited gridKey takes the failing item's gridKey; with several
                    ' failures the last one that has a gridKey remains set.
                    If u.OverrideBlank(expRpt("gridKey")).Length > 0 Then
                        gridKey = expRpt("gridKey")
                    End If
                    appendError(response)
                Else
                    appendSuccess(response)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same flow as postHandler step for step, including the 100-item cap, the -5 refusal of
        ''' items that carry expenseReportKey, and one ProcessData call per item.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim ei As New EDI(EDI.ImportType.ExpenseReports, companyKey, userKey)
            Dim data As New ASObject
            Dim result As New ASObject
            Dim response As New ASObject
            Dim index As Long = 0

            If parms("array").Length > 100 Then
                response.Clear()
                response.Add("error", responseErrors("-900", "expenseReport"))
                appendError(response)
                setupResponse(Me.context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Return
            End If
            If parms("array").Length = 0 Then
                response.Clear()
                response.Add("error", responseErrors("-901", "expenseReport"))
                appendError(response)
                setupResponse(Me.context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If

            For Each expRpt As ASObject In parms("array")
                response.Clear()
                result.Clear()
                data.Clear()
                index = 0

                If u.OverrideBlank(expRpt("expenseReportKey")).Length > 0 Then
                    response.Add("error", responseErrors("-5", "expenseReport"))
                    appendError(response)
                    Continue For
                End If

                addExpenseReportFields(data, expRpt)

                ei.parentChildMode = True
                result = ei.ProcessData(data, False)
                If result.ContainsKey("key") Then
                    response.Add("expenseReportKey", Encrypt(result("key")))
                End If
                If result.ContainsKey("errors") Then
                    response.Add("error", responseErrors(result, "expenseReport", StatusCodes.BAD_REQUEST))
                Else
                    response.Add("data", expRpt)
                End If

                If result.ContainsKey("errors") Then
                    If u.OverrideBlank(expRpt("gridKey")).Length > 0 Then
                        gridKey = expRpt("gridKey")
                    End If
                    appendError(response)
                Else
                    appendSuccess(response)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each addField call names the import field first and the client field second, so a
        ''' client's vendorID feeds VendorKey and userName feeds UserKey.
        ''' </summary>
        Private Sub addExpenseReportFields(ByRef dest As ASObject, ByRef src As ASObject)
            ' isImport is taken from the inherited state, not from the client item.
            dest("isImport") = isImport

            Dim details As New ArrayList
            Dim detailsItem As New ASObject

            addField(dest, src, "VendorKey", "vendorID")
            addField(dest, src, "EnvelopeNumber", "envelopeNumber")
            addField(dest, src, "ApprovalStatus", "approvalStatus")
            addField(dest, src, "UserKey", "userName")
            addField(dest, src, "Comments", "comments")
            addField(dest, src, "StartDate", "startDate")
            addField(dest, src, "EndDate", "endDate")

            addField(dest, src, "SalesTaxKey", "salesTaxID")
            addField(dest, src, "SalesTax2Key", "salesTax2ID")
            addField(dest, src, "SalesTax1Amount", "salesTax1Amount")
            addField(dest, src, "SalesTax2Amount", "salesTax2Amount")

            If src.ContainsKey("details") Then
                Dim id As Integer = 0

                For Each rs As ASObject In src("details")
                    ' The parent's importMap is copied onto each detail source object before
                    ' mapping, which modifies the caller's detail items in place.
                    If src.ContainsKey("importMap") Then rs("importMap") = src("importMap")

                    ' A fresh object per line keeps the detail entries from sharing one instance.
                    detailsItem = New ASObject
                    addField(detailsItem, rs, "ExpenseDate", "expenseDate")
                    addField(detailsItem, rs, "ItemKey", "itemID")
                    addField(detailsItem, rs, "Description", "description")
                    addField(detailsItem, rs, "ProjectKey", "projectNumber")
                    addField(detailsItem, rs, "TaskKey", "taskID")
                    addField(detailsItem, rs, "PaperReceipt", "paperReceipt")
                    addField(detailsItem, rs, "ActualQty", "actualQty")
                    addField(detailsItem, rs, "ActualUnitCost", "actualUnitCost")
                    addField(detailsItem, rs, "ActualCost", "actualCost")
                    addField(detailsItem, rs, "Billable", "billable")
                    addField(detailsItem, rs, "Markup", "markup")
                    addField(detailsItem, rs, "UnitRate", "unitRate")
                    addField(detailsItem, rs, "GrossAmount", "grossAmount")
                    addField(detailsItem, rs, "PCurrencyID", "pCurrencyID")
                    addField(detailsItem, rs, "PExchangeRate", "pExchangeRate")
                    addField(detailsItem, rs, "Taxable", "taxable")
                    addField(detailsItem, rs, "Taxable2", "taxable2")
                    addField(detailsItem, rs, "SalesTax1Amount", "salesTax1Amount")
                    addField(detailsItem, rs, "SalesTax2Amount", "salesTax2Amount")
                    addField(detailsItem, rs, "SalesTaxAmount", "salesTaxAmount")
                    ' The line comment is read from "commentsline" with a lowercase l, while GET
                    ' emits it as "commentsLine".
                    addField(detailsItem, rs, "Comments", "commentsline")
                    addField(detailsItem, rs, "ChildGridKey", "childGridKey")

                    details.Add(detailsItem)
                Next
                ' "details" is added only when the source has it, and it is handed to the importer
                ' as an array.
                dest.Add("details", details.ToArray)
            End If
        End Sub

        ''' <summary>
        ''' Casts the envelope to ASObject and the receipts to DataTable without checks, so a
        ''' payload missing either throws here and GET's catch reports it.
        ''' </summary>
        Private Function generateExpenseReportResponse(ExpRpt As ASObject) As ASObject
            Dim response As New ASObject
            Dim ExpRptDetails As New ASObject
            Dim ExpRptEnv As ASObject = CType(ExpRpt("expenseEnvelope"), ASObject)
            response.Add("expenseEnvelopeKey", Encrypt(ExpRptEnv("ExpenseEnvelopeKey")))
            response.Add("envelopeNumber", ExpRptEnv("EnvelopeNumber"))
            response.Add("userName", ExpRptEnv("UserName"))
            response.Add("comments", ExpRptEnv("Comments"))

            ' A blank VendorKey becomes 0, and 0 or below is emitted as Nothing, so a zero key is
            ' never encrypted.
            Dim vendorKey As Long = u.OverrideBlank(ExpRptEnv("VendorKey"), 0L, "")
            response.Add("vendorKey", If(vendorKey > 0, Encrypt(vendorKey), Nothing))
            response.Add("vendorID", ExpRptEnv("VendorID"))
            response.Add("vendorName", ExpRptEnv("CompanyName"))
            Dim vendorNumber As String = u.OverrideBlank(ExpRptEnv("VendorID"), String.Empty)
            Dim vendorName As String = u.OverrideBlank(ExpRptEnv("CompanyName"), String.Empty)
            ' With VendorID "V100" and CompanyName "Supplies" this gives "V100 - Supplies"; with
            ' only one present it is that value alone; with neither it is "".
            response.Add("vendorFullName", If(vendorNumber.Length > 0 AndAlso vendorName.Length > 0, vendorNumber & " - " & vendorName, vendorNumber & vendorName))

            ' The nested vendor object appears only when at least one of key, number or name is
            ' present.
            If vendorKey > 0 OrElse vendorNumber.Length > 0 OrElse vendorName.Length > 0 Then
                Dim vendor As New ASObject
                vendor("key") = If(vendorKey > 0, Encrypt(vendorKey), Nothing)
                vendor("id") = vendorNumber
                vendor("name") = vendorName
                response.Add("vendor", vendor)
            End If

            response.Add("salesTaxID", ExpRptEnv("SalesTaxID"))
            response.Add("salesTax2ID", ExpRptEnv("SalesTax2ID"))

            response.Add("status", ExpRptEnv("Status"))
            ' The home currency is read from init.prefs.CurrencyID; TryCast and the ContainsKey
            ' checks make each level optional, so any gap yields an empty string.
            Dim currencyInit As ASObject = If(ExpRpt.ContainsKey("init"), TryCast(ExpRpt("init"), ASObject), Nothing)
            Dim currencyPrefs As ASObject = If(currencyInit IsNot Nothing AndAlso currencyInit.ContainsKey("prefs"), TryCast(currencyInit("prefs"), ASObject), Nothing)
            Dim homeCurrencyID As String = If(currencyPrefs IsNot Nothing AndAlso currencyPrefs.ContainsKey("CurrencyID"), u.OverrideBlank(currencyPrefs("CurrencyID")), String.Empty)
            Dim currencyID As String = If(ExpRptEnv.ContainsKey("CurrencyID"), u.OverrideBlank(ExpRptEnv("CurrencyID")), String.Empty)
            ' An envelope without its own currency is shown in the home currency.
            If currencyID.Length = 0 Then currencyID = homeCurrencyID
            response.Add("currencyID", currencyID)
            response.Add("currencyLabel", currencyID)
            ' True when the home currency is unknown or the IDs match ignoring case: "usd" against
            ' "USD" is True, "EUR" against "USD" is False.
            response.Add("homeCurrency", (homeCurrencyID.Length = 0 OrElse currencyID.Equals(homeCurrencyID, StringComparison.OrdinalIgnoreCase)))
            addOptionalExpenseHeaderField(response, ExpRptEnv, "ExchangeRate", "exchangeRate")

            Dim currency As New ASObject
            currency("id") = currencyID
            currency("label") = currencyID
            currency("homeCurrency") = (homeCurrencyID.Length = 0 OrElse currencyID.Equals(homeCurrencyID, StringComparison.OrdinalIgnoreCase))
            ' Here a missing rate becomes Nothing, whereas the top-level exchangeRate key is
            ' omitted entirely when absent.
            currency("exchangeRate") = If(ExpRptEnv.ContainsKey("ExchangeRate"), ExpRptEnv("ExchangeRate"), Nothing)
            response.Add("currency", currency)

            addOptionalExpenseHeaderField(response, ExpRptEnv, "SalesTaxAmount", "salesTaxAmount")
            addOptionalExpenseHeaderField(response, ExpRptEnv, "SalesTax1Amount", "salesTax1Amount")
            addOptionalExpenseHeaderField(response, ExpRptEnv, "SalesTax2Amount", "salesTax2Amount")
            addOptionalExpenseHeaderField(response, ExpRptEnv, "TotalCost", "totalCost")
            addOptionalExpenseHeaderField(response, ExpRptEnv, "TotalCostWithTax", "totalCostWithTax")
            addOptionalExpenseHeaderField(response, ExpRptEnv, "Paid", "paid")
            addOptionalExpenseHeaderField(response, ExpRptEnv, "Billed", "billed")

            Dim receiptList As New ArrayList
            ' Each receipt row becomes its own ASObject; the optional columns below are added only
            ' when the query returned them.
            Dim dt As DataTable = CType(ExpRpt("expenseReceipts"), DataTable)
            For Each dr As DataRow In dt.Rows
                ExpRptDetails = New ASObject
                ExpRptDetails.Add("expenseReceiptKey", Encrypt(dr("ExpenseReceiptKey")))
                ExpRptDetails.Add("actualUnitCost", dr("ActualUnitCost"))
                ExpRptDetails.Add("actualCost", dr("ActualCost"))
                ExpRptDetails.Add("actualQty", dr("ActualQty"))
                ExpRptDetails.Add("billableCost", dr("BillableCost"))
                ExpRptDetails.Add("description", dr("Description"))
                ExpRptDetails.Add("expenseDate", dr("ExpenseDate"))
                ExpRptDetails.Add("projectNumber", dr("ProjectNumber"))
                ExpRptDetails.Add("projectName", dr("ProjectName"))
                setProjectResponseKey(ExpRptDetails, dr("ProjectKey"))
                ExpRptDetails.Add("pTotalCost", dr("PTotalCost"))
                ExpRptDetails.Add("taskID", dr("TaskID"))
                ExpRptDetails.Add("taskName", dr("TaskName"))
                ExpRptDetails.Add("itemID", dr("ItemID"))
                ExpRptDetails.Add("itemName", dr("ItemName"))
                ExpRptDetails.Add("markup", dr("Markup"))
                ExpRptDetails.Add("commentsLine", dr("Comments"))
                ' Billable and PaperReceipt are converted to booleans; the GL key below is
                ' encrypted instead.
                addOptionalExpenseReceiptField(ExpRptDetails, dr, "Billable", "billable", True)
                addOptionalExpenseReceiptField(ExpRptDetails, dr, "PaperReceipt", "paperReceipt", True)
                addOptionalExpenseReceiptField(ExpRptDetails, dr, "AttachmentCount", "attachmentCount")
                addOptionalExpenseReceiptField(ExpRptDetails, dr, "GLAccountKey", "expenseGLAccountKey", False, True)
                addOptionalExpenseReceiptField(ExpRptDetails, dr, "GLAccountNumber", "expenseGLAccountNumber")
                addOptionalExpenseReceiptField(ExpRptDetails, dr, "GLAccountDescription", "expenseGLAccountName")
                addOptionalExpenseReceiptField(ExpRptDetails, dr, "GLAccountName", "expenseGLAccountFullName")
                receiptList.Add(ExpRptDetails)
            Next
            response.Add("expenseReceipts", receiptList)
            Return response
        End Function

        ''' <summary>
        ''' A missing source key leaves the destination key out altogether rather than setting it to
        ''' Nothing.
        ''' </summary>
        Private Sub addOptionalExpenseHeaderField(destination As ASObject, source As ASObject, sourceName As String, destinationName As String)
            If source.ContainsKey(sourceName) Then destination.Add(destinationName, source(sourceName))
        End Sub

        ''' <summary>
        ''' Output depends on the column: an absent column adds no key, a DB null sets Nothing, and
        ''' otherwise the value is converted according to the flags.
        ''' </summary>
        Private Sub addOptionalExpenseReceiptField(destination As ASObject, source As DataRow, sourceName As String, destinationName As String, Optional asBoolean As Boolean = False, Optional encryptKey As Boolean = False)
            If Not source.Table.Columns.Contains(sourceName) Then Return
            If source.IsNull(sourceName) Then
                destination(destinationName) = Nothing
            Else
                Dim v As Object = source(sourceName)
                If asBoolean Then
                    ' Any nonzero number counts as true: 1 gives True, 0 or blank gives False.
                    destination(destinationName) = u.OverrideBlank(v, 0L, "") <> 0
                ElseIf encryptKey Then
                    Dim key As Long = u.OverrideBlank(v, 0L, "")
                    ' A key of 0 or below leaves the destination key unset, so it is omitted from
                    ' the receipt.
                    If key > 0 Then destination(destinationName) = Encrypt(key)
                Else
                    destination(destinationName) = v
                End If
            End If
        End Sub

    End Class

End Namespace
