' Handles invoice requests for an HTTP API. GET returns one invoice's header and lines, POST adds
' batches of up to 100 invoices and PUT updates them through the EDI invoice import, and DELETE
' removes an invoice when the AllowAPIDeletes setting is on. Reads and deletes go through
' ClientInvoice, loaded by getInvoiceByInvoiceKey. Writes map each incoming row's camel-case
' fields onto the import's field names with addInvoiceFields or addInvoiceFieldsFusion before
' calling ProcessData. POST and PUT first read the company's preference row, which decides the
' mapper and sets the home currency that the alternate mapper compares against.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Configuration
Imports System.IO
Imports WJAPP
Imports Google.Dfa
Namespace WJAPP.API
Public Class Invoices
Inherits APIBase
    ''' <summary>
    ''' Home currency from the company's tPreference row, filled by postHandler and putHandler
    ''' before their row loops. addInvoiceFieldsFusion treats a row whose currencyID is blank or
    ''' equal to this value as home currency, with rate 1.
    ''' </summary>
    Private msHomeCurrencyID As String = ""
    ''' <summary>
    ''' Set to 1 by postHandler and putHandler when the company's Customizations text contains
    ''' "minero" in any letter case. It then routes every row to addInvoiceFieldsFusion instead of
    ''' addInvoiceFields. No code here sets it back to 0.
    ''' </summary>
    Private miMineRo As Integer = 0

    Sub New(path As String)
        Me.path = path

    End Sub


    ''' <summary>
    ''' Deletes one invoice named by the invoiceNumber query value. The number is resolved to a key
    ''' with ag.ValidInvoice, the full invoice is loaded, and its loaded header is handed to
    ''' ClientInvoice.deleteData. The delete therefore works from the stored record rather than from
    ''' raw request values.
    ''' </summary>
    Public Overrides Sub deleteHandler()

        Dim mbAllowAPIDeletes As Boolean
        Dim moInvoice As WJAPP.Modules.Billing.ClientInvoice
        Dim moReq As GALTEVIO.Framework.RemoteObjectRequest
        Dim moResult As ASObject
        Dim custom As ASObject

        ' Deletes are off unless the AllowAPIDeletes app setting converts to True. convertBoolean
        ' is given False as its default, and a False result answers the request as invalid before
        ' anything is loaded.
        mbAllowAPIDeletes = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

        If Not mbAllowAPIDeletes Then
            responseInvalid()
            Exit Sub
        End If

        moInvoice = New WJAPP.Modules.Billing.ClientInvoice
        moReq = New RemoteObjectRequest(companyKey, userKey)
        moResult = New ASObject
        custom = New ASObject

        Try
            ' A request with no query keys, with no invoiceNumber key, or with an empty
            ' invoiceNumber ends with error code -504 and no delete.
            If Me.request.QueryString.HasKeys Then
                If Not Me.request.QueryString.Item("invoiceNumber") Is Nothing Then
                    If Me.request.QueryString.Item("invoiceNumber").Length > 0 Then
                        Dim invoiceNumber As String = Me.request.QueryString.Item("invoiceNumber")

                        Dim invoiceKey As Integer = ag.ValidInvoice(companyKey, invoiceNumber)
                        custom = getInvoiceByInvoiceKey(invoiceKey)

                        moReq.clearParams()
                        ' Both the key and the whole header come from the loaded invoice's
                        ' data.header entry. If the load returned nothing usable, this indexing
                        ' fails and the catch reports it as an unknown error.
                        moReq.addParam("InvoiceKey", custom.Item("data")("header")("InvoiceKey"))
                        moReq.addParam("invoice", custom.Item("data")("header"))
                        moInvoice.deleteData(moReq)

                        moResult.Add("message", "Invoice Deleted.")

                        Me.appendSuccess(moResult)
                    Else
                        Me.errors.Add("-504")
                    End If
                Else
                    Me.errors.Add("-504")
                End If
            Else
                Me.errors.Add("-504")
            End If

        Catch ex As Exception
            ' Any exception from the lookup, the load or the delete becomes an "Unknown error"
            ' entry carrying the exception message. Nothing is rethrown.
            appendError("Unknown error: " & ex.Message)
        Finally
        End Try
    End Sub

    'Get Invoices
    Public Overrides Sub getHandler()

        Dim lsInvoiceNumber As String

        ' Inferred as Long from the 0L literal, which matches the key parameter of LoadAPIDetail.
        Dim liInvoiceKey = 0L

        Dim con As APIEntityDetailResult

        Try
            ' An encrypted invoiceKey query value takes precedence over invoiceNumber; the number
            ' is looked up only when invoiceKey is blank. With neither value present, error -4 is
            ' added and nothing else runs.
            If Me.request.QueryString.HasKeys Then
                If (u.OverrideBlank(request.QueryString("invoiceKey")).Length > 0) Then
                    ' Decrypt reverses the Encrypt applied to the keys that postHandler and
                    ' putHandler return.
                    liInvoiceKey = Decrypt(request.QueryString("invoiceKey"))
                ElseIf u.OverrideBlank(request.QueryString("invoiceNumber")).Length > 0 Then
                    lsInvoiceNumber = request.QueryString("invoiceNumber")
                    liInvoiceKey = ag.ValidInvoice(companyKey, lsInvoiceNumber)
                Else
                    errors.Add("-4")
                    Exit Sub
                End If

                con = LoadAPIDetail(liInvoiceKey)
                ' AccessDenied answers 401, and any status other than Allowed answers 404. Both
                ' branches set the HTTP status with setupResponse and stop before any data is
                ' added.
                If con.Status = APIEntityDetailStatus.AccessDenied Then
                    appendError("Access Denied.  Your user token does not have the proper permission to view this invoice.  Contact your administrator.", "", 0, APIBase.StatusCodes.UNAUTHORIZED)
                    APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED)
                    Exit Sub
                ElseIf con.Status <> APIEntityDetailStatus.Allowed Then
                    Me.appendError("Invoice not found.", "", 0, APIBase.StatusCodes.NOT_FOUND)
                    APIBase.setupResponse(context, APIBase.StatusCodes.NOT_FOUND)
                    Exit Sub
                End If

                ' On success, the response data carries the header and detail structure built by
                ' LoadAPIDetail under "invoice".
                Me.data.Add("invoice", con.Record)

            Else
                ' A request with no query string at all gets the same -4 code as one that is
                ' missing both keys.
                errors.Add("-4")
            End If
        Catch ex As Exception
            Me.appendError("Unknown error: " & ex.Message)
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Loads an invoice and classifies it as not found, denied or allowed. Order matters here: the
    ''' denial flag is checked before response errors, so a denied load is reported as denied rather
    ''' than not found. An allowed result holds the header as an ArrayList, with the invoice number
    ''' filled in if needed, and the detail converted from the lines table.
    ''' </summary>
    Friend Function LoadAPIDetail(ByVal key As Long) As APIEntityDetailResult
        Dim custom As ASObject
        Dim result As ASObject

        custom = Me.getInvoiceByInvoiceKey(key)

        ' Errors / missing entity results
        If (custom Is Nothing) Then
            Return APIEntityDetailResult.NotFoundResult("invoices", key)
        End If

        ' Security check
        If u.OverrideBlank(custom("accessDenied"), False, "") Then
            Return APIEntityDetailResult.DeniedResult("invoices", key)
        End If

        ' A response carrying errors, or one without a data entry, is reported as not found, the
        ' same as a Nothing load.
        If (RemoteObjectRequest.responseErrorsExist(custom) OrElse (Not custom.ContainsKey("data"))) Then
            Return APIEntityDetailResult.NotFoundResult("invoices", key)
        End If

        ' Success
        result = New ASObject

        ' The header is converted to an ArrayList so that ensureInvoiceNumber can inspect and
        ' change its first element in place.
        Dim header As ArrayList = getArrayListFromASObject(custom("data")("header"))
        ensureInvoiceNumber(header, key)
        result("header") = header
        result("detail") = getArrayListFromDataTable(custom("data")("lines"))
        Return APIEntityDetailResult.AllowedResult("invoices", key, result)
    End Function

    ''' <summary>
    ''' Makes sure the first header record carries an invoiceNumber. When that entry is missing or
    ''' blank, the number is read directly from tInvoice for this key. The query is limited to the
    ''' caller's companyKey, so a key belonging to another company yields nothing. An empty header,
    ''' or a first element that is not an ASObject, is left as it is.
    ''' </summary>
    Private Sub ensureInvoiceNumber(header As ArrayList, ByVal invoiceKey As Long)
        If (header Is Nothing OrElse header.Count = 0) Then Exit Sub

        Dim oHeader As ASObject = TryCast(header(0), ASObject)
        If (oHeader Is Nothing) Then Exit Sub

        If (oHeader.ContainsKey("invoiceNumber")) AndAlso (u.OverrideBlank(oHeader("invoiceNumber")).Length > 0) Then Exit Sub

        ' Clears parameters left on the shared data object d by earlier queries before binding
        ' these two.
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", invoiceKey)
        d.AddParameter("@CompanyKey", companyKey)
        Dim lioInvoiceNumber = d.ExecScalar(CommandType.Text, "SELECT InvoiceNumber FROM tInvoice (NOLOCK) WHERE InvoiceKey=@InvoiceKey AND CompanyKey=@CompanyKey")
        ' The scalar can be Nothing or DBNull when no row matches; applyInvoiceNumberFallback
        ' ignores both.
        applyInvoiceNumberFallback(header, lioInvoiceNumber)
    End Sub

    ''' <summary>
    ''' Writes value into the first header record's invoiceNumber only when that entry is missing or
    ''' whitespace and value converts to a non-empty string. For example, a header lacking
    ''' invoiceNumber with value "INV-100" gains "INV-100", while value DBNull leaves it unchanged.
    ''' The method is Shared because it uses only its arguments.
    ''' </summary>
    Private Shared Sub applyInvoiceNumberFallback(header As ArrayList, value As Object)
        If (header Is Nothing OrElse header.Count = 0 OrElse value Is Nothing OrElse Convert.IsDBNull(value)) Then Exit Sub

        Dim oHeader As ASObject = TryCast(header(0), ASObject)
        If (oHeader Is Nothing) Then Exit Sub

        If (oHeader.ContainsKey("invoiceNumber")) AndAlso (Not String.IsNullOrWhiteSpace(Convert.ToString(oHeader("invoiceNumber")))) Then Exit Sub

        Dim lsInvoiceNumber = Convert.ToString(value)
        If (lsInvoiceNumber.Length > 0) Then oHeader("invoiceNumber") = lsInvoiceNumber
    End Sub

    'Add Invoice
    Public Overrides Sub postHandler()

        ' Adds a batch of invoices through one EDI importer of type Invoices, created once per
        ' request. Each row is handled on its own, so a failing row adds its error and the loop
        ' moves on to the next row.
        Dim loEDI As WJAPP.Framework.EDI

        loEDI = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Invoices, Me.companyKey, Me.userKey)

        Dim oError As New com.TheSilentGroup.Fluorine.ASObject
        Dim oResult As New com.TheSilentGroup.Fluorine.ASObject
        Dim oParameters As New com.TheSilentGroup.Fluorine.ASObject
        Dim liINVKey As Long
        Dim msCustom As String
        Dim moDR As DataRow
        Dim moRow As Object

        ' More than 100 rows returns -900 with status 429, and an empty array returns -901 with
        ' status 400. In both cases no row is imported; for example, 101 rows are rejected as a
        ' whole.
        If parms("array").Length > 100 Then
            oError.Clear()
            oError.Add("error", responseErrors("-900", "addinvoice"))
            appendError(oError)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            oError.Clear()
            oError.Add("error", responseErrors("-901", "addinvoice"))
            appendError(oError)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        'DEAL WITH SPECIAL FIELD MAPPING

        msCustom = ""

        'RETRIEVE CUSTOMIZATIONS VALUE FROM PREFERENCES
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        ' Reading preferences before the loop fixes the mapper and the home currency for every row
        ' in the batch. When no preference row is found, both fields keep the values they already
        ' had.
        moDR = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = @CompanyKey")

        If d.Populated Then
            msCustom = u.OverrideNull(moDR("Customizations"), "")
            ' Lower-casing makes the "minero" test case-insensitive, so "MineRo" also matches.
            msCustom = msCustom.ToLower
            'CHECK FOR FUSION CUSTOMIZATION
            If msCustom.Contains("minero") Then
                miMineRo = 1
            End If

            'GET PREFERENCE SETTING FOR HOME CURRENCY TO USE IF CURRENCY OR EXCHANGE RATE NOT PASSED IN
            msHomeCurrencyID = u.OverrideNull(moDR("CurrencyID"), "")

        End If

        For Each moRow In parms("array")

            ' New objects are created for each row so that one row's error or parameters do not
            ' carry into the next row's response.
            oError = New ASObject
            oParameters = New ASObject

            ' A blank invoiceNumber is rejected with -902 before any mapping is done.
            If u.OverrideBlank(moRow("invoiceNumber")).Length = 0 Then
                oError.Add("error", responseErrors("-902", "addinvoice"))
                appendError(oError)
                Continue For
            End If

            ' The AddInvoice flag is mapped from addInvoice only on this add path; putHandler does
            ' not map it.
            MyBase.addField(oParameters, moRow, "AddInvoice", "addInvoice", False, 1)
            If miMineRo = 1 Then
                addInvoiceFieldsFusion(oParameters, moRow)
            Else
                addInvoiceFields(oParameters, moRow)
            End If

            ' Set before every ProcessData call. The mapped details array travels in the same
            ' parameters as the header.
            loEDI.parentChildMode = True

            'RUN VALIDATIONS BEFORE SENDING ON TO EDI        
            liINVKey = ag.ValidInvoice(companyKey, oParameters.Item("InvoiceNumber"))
            ' ValidInvoice resolves the number to a key within companyKey. A positive key means
            ' the number already resolves to an invoice, so the add is refused for this row.
            If liINVKey > 0 Then
                oError.Clear()
                oError.Add("error", "The Invoice Number is invalid")
                appendError(oError)
                Continue For
            End If

            'NOW SEND IMPORT PARAMETERS INTO EDI
            oResult = loEDI.ProcessData(oParameters, True)

            ' On import errors, the row's gridKey, if present, is stored on the gridKey member
            ' before responseErrors formats the error for this row.
            If oResult.ContainsKey("errors") Then
                If u.OverrideBlank(moRow("gridKey")).Length > 0 Then gridKey = moRow("gridKey")
                oError.Add("error", responseErrors(oResult, "addinvoice", StatusCodes.BAD_REQUEST))
                appendError(oError)
            Else

                ' The key comes from the ProcessData result and is returned encrypted only when it
                ' is positive.
                liINVKey = oResult.Item("InvoiceKey")
                If liINVKey > 0 Then
                    oError.Add("invoiceKey", Encrypt(liINVKey))
                End If

                setDetailKeys(moRow, oResult("keyMap"), "invoiceDetailKey")

                ' The original request row, after setDetailKeys has been applied with the import's
                ' keyMap, is returned under data next to the encrypted key.
                oError.Add("data", moRow)
                appendSuccess(oError)

            End If

        Next


    End Sub

    'Update Invoice
    Public Overrides Sub putHandler()

        ' Updates a batch of invoices and follows postHandler step by step, with three
        ' differences. Rows are not checked for a blank invoiceNumber, AddInvoice is not mapped,
        ' and the resolved invoice key is placed on the parameters instead of being treated as a
        ' conflict.
        Dim loEDI As WJAPP.Framework.EDI
        Dim oError As New com.TheSilentGroup.Fluorine.ASObject
        Dim oParameters As New com.TheSilentGroup.Fluorine.ASObject
        Dim oResult As New com.TheSilentGroup.Fluorine.ASObject
        Dim liINVKey As Long = 0
        Dim msCustom As String
        Dim moDR As DataRow
        Dim moRow As Object

        log("Inside put Handler", Me.context.Request.HttpMethod)
        loEDI = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Invoices, Me.companyKey, Me.userKey)
        ' Same batch limits and codes as postHandler, including the "addinvoice" label in the
        ' formatted error.
        If parms("array").Length > 100 Then
            oError.Clear()
            oError.Add("error", responseErrors("-900", "addinvoice"))
            appendError(oError)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            oError.Clear()
            oError.Add("error", responseErrors("-901", "addinvoice"))
            appendError(oError)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        'DEAL WITH SPECIAL FIELD MAPPING
        msCustom = ""
        'RETRIEVE CUSTOMIZATIONS VALUE FROM PREFERENCES
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        moDR = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = @CompanyKey")

        ' Same preference handling as postHandler; it sets the mapper and home currency for the
        ' whole batch.
        If d.Populated Then
            msCustom = u.OverrideNull(moDR("Customizations"), "")
            msCustom = msCustom.ToLower
            'CHECK FOR FUSION CUSTOMIZATION
            If msCustom.Contains("minero") Then
                miMineRo = 1
            End If

            'GET PREFERENCE SETTING FOR HOME CURRENCY TO USE IF CURRENCY OR EXCHANGE RATE NOT PASSED IN
            msHomeCurrencyID = u.OverrideNull(moDR("CurrencyID"), "")
        End If

        For Each moRow In parms("array")

            oError = New ASObject
            oParameters = New ASObject

            If miMineRo = 1 Then
                addInvoiceFieldsFusion(oParameters, moRow)
            Else
                addInvoiceFields(oParameters, moRow)
            End If


            loEDI.parentChildMode = True

            'RUN VALIDATIONS BEFORE SENDING ON TO EDI        
            liINVKey = ag.ValidInvoice(companyKey, oParameters.Item("InvoiceNumber"))
            ' Only a negative result is refused. Any other result, including 0, is written to
            ' InvoiceKey.
            If liINVKey < 0 Then
                oError.Clear()
                oError.Add("error", "The Invoice Number is invalid")
                appendError(oError)
                Continue For
            Else
                ' Neither mapper sets InvoiceKey, so this resolved key is the only one the import
                ' receives.
                oParameters("InvoiceKey") = liINVKey
            End If

            oResult = loEDI.ProcessData(oParameters, True)

            ' Error and success handling match postHandler, including the encrypted key and the
            ' echoed row.
            If oResult.ContainsKey("errors") Then
                If u.OverrideBlank(moRow("gridKey")).Length > 0 Then gridKey = moRow("gridKey")
                oError.Add("error", responseErrors(oResult, "addinvoice", StatusCodes.BAD_REQUEST))
                appendError(oError)
            Else

                liINVKey = oResult.Item("InvoiceKey")
                If liINVKey > 0 Then
                    oError.Add("invoiceKey", Encrypt(liINVKey))
                End If

                setDetailKeys(moRow, oResult("keyMap"), "invoiceDetailKey")

                oError.Add("data", moRow)
                appendSuccess(oError)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies header fields from the camel-case request row to the import's field names with
    ''' addField, then builds the details array from the row's details list. Mapping is by name
    ''' pairs only, so a new field must be added here and in addInvoiceFieldsFusion to behave the
    ''' same under both mappers.
    ''' </summary>
    Private Sub addInvoiceFields(dest As ASObject, src As ASObject)

        ' The base class's isImport value is put on every parameter set.
        dest("isImport") = isImport

        Dim ArrDetailData As New ArrayList
        Dim ObjDetailData As New ASObject

        MyBase.addField(dest, src, "InvoiceNumber", "invoiceNumber")
        MyBase.addField(dest, src, "ClassKey", "classID")
        MyBase.addField(dest, src, "ClientKey", "clientKey")
        MyBase.addField(dest, src, "ContactName", "contactName")
        MyBase.addField(dest, src, "CurrencyID", "currencyID")
        MyBase.addField(dest, src, "ProjectKey", "projectKey")
        MyBase.addField(dest, src, "OfficeKey", "officeKey")
        MyBase.addField(dest, src, "AdvanceBill", "advanceBill")
        MyBase.addField(dest, src, "InvoiceDate", "invoiceDate")
        MyBase.addField(dest, src, "PostingDate", "postingDate")
        MyBase.addField(dest, src, "Posted", "posted")
        MyBase.addField(dest, src, "DueDate", "dueDate")
        MyBase.addField(dest, src, "ARAccountKey", "aRAccountKey")
        MyBase.addField(dest, src, "TermsKey", "termsKey")
        MyBase.addField(dest, src, "HeaderComment", "headerComment")
        MyBase.addField(dest, src, "InvoiceTemplateKey", "invoiceTemplateKey")
        MyBase.addField(dest, src, "UserDefined1", "userDefined1")
        MyBase.addField(dest, src, "UserDefined2", "userDefined2")
        MyBase.addField(dest, src, "UserDefined3", "userDefined3")
        MyBase.addField(dest, src, "UserDefined4", "userDefined4")
        MyBase.addField(dest, src, "UserDefined5", "userDefined5")
        MyBase.addField(dest, src, "UserDefined6", "userDefined6")
        MyBase.addField(dest, src, "UserDefined7", "userDefined7")
        MyBase.addField(dest, src, "UserDefined8", "userDefined8")
        MyBase.addField(dest, src, "UserDefined9", "userDefined9")
        MyBase.addField(dest, src, "UserDefined10", "userDefined10")
        MyBase.addField(dest, src, "PostCreatedDate", "postCreatedDate")
        MyBase.addField(dest, src, "SalesTaxKey", "salesTaxKey")
        MyBase.addField(dest, src, "SalesTax2Key", "salesTax2Key")
        MyBase.addField(dest, src, "Approved", "approved")
        MyBase.addField(dest, src, "ApprovedByKey", "approvedByKey")
        MyBase.addField(dest, src, "ApprovalComment", "approvalComment")
        MyBase.addField(dest, src, "ApprovalDate", "approvalDate")
        MyBase.addField(dest, src, "GLCompanyKey", "glCompanyKey")
        MyBase.addField(dest, src, "OpeningTransaction", "openingTransaction")
        MyBase.addField(dest, src, "CampaignKey", "campaignKey")
        MyBase.addField(dest, src, "LayoutKey", "layoutKey")
        ' These source names do not follow the target-minus-Key pattern: alternativePayer feeds
        ' AlternatePayerKey and billingGroup feeds BillingGroupKey.
        MyBase.addField(dest, src, "AlternatePayerKey", "alternativePayer")
        MyBase.addField(dest, src, "BillingGroupKey", "billingGroup")
        MyBase.addField(dest, src, "Emailed", "emailed", False, 0)
        MyBase.addField(dest, src, "ExchangeRate", "exchangeRate", False, 1)
        MyBase.addField(dest, src, "GLCExchangeRate", "glcExchangeRate", False, 1)


        ' When details is present but Nothing, the method exits without a details entry. Because
        ' this is the last step, the header fields already mapped remain.
        If src.ContainsKey("details") Then
            Dim iRows As Integer = 0
            If src.Item("details") Is Nothing Then Exit Sub
            For Each moRow As ASObject In src.Item("details")
                ' Each detail row gets the parent's importMap, written into the request's own row
                ' objects before that line's fields are mapped.
                If src.ContainsKey("importMap") Then moRow("importMap") = src.Item("importMap")
                ObjDetailData = New ASObject
                ' Each line passes a distinct negative counter with its InvoiceDetailKey mapping:
                ' -1 for the first line, -2 for the second, and so on.
                iRows = iRows - 1
                MyBase.addField(ObjDetailData, moRow, "InvoiceDetailKey", "invoiceDetailKey", True, iRows)
                ' InvoiceLineKey mirrors whatever value InvoiceDetailKey ended up with, so both
                ' names carry the same value.
                ObjDetailData("InvoiceLineKey") = ObjDetailData("InvoiceDetailKey")
                MyBase.addField(ObjDetailData, moRow, "LineSubject", "lineSubject")
                MyBase.addField(ObjDetailData, moRow, "LineDescription", "lineDescription")
                MyBase.addField(ObjDetailData, moRow, "ClassKey", "classID")
                MyBase.addField(ObjDetailData, moRow, "ProjectKey", "projectKey")
                MyBase.addField(ObjDetailData, moRow, "TaskKey", "taskKey")
                MyBase.addField(ObjDetailData, moRow, "OfficeKey", "officeKey")
                MyBase.addField(ObjDetailData, moRow, "DepartmentKey", "departmentKey")
                MyBase.addField(ObjDetailData, moRow, "SalesAccountKey", "salesAccountKey")
                MyBase.addField(ObjDetailData, moRow, "Quantity", "quantity")
                MyBase.addField(ObjDetailData, moRow, "UnitAmount", "unitAmount")
                MyBase.addField(ObjDetailData, moRow, "TotalAmount", "totalAmount")
                MyBase.addField(ObjDetailData, moRow, "SalesTax1Amount", "salesTax1Amount")
                MyBase.addField(ObjDetailData, moRow, "SalesTax2Amount", "salesTax2Amount")
                MyBase.addField(ObjDetailData, moRow, "Taxable", "taxable")
                MyBase.addField(ObjDetailData, moRow, "Taxable2", "taxable2")
                MyBase.addField(ObjDetailData, moRow, "CampaignSegmentKey", "campaignSegmentKey")
                MyBase.addField(ObjDetailData, moRow, "RetainerKey", "retainerKey")
                MyBase.addField(ObjDetailData, moRow, "WorkTypeKey", "workTypeKey")
                MyBase.addField(ObjDetailData, moRow, "Entity", "entity")
                MyBase.addField(ObjDetailData, moRow, "EntityKey", "entityKey")
                MyBase.addField(ObjDetailData, moRow, "TargetGLCompanyKey", "targetGLCompanyKey")
                MyBase.addField(ObjDetailData, moRow, "DisplayOption", "displayOption")
                MyBase.addField(ObjDetailData, moRow, "ChildGridKey", "childGridKey")
                ArrDetailData.Add(ObjDetailData)
            Next
            ' ToArray turns the list into an Object array before it is stored under details.
            dest.Add("details", ArrDetailData.ToArray)
        End If

    End Sub

    ''' <summary>
    ''' Mapping used when the company's Customizations preference contains "minero". Header and
    ''' line fields match addInvoiceFields, except that GLCExchangeRate is not mapped and
    ''' ExchangeRate is set by the rules at the end.
    ''' </summary>
    Private Sub addInvoiceFieldsFusion(dest As ASObject, src As ASObject)

        Dim liTotalAmount As Double
        Dim liHomeTotalAmount As Double
        Dim liExchangeRate As Double
        Dim msCurrencyID As String


        dest("isImport") = isImport

        Dim ArrDetailData As New ArrayList
        Dim ObjDetailData As New ASObject

        MyBase.addField(dest, src, "InvoiceNumber", "invoiceNumber")
        MyBase.addField(dest, src, "ClassKey", "classID")
        MyBase.addField(dest, src, "ClientKey", "clientKey")
        MyBase.addField(dest, src, "ContactName", "contactName")
        MyBase.addField(dest, src, "CurrencyID", "currencyID")
        MyBase.addField(dest, src, "ProjectKey", "projectKey")
        MyBase.addField(dest, src, "OfficeKey", "officeKey")
        MyBase.addField(dest, src, "AdvanceBill", "advanceBill")
        MyBase.addField(dest, src, "InvoiceDate", "invoiceDate")
        MyBase.addField(dest, src, "PostingDate", "postingDate")
        MyBase.addField(dest, src, "Posted", "posted")
        MyBase.addField(dest, src, "DueDate", "dueDate")
        MyBase.addField(dest, src, "ARAccountKey", "aRAccountKey")
        MyBase.addField(dest, src, "TermsKey", "termsKey")
        MyBase.addField(dest, src, "HeaderComment", "headerComment")
        MyBase.addField(dest, src, "InvoiceTemplateKey", "invoiceTemplateKey")
        MyBase.addField(dest, src, "UserDefined1", "userDefined1")
        MyBase.addField(dest, src, "UserDefined2", "userDefined2")
        MyBase.addField(dest, src, "UserDefined3", "userDefined3")
        MyBase.addField(dest, src, "UserDefined4", "userDefined4")
        MyBase.addField(dest, src, "UserDefined5", "userDefined5")
        MyBase.addField(dest, src, "UserDefined6", "userDefined6")
        MyBase.addField(dest, src, "UserDefined7", "userDefined7")
        MyBase.addField(dest, src, "UserDefined8", "userDefined8")
        MyBase.addField(dest, src, "UserDefined9", "userDefined9")
        MyBase.addField(dest, src, "UserDefined10", "userDefined10")
        MyBase.addField(dest, src, "PostCreatedDate", "postCreatedDate")
        MyBase.addField(dest, src, "SalesTaxKey", "salesTaxKey")
        MyBase.addField(dest, src, "SalesTax2Key", "salesTax2Key")
        MyBase.addField(dest, src, "Approved", "approved")
        MyBase.addField(dest, src, "ApprovedByKey", "approvedByKey")
        MyBase.addField(dest, src, "ApprovalComment", "approvalComment")
        MyBase.addField(dest, src, "ApprovalDate", "approvalDate")
        MyBase.addField(dest, src, "GLCompanyKey", "glCompanyKey")
        MyBase.addField(dest, src, "OpeningTransaction", "openingTransaction")
        MyBase.addField(dest, src, "CampaignKey", "campaignKey")
        MyBase.addField(dest, src, "LayoutKey", "layoutKey")
        MyBase.addField(dest, src, "AlternatePayerKey", "alternativePayer")
        MyBase.addField(dest, src, "BillingGroupKey", "billingGroup")
        MyBase.addField(dest, src, "Emailed", "emailed", False, 0)

        'GET EXCHANGE RATE
        msCurrencyID = GetFieldValueString(src, "currencyID")
        ' The exchange rate is read with 6 decimals. A missing, blank or unreadable value gives 0,
        ' which the rules below treat as "not given".
        liExchangeRate = GetFieldValueNumeric(src, "exchangeRate", 6)
        ' Both sums start at 0 and add each line's amounts, read with the default 2-decimal
        ' rounding.
        liTotalAmount = 0 'CALC BASED ON DETAILS
        liHomeTotalAmount = 0 'CALC BASED ON DETAILS

        If src.ContainsKey("details") Then
            Dim iRows As Integer = 0
            ' Unlike addInvoiceFields, a Nothing details entry only skips the loop; it still falls
            ' through to the exchange-rate rules.
            If Not src.Item("details") Is Nothing Then
                For Each moRow As ASObject In src.Item("details")
                    If src.ContainsKey("importMap") Then moRow("importMap") = src.Item("importMap")
                    ObjDetailData = New ASObject
                    iRows = iRows - 1
                    MyBase.addField(ObjDetailData, moRow, "InvoiceDetailKey", "invoiceDetailKey", True, iRows)
                    ObjDetailData("InvoiceLineKey") = ObjDetailData("InvoiceDetailKey")
                    MyBase.addField(ObjDetailData, moRow, "LineSubject", "lineSubject")
                    MyBase.addField(ObjDetailData, moRow, "LineDescription", "lineDescription")
                    MyBase.addField(ObjDetailData, moRow, "ClassKey", "classID")
                    MyBase.addField(ObjDetailData, moRow, "ProjectKey", "projectKey")
                    MyBase.addField(ObjDetailData, moRow, "TaskKey", "taskKey")
                    MyBase.addField(ObjDetailData, moRow, "OfficeKey", "officeKey")
                    MyBase.addField(ObjDetailData, moRow, "DepartmentKey", "departmentKey")
                    MyBase.addField(ObjDetailData, moRow, "SalesAccountKey", "salesAccountKey")
                    MyBase.addField(ObjDetailData, moRow, "Quantity", "quantity")
                    MyBase.addField(ObjDetailData, moRow, "UnitAmount", "unitAmount")
                    MyBase.addField(ObjDetailData, moRow, "TotalAmount", "totalAmount")
                    MyBase.addField(ObjDetailData, moRow, "SalesTax1Amount", "salesTax1Amount")
                    MyBase.addField(ObjDetailData, moRow, "SalesTax2Amount", "salesTax2Amount")
                    MyBase.addField(ObjDetailData, moRow, "Taxable", "taxable")
                    MyBase.addField(ObjDetailData, moRow, "Taxable2", "taxable2")
                    MyBase.addField(ObjDetailData, moRow, "CampaignSegmentKey", "campaignSegmentKey")
                    MyBase.addField(ObjDetailData, moRow, "RetainerKey", "retainerKey")
                    MyBase.addField(ObjDetailData, moRow, "WorkTypeKey", "workTypeKey")
                    MyBase.addField(ObjDetailData, moRow, "Entity", "entity")
                    MyBase.addField(ObjDetailData, moRow, "EntityKey", "entityKey")
                    MyBase.addField(ObjDetailData, moRow, "TargetGLCompanyKey", "targetGLCompanyKey")
                    MyBase.addField(ObjDetailData, moRow, "DisplayOption", "displayOption")
                    MyBase.addField(ObjDetailData, moRow, "ChildGridKey", "childGridKey")

                    liTotalAmount = liTotalAmount + GetFieldValueNumeric(moRow, "totalAmount")
                    ' hcTotalAmount is read from each line only for this sum and is not mapped
                    ' onto the line.
                    liHomeTotalAmount = liHomeTotalAmount + GetFieldValueNumeric(moRow, "hcTotalAmount")

                    ArrDetailData.Add(ObjDetailData)
                Next
                dest.Add("details", ArrDetailData.ToArray)
            End If
        End If

        ' A blank currency, or one equal to the home currency, forces a rate of 1 and overrides
        ' any exchangeRate sent. If no home currency was loaded, only a blank currency takes this
        ' branch.
        If msCurrencyID.Length = 0 Or msCurrencyID = msHomeCurrencyID Then
            'HOME CURRENCY SO JUST SET EXCHANGE RATE TO 1
            dest.Item("ExchangeRate") = 1
            Exit Sub
        Else
            ' For any other currency, the rate is computed only when none was given and both sums
            ' are non-zero, which also avoids dividing by zero. For example, lines of 200.00 and
            ' 50.00 sum to 250.00; hcTotalAmount sums of 312.50 give 312.5 / 250 = 1.25. In any
            ' other case, the mapped exchangeRate is used as in addInvoiceFields.
            If msCurrencyID.Length > 0 And liExchangeRate = 0 And liTotalAmount <> 0 And liHomeTotalAmount <> 0 Then
                'CALCULATE EXCHANGE RATE
                liExchangeRate = u.Round((liHomeTotalAmount / liTotalAmount), 6)
                dest.Item("ExchangeRate") = liExchangeRate
            Else
                'PUT BACK ON FUSION PARAMTER
                MyBase.addField(dest, src, "ExchangeRate", "exchangeRate", False, 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a new request scoped to companyKey and userKey with InvoiceKey and an empty lists
    ''' parameter, and returns the loadModule output unchanged. LoadAPIDetail checks that output for
    ''' Nothing, errors and denial, while deleteHandler indexes into it directly.
    ''' </summary>
    Private Function getInvoiceByInvoiceKey(invoiceKey As Long) As ASObject

        Dim moReq As GALTEVIO.Framework.RemoteObjectRequest
        Dim ClientInvoice As WJAPP.Modules.Billing.ClientInvoice
        Dim output As ASObject

        moReq = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        ClientInvoice = New WJAPP.Modules.Billing.ClientInvoice

        moReq.clearParams()
        moReq.addParam("InvoiceKey", invoiceKey)
        moReq.addParam("lists", String.Empty)
        output = ClientInvoice.loadModule(moReq)

        Return output

    End Function

    ''' <summary>
    ''' Returns 0 for a missing key, for a value OverrideBlank treats as blank, or when reading
    ''' throws. roundingNumber is passed through to OverrideBlank, with a default of 2 decimals.
    ''' </summary>
    Private Function GetFieldValueNumeric(src As ASObject, srcField As String, Optional roundingNumber As Long = 2) As Double
        Dim rtn As Double = 0
        Try
            If src.ContainsKey(srcField) Then
                rtn = u.OverrideBlank(src(srcField), 0.0, "", roundingNumber)
            End If

        Catch ex As Exception
            rtn = 0
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Returns an empty string for a missing key, a blank value, or a read that throws, so callers
    ''' such as the currency check can test Length without a null check.
    ''' </summary>
    Private Function GetFieldValueString(src As ASObject, srcField As String) As String
        Dim rtn As String = ""
        Try
            If src.ContainsKey(srcField) Then
                rtn = u.OverrideBlank(src(srcField), "")
            End If

        Catch ex As Exception
            rtn = ""
        End Try
        Return rtn
    End Function


End Class
End Namespace
