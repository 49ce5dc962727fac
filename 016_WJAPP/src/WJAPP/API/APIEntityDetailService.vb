' Loads one approval record by entity name and key and returns it as a result tagged with a
' status, for the API layer. Load turns the entity name into a resource name through ResourceFor
' and sends the request to a handler for that entity. Most handlers are APIBase subclasses given
' this instance's company and user keys. Quote replies, tracking forms, revenue forecasts and
' billing worksheets are built by private loaders in this class. For allowed results only, Load
' then applies field security, rewrites date-like fields as round-trip text and attaches media.
' The forecast and billing builders flatten DataTable, DataRow and ASObject payloads through
' shared readers that tolerate missing fields. BuildApprovalEntityDetail wraps an allowed result
' in a resource/key/record envelope.
Imports System.Collections
Imports System.Data
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.API
''' <summary>
''' Each instance is bound to one company and user, held in read-only fields. Every load it performs
''' uses those keys.
''' </summary>
Public Class APIEntityDetailService
    Private ReadOnly companyKey As Long
    Private ReadOnly userKey As Long
    ''' <summary>
    ''' Built once per instance. It is consulted only when deciding whether parent and child billing
    ''' worksheet links are emitted.
    ''' </summary>
    Private ReadOnly rights As Rights
    ''' <summary>
    ''' Passed to APIFieldSecurity.Apply for every allowed result in Load.
    ''' </summary>
    Private ReadOnly fieldSecurityContext As APIFieldSecurityContext
    Private ReadOnly u As New Utilities
    ''' <summary>
    ''' The two collaborators take the same keys in a different order: Rights gets the user key
    ''' first, and the security context gets the company key first.
    ''' </summary>
    Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)
        Me.companyKey = companyKey
        Me.userKey = userKey
        rights = New Rights(userKey, companyKey, True)
        fieldSecurityContext = New APIFieldSecurityContext(companyKey, userKey)
    End Sub

    ''' <summary>
    ''' Returns Unsupported when the entity has no resource name, and NotFound for keys of zero or
    ''' below. It returns Failed when a handler returns Nothing, when an allowed result has no
    ''' record, or when anything throws (after logging). Denied and not-found results from handlers
    ''' are passed back with Record cleared. surface only affects the field security pass.
    ''' </summary>
    Public Function Load(ByVal entity As String, ByVal entityKey As Long, Optional ByVal surface As APIFieldSecuritySurface = APIFieldSecuritySurface.ApprovalDetail) As APIEntityDetailResult
        Dim resource = ResourceFor(entity)
        ' ResourceFor and the Select below list the same entity names. An entity added to only one
        ' of them ends in UnsupportedResult at one of the two checks.
        If resource.Length = 0 Then
            Return APIEntityDetailResult.UnsupportedResult(entityKey)
        End If

        ' Zero and negative keys are rejected before any handler is created. For example, tInvoice
        ' with key 0 yields NotFound for the invoices resource.
        If Not entityKey > 0 Then
            Return APIEntityDetailResult.NotFoundResult(resource, entityKey)
        End If

        Try
            Dim result As APIEntityDetailResult
            ' Every branch creates a fresh handler for this call, so no handler state carries over
            ' between loads.
            Select Case entity
                Case "tTimeSheet"
                    result = createHandler(New Timesheets(String.Empty)).LoadAPIDetail(entityKey)
                Case "tExpenseEnvelope"
                    result = createHandler(New ExpenseReports(String.Empty)).LoadAPIDetail(entityKey)
                Case "tEstimate"
                    result = createHandler(New Estimates(String.Empty)).LoadAPIDetail(entityKey)
                Case "tVoucher"
                    result = createHandler(New Vouchers(String.Empty)).LoadAPIDetail(entityKey)
                Case "tInvoice"
                    result = createHandler(New Invoices(String.Empty)).LoadAPIDetail(entityKey)
                Case "tPurchaseOrderPO"
                    result = createHandler(New PurchaseOrders(String.Empty)).LoadAPIDetail(entityKey)
                Case "tPurchaseOrderIO"
                    ' Insertion and broadcast orders call the two-argument LoadAPIDetail overload
                    ' with False. The other APIBase handlers use the one-argument form.
                    result = createHandler(New InsertionOrders(String.Empty)).LoadAPIDetail(entityKey, False)
                Case "tPurchaseOrderBC"
                    result = createHandler(New BroadcastOrders(String.Empty)).LoadAPIDetail(entityKey, False)
                Case "tVoucherCC"
                    result = createHandler(New CreditCardCharges(String.Empty)).LoadAPIDetail(entityKey)
                Case "tJournalEntry"
                    result = createHandler(New JournalEntries(String.Empty)).LoadAPIDetail(entityKey)
                Case "tReviewDeliverable"
                    result = createHandler(New Deliverables(String.Empty)).LoadAPIDetail(entityKey)
                Case "tRequest"
                    result = createHandler(New ProjectRequests(String.Empty)).LoadAPIDetail(entityKey)
                Case "submittedMeeting"
                    result = createHandler(New Meetings(String.Empty)).LoadAPIDetail(entityKey)
                Case "tTask"
                    result = createHandler(New Tasks(String.Empty)).LoadAPIDetail(entityKey)
                Case "tQuoteReply"
                    ' Quote replies are mapped from QuoteReplyService rather than loaded through
                    ' an APIBase handler.
                    result = loadQuoteReply(entityKey)
                Case "tActivity"
                    result = createHandler(New Conversations(String.Empty)).LoadAPIDetail(entityKey)
                Case "tForm"
                    ' Tracking forms, forecasts and billing worksheets go through module calls
                    ' that return ASObject responses, which the loaders below interpret.
                    result = loadTrackingForm(entityKey)
                Case "tForecast"
                    result = loadRevenueForecast(entityKey)
                ' Both billing entity names share one loader and the billingworksheets resource.
                Case "tBilling", "tBillingApprove"
                    result = loadBillingWorksheet(entityKey)
                Case Else
                    Return APIEntityDetailResult.UnsupportedResult(entityKey)
            End Select

            If result Is Nothing Then
                Return APIEntityDetailResult.FailedResult(resource, entityKey)
            End If

            ' For allowed results, the three passes run in a fixed order: field security, then
            ' date normalization, then attachments. Attachment data is merged last, so it does not
            ' go through date normalization.
            If result.Status = APIEntityDetailStatus.Allowed Then
                If result.Record Is Nothing Then
                    Return APIEntityDetailResult.FailedResult(resource, entityKey)
                End If

                Call APIFieldSecurity.Apply(surface, entity, result.Record, fieldSecurityContext)
                normalizeApprovalRecordDates(result.Record)
                ' Attachments are fetched only when NormalizeEntity gives a non-empty value other
                ' than INVALID. The normalized name, not the raw entity, is used for both the
                ' lookup and the merge.
                Dim attachmentEntity = WJAPP.Framework.Utility.AttachmentMediaService.NormalizeEntity(entity)
                If attachmentEntity <> "INVALID" AndAlso attachmentEntity.Length > 0 Then
                  Dim attachmentService As New WJAPP.Framework.Utility.AttachmentMediaService(companyKey, userKey)
                  attachmentService.ApplyAttachmentsToRecord(attachmentEntity, result.Record, attachmentService.GetAttachments(attachmentEntity, entityKey))
                End If
            Else
                ' A result that is not allowed never carries a record back to the caller, even if
                ' the handler filled one in.
                result.Record = Nothing
            End If

            Return result
        Catch x As Exception
            u.logError("Approval detail load failed for " & entity & " key " & CStr(entityKey) & ": " & x.ToString())
            Return APIEntityDetailResult.FailedResult(resource, entityKey)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing unless the result is Allowed and has a non-empty record, a non-blank
    ''' resource and a positive key. Otherwise it builds a three-entry envelope whose key is the
    ''' entity key as text, run through APIBase.Encrypt.
    ''' </summary>
    Public Shared Function BuildApprovalEntityDetail(ByVal result As APIEntityDetailResult) As ASObject
        If result Is Nothing OrElse result.Status <> APIEntityDetailStatus.Allowed OrElse result.Record Is Nothing OrElse result.Record.Count = 0 OrElse String.IsNullOrWhiteSpace(result.Resource) OrElse Not result.EntityKey > 0 Then
            Return Nothing
        End If

        Dim envelope As New ASObject
        envelope("resource") = result.Resource
        envelope("key") = APIBase.Encrypt(System.Convert.ToString(result.EntityKey))
        envelope("record") = result.Record
        Return envelope
    End Function

    ''' <summary>
    ''' Generic, so each branch keeps its concrete handler type and can call that type's
    ''' LoadAPIDetail overloads. It sets the handler's companyKey and userKey and returns the same
    ''' object.
    ''' </summary>
    Private Function createHandler(Of T As APIBase)(ByVal handler As T) As T
        handler.companyKey = companyKey
        handler.userKey = userKey
        Return handler
    End Function

    ''' <summary>
    ''' Allowed and AccessDenied map directly onto the shared result. Every other
    ''' QuoteReplyLoadStatus becomes NotFound.
    ''' </summary>
    Private Function loadQuoteReply(ByVal entityKey As Long) As APIEntityDetailResult
        Dim result = New QuoteReplyService(companyKey, userKey).Load(entityKey)
        Select Case result.Status
            Case QuoteReplyLoadStatus.Allowed
                Return APIEntityDetailResult.AllowedResult("quotereplies", entityKey, result.Record)
            Case QuoteReplyLoadStatus.AccessDenied
                Return APIEntityDetailResult.DeniedResult("quotereplies", entityKey)
            Case Else
                Return APIEntityDetailResult.NotFoundResult("quotereplies", entityKey)
        End Select
    End Function

    ''' <summary>
    ''' Calls the forms module's initEdit with FormKey and checks the response in a fixed order. No
    ''' response means NotFound, and an accessDenied flag means Denied. Response errors or a missing
    ''' data entry then mean NotFound. Finally, a missing or empty data.form object also means
    ''' NotFound.
    ''' </summary>
    Private Function loadTrackingForm(ByVal entityKey As Long) As APIEntityDetailResult
        Dim request As New RemoteObjectRequest(companyKey, userKey)
        request.addParam("FormKey", entityKey)

        Dim response = New WJAPP.Modules.User.Forms().initEdit(request)
        If response Is Nothing Then Return APIEntityDetailResult.NotFoundResult("trackingforms", entityKey)
        If u.OverrideBlank(response("accessDenied"), False, "") Then Return APIEntityDetailResult.DeniedResult("trackingforms", entityKey)
        If RemoteObjectRequest.responseErrorsExist(response) OrElse Not response.ContainsKey("data") Then Return APIEntityDetailResult.NotFoundResult("trackingforms", entityKey)

        ' DirectCast throws if data exists but is not an ASObject. Load's catch turns that into a
        ' Failed result.
        Dim source = TryCast(DirectCast(response("data"), ASObject)("form"), ASObject)
        If source Is Nothing OrElse source.Count = 0 Then Return APIEntityDetailResult.NotFoundResult("trackingforms", entityKey)
        Return APIEntityDetailResult.AllowedResult("trackingforms", entityKey, canonicalTrackingForm(source))
    End Function

    ''' <summary>
    ''' Copies each form entry under a key passed through APIBase.toCamelCase, except CF. Each field
    ''' in CF.fields is written under its QualifiedFieldName, using the value stored in CF.values
    ''' under "f" plus its FieldDefKey. For example, a field with FieldDefKey 17 and name Budget
    ''' reads values("f17"). Fields with a blank qualified name are dropped.
    ''' </summary>
    Private Function canonicalTrackingForm(ByVal source As ASObject) As ASObject
        Dim record As New ASObject
        For Each entry As DictionaryEntry In source
            Dim key = Convert.ToString(entry.Key)
            If key.Equals("CF", StringComparison.OrdinalIgnoreCase) Then
                Dim definition = TryCast(entry.Value, ASObject)
                If definition IsNot Nothing AndAlso definition.ContainsKey("fields") AndAlso definition.ContainsKey("values") Then
                    For Each fieldValue In DirectCast(definition("fields"), IEnumerable)
                        Dim field = TryCast(fieldValue, ASObject)
                        If field Is Nothing Then Continue For
                        Dim qualifiedName = u.OverrideBlank(field("QualifiedFieldName"))
                        If qualifiedName.Length > 0 Then
                            record(qualifiedName) = u.OverrideBlank(DirectCast(definition("values"), ASObject)("f" & field("FieldDefKey").ToString()))
                        End If
                    Next
                End If
                ' The CF entry is used up by the branch above and is never copied into the record
                ' itself.
                Continue For
            End If

            ' Any key ending in Key, in any letter case, is treated as an identifier. Its value,
            ' defaulted to an empty string when blank, goes through APIBase.Encrypt instead of
            ' being copied as it is.
            If key.EndsWith("Key", StringComparison.OrdinalIgnoreCase) Then
                record(APIBase.toCamelCase(key)) = APIBase.Encrypt(u.OverrideBlank(entry.Value, String.Empty))
            Else
                record(APIBase.toCamelCase(key)) = entry.Value
            End If
        Next

        Return record
    End Function

    ''' <summary>
    ''' Uses the same response checks as the tracking form loader, but calls the forecast module's
    ''' getData with a ForecastKey parameter.
    ''' </summary>
    Private Function loadRevenueForecast(ByVal entityKey As Long) As APIEntityDetailResult
        Dim request As New RemoteObjectRequest(companyKey, userKey)
        request.addParam("ForecastKey", entityKey)

        Dim response = New WJAPP.Modules.GL.Forecast().getData(request)
        If response Is Nothing Then Return APIEntityDetailResult.NotFoundResult("revenueforecasts", entityKey)
        If u.OverrideBlank(response("accessDenied"), False, "") Then Return APIEntityDetailResult.DeniedResult("revenueforecasts", entityKey)
        If RemoteObjectRequest.responseErrorsExist(response) OrElse Not response.ContainsKey("data") Then Return APIEntityDetailResult.NotFoundResult("revenueforecasts", entityKey)

        Dim source = TryCast(response("data"), ASObject)
        ' readValue returns Nothing for a missing entry, so data without a forecast member is
        ' treated as NotFound rather than producing an empty header.
        If source Is Nothing OrElse readValue(source, "forecast") Is Nothing Then Return APIEntityDetailResult.NotFoundResult("revenueforecasts", entityKey)

        Dim record = buildRevenueForecastApprovalRecord(source, entityKey)
        Return APIEntityDetailResult.AllowedResult("revenueforecasts", entityKey, record)
    End Function

    ''' <summary>
    ''' Builds four parts: header, homeCurrencyID, selection and groups. forecast and forecastDetail
    ''' may each be a DataTable, DataRow or ASObject. For a table, readValue reads only the first
    ''' row.
    ''' </summary>
    Private Function buildRevenueForecastApprovalRecord(ByVal source As ASObject, ByVal forecastKey As Long) As ASObject
        Dim record As New ASObject
        Dim forecastValue = readValue(source, "forecast")
        Dim header = projectFields(forecastValue, New String() {"ForecastName", "StartMonth", "StartYear", "SpreadExpense", "GLCompanyID", "GLCompanyName", "ForceToTM", "ByMonth"})
        header("forecastKey") = APIBase.Encrypt(forecastKey.ToString())
        ' SpreadExpense is parsed through toLong, so a missing or non-numeric value becomes 0 and
        ' is labeled From the Start.
        header("spreadExpenseLabel") = forecastSpreadLabel(CInt(toLong(readValue(forecastValue, "SpreadExpense"))))
        Dim startMonth = CInt(toLong(readValue(forecastValue, "StartMonth")))
        Dim startYear = CInt(toLong(readValue(forecastValue, "StartYear")))
        ' The month name follows the server's current culture; month 3 renders as that culture's
        ' name for March, followed by the year. An out-of-range month or a zero year leaves
        ' startingLabel unset.
        If startMonth >= 1 AndAlso startMonth <= 12 AndAlso startYear > 0 Then
            header("startingLabel") = CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(startMonth) & " " & CStr(startYear)
        End If
        Dim glCompanyKey = toLong(readValue(forecastValue, "GLCompanyKey"))
        ' GLCompanyKey is not in the projected header list. It is added, through Encrypt, only
        ' when it is positive.
        If glCompanyKey > 0 Then header("glCompanyKey") = APIBase.Encrypt(glCompanyKey.ToString())
        record("header") = header

        Dim init = TryCast(readValue(source, "init"), ASObject)
        ' When init is absent, prefs is Nothing, readValue returns Nothing, and Convert.ToString
        ' gives an empty homeCurrencyID.
        Dim prefs = If(init Is Nothing, Nothing, TryCast(readValue(init, "prefs"), ASObject))
        Dim homeCurrencyID = Convert.ToString(readValue(prefs, "CurrencyID"))
        record("homeCurrencyID") = homeCurrencyID

        ' The selection options are fixed. Their labels capitalize the first letter (Gross, Net,
        ' Profit), and gross is the default.
        Dim selection As New ASObject
        selection("default") = "gross"
        Dim options As New ArrayList
        For Each option_ In {"gross", "net", "profit"}
            Dim item As New ASObject
            item("id") = option_
            item("label") = Char.ToUpperInvariant(option_(0)) & option_.Substring(1)
            options.Add(item)
        Next
        selection("options") = options
        record("selection") = selection

        Dim groups As New ArrayList
        ' Groups are matched by Type without regard to case, while the groups list keeps
        ' first-seen order. Details typed Labor and labor therefore share one group, labeled with
        ' whichever spelling came first. A blank Type is grouped as Other.
        Dim groupMap As New Dictionary(Of String, ASObject)(StringComparer.OrdinalIgnoreCase)
        For Each forecastDetail In objectsFrom(source, "forecastDetail")
            Dim type = Convert.ToString(readValue(forecastDetail, "Type"))
            If type.Length = 0 Then type = "Other"
            Dim group As ASObject = Nothing
            If Not groupMap.TryGetValue(type, group) Then
                group = New ASObject
                group("id") = toIdentifier(type)
                group("label") = type
                group("rows") = New ArrayList
                groupMap(type) = group
                groups.Add(group)
            End If
            DirectCast(group("rows"), ArrayList).Add(buildRevenueForecastRow(forecastDetail))
        Next

        ' itemCount is set only after every detail has been placed, so it equals each group's
        ' final row count.
        For Each group As ASObject In groups
            group("itemCount") = DirectCast(group("rows"), ArrayList).Count
        Next
        record("groups") = groups
        Return record
    End Function

    ''' <summary>
    ''' Projects the detail columns, storing 0 for nulls in columns that exist. It then adds six
    ''' value series: gross, net and profit, each in project currency and in home currency. When
    ''' Probability is null or missing, it is taken as 100, so amounts are not scaled.
    ''' </summary>
    Private Function buildRevenueForecastRow(ByVal source As Object) As ASObject
        Dim row = projectFields(source, New String() {"Type", "Entity", "EntityName", "ClientID", "CompanyName", "AccountManager", "ProjectManager", "ProjectStatus", "ProjectTypeName", "ClientProjectNumber", "ClientCampaignNumber", "CampaignID", "StartDate", "ProjectDueDate", "Months", "CurrencyID", "ExchangeRate", "BillingMethod", "Probability", "FromEstimate", "ReviewComplete", "ReviewCompleteDesc", "BilledAmountPlat", "TotalBudgetGross", "TotalBudgetNet"}, True)
        Dim forecastDetailKey = toLong(readValue(source, "ForecastDetailKey"))
        If forecastDetailKey > 0 Then row("forecastDetailKey") = APIBase.Encrypt(forecastDetailKey.ToString())
        Dim probabilityValue = readValue(source, "Probability")
        Dim probability = If(probabilityValue Is Nothing OrElse Convert.IsDBNull(probabilityValue), 100D, moneyValue(probabilityValue))
        ' Overwrites the projected probability with the value actually used for scaling. A null
        ' Probability therefore reports 100, not the 0 that projectFields would have stored.
        row("probability") = probability
        Dim values As New ASObject
        ' Gross reads the plain period columns (Month1), and net reads the N-suffixed ones
        ' (Month1N). Profit adds both columns for each period. The home-currency variants read the
        ' H-prefixed columns (HMonth1, HMonth1N).
        values("projectCurrencyGross") = buildRevenueForecastSeries(source, String.Empty, String.Empty, probability, False)
        values("projectCurrencyNet") = buildRevenueForecastSeries(source, String.Empty, "N", probability)
        values("projectCurrencyProfit") = buildRevenueForecastSeries(source, String.Empty, String.Empty, probability, True)
        values("homeCurrencyGross") = buildRevenueForecastSeries(source, "H", String.Empty, probability, False)
        values("homeCurrencyNet") = buildRevenueForecastSeries(source, "H", "N", probability)
        values("homeCurrencyProfit") = buildRevenueForecastSeries(source, "H", String.Empty, probability, True)
        row("values") = values
        Return row
    End Function

    ''' <summary>
    ''' Reads fourteen period columns named prefix plus period plus suffix, and adds the matching N
    ''' column when includeNet is set. Each period is scaled by probability percent and rounded to
    ''' two places, away from zero. For example, 1000 at 25 percent gives 250.00, and 0.125 at 100
    ''' percent gives 0.13. The total sums the already-rounded periods.
    ''' </summary>
    Private Function buildRevenueForecastSeries(ByVal source As Object, ByVal prefix As String, ByVal suffix As String, ByVal probability As Decimal, Optional ByVal includeNet As Boolean = False) As ASObject
        Dim series As New ASObject
        Dim total As Decimal = 0D
        Dim periods As String() = {"Prior", "Month1", "Month2", "Month3", "Month4", "Month5", "Month6", "Month7", "Month8", "Month9", "Month10", "Month11", "Month12", "NextYear"}
        For Each period In periods
            Dim fieldName = prefix & period & suffix
            Dim value = moneyValue(readValue(source, fieldName))
            If includeNet Then value += moneyValue(readValue(source, prefix & period & "N"))
            value = Math.Round(value * probability / 100D, 2, MidpointRounding.AwayFromZero)
            ' Keys are the period names with a lowercase first letter, such as prior, month1 and
            ' nextYear.
            series(Char.ToLowerInvariant(period(0)) & period.Substring(1)) = value
            total += value
        Next
        series("total") = Math.Round(total, 2, MidpointRounding.AwayFromZero)
        Return series
    End Function

    ''' <summary>
    ''' Maps SpreadExpense codes 0 to 3 to display text. Any other code gives an empty label.
    ''' </summary>
    Private Function forecastSpreadLabel(ByVal value As Integer) As String
        Select Case value
            Case 0 : Return "From the Start"
            Case 1 : Return "To the End"
            Case 2 : Return "Evenly"
            Case 3 : Return "Exclude"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Turns a group label into a camel-case id. Runs of characters other than ASCII letters and
    ''' digits become single spaces. The first word is lowercased, and later words get an uppercase
    ''' first letter. For example, "Retainer - Fixed fee" becomes retainerFixedFee. Text with no
    ''' ASCII letters or digits becomes other.
    ''' </summary>
    Private Function toIdentifier(ByVal value As String) As String
        Dim normalized = Regex.Replace(value, "[^A-Za-z0-9]+", " ").Trim()
        If normalized.Length = 0 Then Return "other"
        Dim parts = normalized.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim result = parts(0).ToLowerInvariant()
        For index = 1 To parts.Length - 1
            result &= Char.ToUpperInvariant(parts(index)(0)) & parts(index).Substring(1).ToLowerInvariant()
        Next
        Return result
    End Function

    ''' <summary>
    ''' Uses the same response checks as the other module loaders, with a billingKey parameter. It
    ''' then loads a header row from the stored procedure. A missing row gives NotFound even when
    ''' the worksheet data itself loaded.
    ''' </summary>
    Private Function loadBillingWorksheet(ByVal entityKey As Long) As APIEntityDetailResult
        Dim request As New RemoteObjectRequest(companyKey, userKey)
        request.addParam("billingKey", entityKey)

        Dim response = New WJAPP.Modules.Billing.Worksheet().getData(request)
        If response Is Nothing Then Return APIEntityDetailResult.NotFoundResult("billingworksheets", entityKey)
        If u.OverrideBlank(response("accessDenied"), False, "") Then Return APIEntityDetailResult.DeniedResult("billingworksheets", entityKey)
        If RemoteObjectRequest.responseErrorsExist(response) OrElse Not response.ContainsKey("data") Then Return APIEntityDetailResult.NotFoundResult("billingworksheets", entityKey)

        ' DirectCast throws if data is not an ASObject, and Load turns that into a Failed result.
        Dim source = DirectCast(response("data"), ASObject)
        Dim identity = loadBillingWorksheetApprovalHeader(entityKey)
        If identity Is Nothing Then Return APIEntityDetailResult.NotFoundResult("billingworksheets", entityKey)

        Return APIEntityDetailResult.AllowedResult("billingworksheets", entityKey, buildBillingWorksheetApprovalRecord(source, identity))
    End Function

    ''' <summary>
    ''' Builds header, settings, optional invoiceLines, invoiceTotals and advances, then the
    ''' sections list, an optional parentWorksheet link, and a drilldowns map with every entry
    ''' disabled. Optional parts are left out, not sent empty, when they have no values.
    ''' </summary>
    Private Function buildBillingWorksheetApprovalRecord(ByVal source As ASObject, ByVal identity As DataRow) As ASObject
        Dim record As New ASObject
        Dim worksheet = If(source.ContainsKey("billingWorksheet"), source("billingWorksheet"), Nothing)
        Dim header = projectFields(worksheet, New String() {"BillingID", "Status", "StatusDesc", "BillingMethod", "BillingMethodName", "DueDate", "DateCreated", "ClientName", "CustomerID", "ProjectName", "ProjectNumber", "ProjectFullName", "CampaignFullName", "CurrencyID", "InvoiceComment", "HeaderComment", "WorkSheetComment", "ApprovalComments", "ContactName", "Address", "CreatedFor", "Entity", "EntityName", "RetainerAmount", "AdvanceBill", "ProjectStatus", "ProjectBillingStatus", "ConversationCount", "AvalaraDirty"})
        Dim projectKey = toLong(readValue(worksheet, "ProjectKey"))
        If projectKey > 0 Then header("projectKey") = APIBase.Encrypt(projectKey.ToString())
        ' Values from the approval header row replace the projected worksheet values under the
        ' same keys. For example, a positive projectKey in the row replaces the one taken from the
        ' worksheet, and its clientName replaces the projected ClientName.
        If identity IsNot Nothing Then
            Dim projectKeyValue = toLong(readValue(identity, "projectKey"))
            If projectKeyValue > 0 Then header("projectKey") = APIBase.Encrypt(projectKeyValue.ToString())
            For Each fieldName In {"projectNumber", "projectName", "clientID", "clientName", "currencyID", "billingMethodName"}
                If identity.Table.Columns.Contains(fieldName) AndAlso Not identity.IsNull(fieldName) Then header(fieldName) = Convert.ToString(identity(fieldName))
            Next
            If identity.Table.Columns.Contains("billingMethod") AndAlso Not identity.IsNull("billingMethod") Then header("billingMethod") = Convert.ToInt32(identity("billingMethod"))
            Dim clientKey = toLong(readValue(identity, "clientKey"))
            If clientKey > 0 Then header("clientKey") = APIBase.Encrypt(clientKey.ToString())
        End If

        ' The projected statusDesc is replaced only when the status code maps to a label. For
        ' codes outside 1 to 5, the worksheet's own StatusDesc is kept.
        Dim statusCode = Convert.ToInt32(toLong(readValue(worksheet, "Status")))
        Dim statusLabel = billingWorksheetStatusLabel(statusCode, toLong(readValue(worksheet, "InvoiceKey")))
        If statusLabel.Length > 0 Then header("statusDesc") = statusLabel
        record("header") = header

        Dim settings = projectFields(worksheet, New String() {"BillingMethod", "BillingMethodName", "FixedFeeDisplay", "FixedFeeCalc", "FixedFeeGroup", "BillingGroup", "BillingPeriod", "BillingPeriodCount", "StartDate", "EndDate", "ApproverName", "ApprovedByName", "CurrencyID", "LayoutName", "OfficeName", "AvalaraTaxCode", "ClassID"})
        addProjectedValue(settings, worksheet, "PrimaryContactName", "primaryContactName")
        addProjectedValue(settings, worksheet, "SalesTax", "salesTax1Name")
        addProjectedValue(settings, worksheet, "SalesTax2", "salesTax2Name")
        addProjectedValue(settings, worksheet, "TermsDescription", "termsDescription")
        addProjectedValue(settings, worksheet, "DefaultSalesAccountNumber", "defaultSalesAccountNumber")
        addProjectedValue(settings, worksheet, "DefaultSalesAccountName", "defaultSalesAccountName")
        addProjectedValue(settings, source, "LineFormatDesc", "lineFormatDescription")
        ' LineFormatDesc from the top-level data takes priority. The worksheet's
        ' DefaultARLineFormatDesc is used only when that value is missing or null.
        If Not settings.ContainsKey("lineFormatDescription") Then addProjectedValue(settings, worksheet, "DefaultARLineFormatDesc", "lineFormatDescription")
        Dim billingAddress = projectFields(worksheet, New String() {"Address1", "Address2", "Address3", "City", "State", "PostalCode", "Country"})
        ' billingAddress is left out completely when none of the address columns has a value.
        If billingAddress.Count > 0 Then settings("billingAddress") = billingAddress
        record("settings") = settings

        ' projectRows stores 0 for a null in any listed column that exists, including the text
        ' columns.
        Dim lines = projectRows(source, "invoiceLines", New String() {"LineLevel", "LineType", "LineSubject", "Description", "TotalAmount"})
        If lines.Count > 0 Then record("invoiceLines") = lines
        ' Totals come from invoiceHeader. When invoiceHeader is a table, readValue uses only its
        ' first row.
        Dim totals = projectFields(If(source.ContainsKey("invoiceHeader"), source("invoiceHeader"), Nothing), New String() {"TotalNonTaxAmount", "SalesTaxAmount", "SalesTax1Amount", "SalesTax2Amount", "InvoiceTotalAmount", "AmountToPay"}, True)
        If totals.Count > 0 Then record("invoiceTotals") = totals
        Dim advances = projectFields(source, New String() {"UnappliedTotal", "AppliedTotal", "AppliedTotalOnChildren"}, True)
        If advances.Count > 0 Then record("advances") = advances

        ' Sections are added in a fixed order. Each builder adds nothing when it has nothing to
        ' show, so the list may be shorter than the number of builders.
        Dim sections As New ArrayList
        addBudgetSummarySection(sections, source, worksheet)
        addAddableTransactionsSection(sections, worksheet)
        addOtherActionsSection(sections, source, worksheet)
        ' Project Details uses three worksheet columns with drilldown disabled, and is skipped
        ' when all three are null.
        addBillingSection(sections, "projectDetails", "Project Details", worksheet, New String() {"ProjectStatus", "ProjectBillingStatus", "ConversationCount"}, False)
        Dim childLinks = projectWorksheetLinks(source, "childWorksheets")
        If childLinks.Count > 0 Then
            Dim childSection As New ASObject
            childSection("id") = "childWorksheets"
            childSection("label") = "Child Worksheets"
            childSection("items") = childLinks
            sections.Add(childSection)
        End If
        record("sections") = sections

        Dim parentWorksheetKey = toLong(readValue(worksheet, "ParentWorksheetKey"))
        ' The parent link is emitted only for a positive ParentWorksheetKey that passes
        ' rights.checkAccess for tBilling. Otherwise parentWorksheet is absent rather than sent as
        ' disabled.
        If parentWorksheetKey > 0 AndAlso rights.checkAccess(companyKey, "tBilling", parentWorksheetKey, "", True, False, False, "") Then
            Dim link As New ASObject
            link("enabled") = True
            link("type") = "billingWorksheet"
            link("resource") = "billingworksheets"
            link("route") = "billingworksheets"
            link("queryParameter") = "billingWorksheetKey"
            link("readOnly") = True
            link("key") = APIBase.Encrypt(parentWorksheetKey.ToString())
            record("parentWorksheet") = link
        End If

        Dim drilldowns As New ASObject
        ' These six drilldown entries are always sent, each with enabled set to False.
        Dim disabledDrilldown As String() = {"budgetSummary", "addableTransactions", "priorInvoices", "otherWorksheets", "fixedAmount", "conversations"}
        For Each drilldownName In disabledDrilldown
            Dim drilldown As New ASObject
            drilldown("enabled") = False
            drilldowns(drilldownName) = drilldown
        Next
        record("drilldowns") = drilldowns
        Return record
    End Function

    ''' <summary>
    ''' Status 5 depends on the invoice: a positive InvoiceKey gives Billed, otherwise Marked as
    ''' Billed, No Invoice. Unknown codes give an empty string, which callers treat as having no
    ''' label.
    ''' </summary>
    Private Function billingWorksheetStatusLabel(ByVal status As Integer, ByVal invoiceKey As Long) As String
        Select Case status
            Case 1 : Return "In Review"
            Case 2 : Return "Submitted"
            Case 3 : Return "Rejected"
            Case 4 : Return "Approved"
            Case 5 : Return If(invoiceKey > 0, "Billed", "Marked as Billed, No Invoice")
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Clears earlier parameters, then runs the stored procedure with the company and billing keys.
    ''' The returned row supplies the identity fields that override the header.
    ''' </summary>
    Private Function loadBillingWorksheetApprovalHeader(ByVal billingKey As Long) As DataRow
        Dim dal As New DAL()
        dal.RemoveParameters(False)
        dal.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        dal.AddParameter("@BillingKey", billingKey, 0S, 0S)
        Return dal.ExecuteDataRow("spApiBillingWorksheetApprovalHeaderGet")
    End Function

    ''' <summary>
    ''' Copies a value under a new name only when it exists and is not DBNull. A missing source
    ''' value leaves the destination key unset instead of storing null.
    ''' </summary>
    Private Sub addProjectedValue(ByVal destination As ASObject, ByVal source As Object, ByVal sourceName As String, ByVal destinationName As String)
        Dim value = readValue(source, sourceName)
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return
        destination(destinationName) = value
    End Sub

    ''' <summary>
    ''' remainingToBill is budget minus extras, prior invoices, fixed amount, unbilled transactions,
    ''' TransferTotal and TransferredTotal, plus both retainer amounts. For example: budget 10000,
    ''' labor 2000, expense 500, FFTotal 1000, prior invoices 3000, others zero. That gives extras
    ''' 2500, totalToBill 3500 and remainingToBill 3500.
    ''' </summary>
    Private Sub addBudgetSummarySection(ByVal sections As ArrayList, ByVal source As ASObject, ByVal worksheet As Object)
        Dim estimateBudget = moneyValue(readValue(worksheet, "EstimateBudgetAmount"))
        Dim estimateLaborBudget = moneyValue(readValue(worksheet, "EstimateLaborBudgetAmount"))
        Dim excludeExpenseAmount = toLong(readValue(worksheet, "ExpensesNotIncluded")) <> 0L
        ' When expenses are excluded and a labor budget exists, the labor budget replaces the full
        ' budget. A zero labor budget keeps the full budget even when expenses are excluded.
        If estimateLaborBudget <> 0D AndAlso excludeExpenseAmount Then estimateBudget = estimateLaborBudget
        Dim priorInvoices = moneyValue(readValue(source, "TotalInvoices"))
        Dim fixedAmount = moneyValue(readValue(worksheet, "FFTotal"))
        Dim extras = moneyValue(readValue(worksheet, "LaborTotal")) + moneyValue(readValue(worksheet, "ExpenseTotal"))
        Dim totalToBill = fixedAmount + extras
        Dim invoices = objectsFrom(source, "invoiceHeader")
        ' Retainer amounts come from the first invoiceHeader entry only. With no entries,
        ' readValue(Nothing) returns Nothing, and both retainer terms are 0.
        Dim invoice = If(invoices.Count > 0, invoices(0), Nothing)
        Dim remainingToBill = estimateBudget - extras - priorInvoices - fixedAmount - moneyValue(readValue(worksheet, "TransactionsNotBilled")) - moneyValue(readValue(worksheet, "TransferTotal")) - moneyValue(readValue(worksheet, "TransferredTotal")) + moneyValue(readValue(invoice, "RetainerAmount")) + moneyValue(readValue(invoice, "RetainerAmountOnChildren"))

        Dim values As New ASObject
        values("estimateBudgetAmount") = estimateBudget
        values("priorInvoices") = priorInvoices
        values("fixedAmount") = fixedAmount
        values("extras") = extras
        values("totalToBill") = totalToBill
        values("remainingToBill") = remainingToBill
        Dim drilldown As New ASObject
        drilldown("enabled") = False
        Dim section As New ASObject
        section("id") = "budgetSummary"
        section("label") = "Budget Summary"
        section("values") = values
        section("drilldown") = drilldown
        sections.Add(section)
    End Sub

    ''' <summary>
    ''' Shown only when TransactionsNotBilled is non-zero, the status is below 4, and AdvanceBill is
    ''' not 1. Each amount row appears only when its amount is positive, and the section is dropped
    ''' when no row qualifies.
    ''' </summary>
    Private Sub addAddableTransactionsSection(ByVal sections As ArrayList, ByVal worksheet As Object)
        Dim statusCode = Convert.ToInt32(toLong(readValue(worksheet, "Status")))
        Dim hasAddableTransactions = moneyValue(readValue(worksheet, "TransactionsNotBilled")) <> 0D AndAlso statusCode < 4 AndAlso toLong(readValue(worksheet, "AdvanceBill")) <> 1L
        If Not hasAddableTransactions Then Return

        Dim rows As New ArrayList
        addBillingAmountRow(rows, "onHold", "On Hold", worksheet, "OnHoldAmount", moneyValue(readValue(worksheet, "OnHoldAmount")) > 0D)
        addBillingAmountRow(rows, "billable", "Billable", worksheet, "BillableAmount", moneyValue(readValue(worksheet, "BillableAmount")) > 0D)
        addBillingAmountRow(rows, "processed", "Processed", worksheet, "ProcessedAmount", moneyValue(readValue(worksheet, "ProcessedAmount")) > 0D)
        If rows.Count = 0 Then Return

        Dim section As New ASObject
        section("id") = "addableTransactions"
        section("label") = "Addable Transactions"
        section("rows") = rows
        sections.Add(section)
    End Sub

    ''' <summary>
    ''' Rows are added in a fixed order. Most of them appear only when their count is positive,
    ''' following addCountedBillingAmountRow.
    ''' </summary>
    Private Sub addOtherActionsSection(ByVal sections As ArrayList, ByVal source As ASObject, ByVal worksheet As Object)
        If Not shouldShowOtherActions(source, worksheet) Then Return

        Dim statusCode = Convert.ToInt32(toLong(readValue(worksheet, "Status")))
        Dim rows As New ArrayList
        ' Original to Bill is always the first row when the section shows, and it carries no
        ' count.
        addBillingAmountRow(rows, "originalToBill", "Original to Bill", moneyValue(readValue(worksheet, "GeneratedLabor")) + moneyValue(readValue(worksheet, "GeneratedExpense")), True, -1)
        ' Labels depend on status: below 4 they describe pending actions (To Write Off), and from
        ' 4 on they describe completed ones (Written Off).
        addCountedBillingAmountRow(rows, "markedAsBilled", If(statusCode < 4, "To Mark as Billed", "Marked as Billed"), worksheet, "MBTotal", "MBCount")
        addCountedBillingAmountRow(rows, "writtenOff", If(statusCode < 4, "To Write Off", "Written Off"), worksheet, "WOTotal", "WOCount")
        ' To Transfer appears only before status 4. From status 4 on, TransferTotal is added into
        ' Transferred instead. For example, at status 4 with TransferredTotal 200, TransferTotal
        ' 50 and TransferredCount 2, Transferred shows 250 with count 2.
        If statusCode < 4 Then addCountedBillingAmountRow(rows, "toTransfer", "To Transfer", worksheet, "TransferTotal", "TransferCount")
        addCountedBillingAmountRow(rows, "transferred", "Transferred", worksheet, "TransferredTotal", "TransferredCount", If(statusCode > 3, moneyValue(readValue(worksheet, "TransferTotal")), 0D))
        addCountedBillingAmountRow(rows, "onHold", If(statusCode < 4, "To Put on Hold", "On Hold"), worksheet, "HoldTotal", "HoldCount")
        addCountedBillingAmountRow(rows, "offHold", If(statusCode < 4, "To Mark as On Hold Billable", "On Hold Billable"), worksheet, "OffHoldTotal", "OffHoldCount")
        addCountedBillingAmountRow(rows, "notBilled", If(statusCode < 4, "Not To Bill", "Not Billed"), worksheet, "DoNotBillTotal", "DoNotBillCount")
        Dim otherWorksheetCount = objectsFrom(source, "otherWorksheets").Count
        ' The count for this row is the number of entries in otherWorksheets, not a stored count
        ' column.
        If otherWorksheetCount > 0 Then addBillingAmountRow(rows, "otherWorksheets", "Other Worksheets", moneyValue(readValue(source, "OtherWorksheetsTotal")), True, otherWorksheetCount)

        Dim section As New ASObject
        section("id") = "otherActions"
        section("label") = "Other Actions"
        section("rows") = rows
        sections.Add(section)
    End Sub

    ''' <summary>
    ''' Billing methods 0 and 3 never show the section, and an advance bill shows it only when other
    ''' worksheets carry an amount. Otherwise it shows when generated labor plus expense is
    ''' non-zero, when the other worksheets total is non-zero, or when any of the seven action
    ''' counts is non-zero.
    ''' </summary>
    Private Function shouldShowOtherActions(ByVal source As ASObject, ByVal worksheet As Object) As Boolean
        Dim billingMethod = toLong(readValue(worksheet, "BillingMethod"))
        If billingMethod = 0 OrElse billingMethod = 3 Then Return False
        Dim otherWorksheetsAmount = moneyValue(readValue(source, "OtherWorksheetsTotal"))
        If toLong(readValue(worksheet, "AdvanceBill")) = 1L AndAlso otherWorksheetsAmount = 0D Then Return False

        Dim hasAmount = moneyValue(readValue(worksheet, "GeneratedLabor")) + moneyValue(readValue(worksheet, "GeneratedExpense")) <> 0D OrElse otherWorksheetsAmount <> 0D
        If hasAmount Then Return True

        For Each countName In {"MBCount", "WOCount", "TransferCount", "TransferredCount", "HoldCount", "OffHoldCount", "DoNotBillCount"}
            If toLong(readValue(worksheet, countName)) <> 0L Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Skips the row when the count is zero, negative or cannot be parsed, so an amount whose count
    ''' is zero never appears. amountAdjustment is added to the amount read from the source.
    ''' </summary>
    Private Sub addCountedBillingAmountRow(ByVal rows As ArrayList, ByVal id As String, ByVal label As String, ByVal source As Object, ByVal amountName As String, ByVal countName As String, Optional ByVal amountAdjustment As Decimal = 0D)
        Dim count = CInt(toLong(readValue(source, countName)))
        If count <= 0 Then Return
        addBillingAmountRow(rows, id, label, moneyValue(readValue(source, amountName)) + amountAdjustment, True, count)
    End Sub

    ''' <summary>
    ''' Reads the amount by column name and delegates without a count. The caller decides
    ''' visibility, usually from the same amount.
    ''' </summary>
    Private Sub addBillingAmountRow(ByVal rows As ArrayList, ByVal id As String, ByVal label As String, ByVal source As Object, ByVal amountName As String, ByVal visible As Boolean)
        addBillingAmountRow(rows, id, label, moneyValue(readValue(source, amountName)), visible)
    End Sub

    ''' <summary>
    ''' A count of -1 means no count entry is written. Counts of 0 and above are written as they
    ''' are. Every row gets a drilldown with enabled set to False.
    ''' </summary>
    Private Sub addBillingAmountRow(ByVal rows As ArrayList, ByVal id As String, ByVal label As String, ByVal value As Decimal, Optional ByVal visible As Boolean = True, Optional ByVal count As Integer = -1)
        If Not visible Then Return

        Dim row As New ASObject
        row("id") = id
        row("label") = label
        row("value") = value
        If count >= 0 Then row("count") = count
        Dim drilldown As New ASObject
        drilldown("enabled") = False
        row("drilldown") = drilldown
        rows.Add(row)
    End Sub

    ''' <summary>
    ''' Row ids lowercase the first letter, and labels come from splitLabel. For example,
    ''' ProjectBillingStatus becomes the id projectBillingStatus with the label Project Billing
    ''' Status. Null or missing fields are skipped, and the section is dropped when no rows remain.
    ''' </summary>
    Private Sub addBillingSection(ByVal sections As ArrayList, ByVal id As String, ByVal label As String, ByVal source As Object, ByVal fieldNames As String(), ByVal drilldownEnabled As Boolean)
        Dim rows As New ArrayList
        For Each fieldName In fieldNames
            Dim value = readValue(source, fieldName)
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Continue For
            Dim row As New ASObject
            row("id") = Char.ToLowerInvariant(fieldName(0)) & fieldName.Substring(1)
            row("label") = splitLabel(fieldName)
            row("value") = value
            Dim drilldown As New ASObject
            drilldown("enabled") = drilldownEnabled
            row("drilldown") = drilldown
            rows.Add(row)
        Next
        If rows.Count = 0 Then Return

        Dim section As New ASObject
        section("id") = id
        section("label") = label
        section("rows") = rows
        sections.Add(section)
    End Sub

    ''' <summary>
    ''' Each entry becomes a link row only when its BillingKey is positive and rights.checkAccess
    ''' allows tBilling for it. Entries failing either check are dropped without notice. toBill and
    ''' amount carry the same value.
    ''' </summary>
    Private Function projectWorksheetLinks(ByVal source As ASObject, ByVal name As String) As ArrayList
        Dim links As New ArrayList
        For Each item In objectsFrom(source, name)
            Dim billingKeyValue = toLong(readValue(item, "BillingKey"))
            If billingKeyValue <= 0 OrElse Not rights.checkAccess(companyKey, "tBilling", billingKeyValue, "", True, False, False, "") Then Continue For
            Dim row As New ASObject
            row("reference") = readValue(item, "BillingID")
            row("dueAt") = readValue(item, "DueDate")
            addProjectedValue(row, item, "ClientID", "clientID")
            row("clientName") = Convert.ToString(readValue(item, "ClientName"))
            addProjectedValue(row, item, "ProjectNumber", "projectNumber")
            addProjectedValue(row, item, "ProjectName", "projectName")
            addProjectedValue(row, item, "ProjectFullName", "projectFullName")
            Dim projectKey = toLong(readValue(item, "ProjectKey"))
            If projectKey > 0 Then row("projectKey") = APIBase.Encrypt(projectKey.ToString())
            Dim toBill = moneyValue(readValue(item, "ToBill"))
            row("toBill") = toBill
            row("amount") = toBill
            Dim statusCode = Convert.ToInt32(toLong(readValue(item, "Status")))
            row("status") = statusCode
            Dim statusLabel = Convert.ToString(readValue(item, "WorksheetStatus"))
            ' A supplied WorksheetStatus text takes priority. The numeric status mapping is used
            ' only when that text is empty.
            If statusLabel.Length = 0 Then statusLabel = billingWorksheetStatusLabel(statusCode, toLong(readValue(item, "InvoiceKey")))
            row("statusDesc") = statusLabel
            row("comment") = readValue(item, "WorkSheetComment")
            Dim drilldown As New ASObject
            drilldown("enabled") = True
            drilldown("type") = "billingWorksheet"
            drilldown("resource") = "billingworksheets"
            drilldown("route") = "billingworksheets"
            drilldown("queryParameter") = "billingWorksheetKey"
            drilldown("readOnly") = True
            drilldown("key") = APIBase.Encrypt(billingKeyValue.ToString())
            row("drilldown") = drilldown
            links.Add(row)
        Next
        Return links
    End Function

    ''' <summary>
    ''' Projects every item of the named member with nulls stored as 0. A single non-list value
    ''' gives one row, and a missing member gives an empty list.
    ''' </summary>
    Private Function projectRows(ByVal source As ASObject, ByVal name As String, ByVal fieldNames As String()) As ArrayList
        Dim rows As New ArrayList
        For Each item In objectsFrom(source, name)
            rows.Add(projectFields(item, fieldNames, True))
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Output keys lowercase only the first letter, so TotalBudgetGross becomes totalBudgetGross.
    ''' Null values are skipped unless moneyNullAsZero is set and the field exists; in that case 0
    ''' is stored. A field missing from the source is always omitted.
    ''' </summary>
    Private Function projectFields(ByVal source As Object, ByVal fieldNames As String(), Optional ByVal moneyNullAsZero As Boolean = False) As ASObject
        Dim row As New ASObject
        For Each fieldName In fieldNames
            Dim value = readValue(source, fieldName)
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                If Not moneyNullAsZero OrElse Not hasField(source, fieldName) Then Continue For
                value = 0D
            End If
            row(Char.ToLowerInvariant(fieldName(0)) & fieldName.Substring(1)) = value
        Next
        Return row
    End Function

    ''' <summary>
    ''' Unlike readValue, a DataTable is checked by its columns, so an existing column counts even
    ''' when the table has no rows.
    ''' </summary>
    Private Function hasField(ByVal source As Object, ByVal name As String) As Boolean
        If source Is Nothing Then Return False
        Dim table = TryCast(source, DataTable)
        If table IsNot Nothing Then Return table.Columns.Contains(name)
        Dim row = TryCast(source, DataRow)
        If row IsNot Nothing Then Return row.Table.Columns.Contains(name)
        Dim obj = TryCast(source, ASObject)
        Return obj IsNot Nothing AndAlso obj.ContainsKey(name)
    End Function

    ''' <summary>
    ''' Turns a member into a list: the rows of a table, the items of a list, or a single value that
    ''' is not a list, wrapped as one item. A string is not an IList, so it becomes one item. A
    ''' missing or null member gives an empty list.
    ''' </summary>
    Private Function objectsFrom(ByVal source As ASObject, ByVal name As String) As ArrayList
        Dim result As New ArrayList
        If source Is Nothing OrElse Not source.ContainsKey(name) OrElse source(name) Is Nothing Then Return result
        Dim table = TryCast(source(name), DataTable)
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                result.Add(row)
            Next
            Return result
        End If
        Dim list = TryCast(source(name), IList)
        If list IsNot Nothing Then
            For Each item In list
                result.Add(item)
            Next
        Else
            result.Add(source(name))
        End If
        Return result
    End Function

    ''' <summary>
    ''' One lookup for several source types. A DataTable uses its first row, and an empty table
    ''' gives Nothing. A DataRow gives Nothing for a missing column or DBNull. An ASObject gives
    ''' Nothing for a missing key but returns a stored DBNull as it is, which is why callers also
    ''' check IsDBNull. Any other type gives Nothing.
    ''' </summary>
    Private Function readValue(ByVal source As Object, ByVal name As String) As Object
        If source Is Nothing Then Return Nothing
        Dim table = TryCast(source, DataTable)
        If table IsNot Nothing Then
            If table.Rows.Count = 0 Then Return Nothing
            source = table.Rows(0)
        End If
        Dim row = TryCast(source, DataRow)
        If row IsNot Nothing Then
            Return If(row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name), row(name), Nothing)
        End If
        Dim obj = TryCast(source, ASObject)
        Return If(obj IsNot Nothing AndAlso obj.ContainsKey(name), obj(name), Nothing)
    End Function

    ''' <summary>
    ''' Walks dictionaries and lists recursively and replaces date values in place. Keys are copied
    ''' first because values are reassigned during the walk, and that would invalidate an enumerator
    ''' over Keys.
    ''' </summary>
    Private Sub normalizeApprovalRecordDates(ByVal value As Object, Optional ByVal fieldName As String = Nothing)
        If value Is Nothing Then Return

        Dim obj = TryCast(value, IDictionary)
        If obj IsNot Nothing Then
            Dim keys As New ArrayList
            For Each key In obj.Keys
                keys.Add(key)
            Next
            For Each key In keys
                Dim name = Convert.ToString(key)
                Dim current = obj(key)
                If current IsNot Nothing AndAlso isDateField(name) Then
                    Dim normalized = normalizedDateValue(current)
                    If normalized IsNot Nothing Then obj(key) = normalized
                End If
                ' Recursion runs on the value after replacement. A replaced value is a string,
                ' which is neither IDictionary nor IList, so the walk stops there.
                normalizeApprovalRecordDates(obj(key), name)
            Next
            Return
        End If

        Dim list = TryCast(value, IList)
        If list IsNot Nothing Then
            For Each item In list
                normalizeApprovalRecordDates(item, fieldName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Any name containing date or ending in at qualifies, such as dueAt, startDate, or format.
    ''' Values under such names that are not dates stay unchanged, because normalizedDateValue
    ''' returns Nothing for them.
    ''' </summary>
    Private Function isDateField(ByVal name As String) As Boolean
        If String.IsNullOrWhiteSpace(name) Then Return False
        Dim normalized = name.ToLowerInvariant()
        Return normalized.Contains("date") OrElse normalized.EndsWith("at", StringComparison.Ordinal) OrElse normalized = "eventstart" OrElse normalized = "eventend"
    End Function

    ''' <summary>
    ''' DateTime values become round-trip "o" text, keeping their Kind. Strings are accepted only in
    ''' month/day/year form, with an optional 12-hour time and AM/PM, parsed with the invariant
    ''' culture. Parsed strings get Kind Unspecified, so their output has no offset. Anything else
    ''' returns Nothing, which leaves the original value in place.
    ''' </summary>
    Private Function normalizedDateValue(ByVal value As Object) As Object
        If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("o", CultureInfo.InvariantCulture)
        If Not TypeOf value Is String Then Return Nothing
        Dim text = DirectCast(value, String).Trim()
        If text.Length = 0 Then Return Nothing
        Dim parsedDate As DateTime
        If DateTime.TryParseExact(text, {"M/d/yyyy h:mm:ss tt", "M/d/yyyy hh:mm:ss tt", "M/d/yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, parsedDate) Then
            Return DateTime.SpecifyKind(parsedDate, DateTimeKind.Unspecified).ToString("o", CultureInfo.InvariantCulture)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses the value's text form, so Nothing, DBNull and non-numeric text give 0. So does
    ''' numeric text with a decimal point, such as 3.5 or 1.00.
    ''' </summary>
    Private Function toLong(ByVal value As Object) As Long
        Dim output As Long
        Long.TryParse(Convert.ToString(value), output)
        Return output
    End Function

    ''' <summary>
    ''' Parses the value's text in the current culture. Nothing, DBNull and unparsable text all give
    ''' 0.
    ''' </summary>
    Private Function moneyValue(ByVal value As Object) As Decimal
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0D
        Dim output As Decimal
        Decimal.TryParse(Convert.ToString(value), output)
        Return output
    End Function

    ''' <summary>
    ''' Inserts a space at each lowercase-to-uppercase boundary, so ConversationCount becomes
    ''' Conversation Count. Runs of capitals such as GLCompany are not split between G and L.
    ''' </summary>
    Private Function splitLabel(ByVal value As String) As String
        Return Regex.Replace(value, "([a-z])([A-Z])", "$1 $2")
    End Function

    ''' <summary>
    ''' Shared map from entity name to the resource name used in results and envelopes. An empty
    ''' string marks an unsupported entity, and Load checks for it before doing anything else.
    ''' </summary>
    Public Shared Function ResourceFor(ByVal entity As String) As String
        Select Case entity
            Case "tTimeSheet"
                Return "timesheets"
            Case "tExpenseEnvelope"
                Return "expensereports"
            Case "tEstimate"
                Return "estimates"
            Case "tVoucher"
                Return "vouchers"
            Case "tInvoice"
                Return "invoices"
            Case "tPurchaseOrderPO"
                Return "purchaseorders"
            Case "tPurchaseOrderIO"
                Return "insertionorders"
            Case "tPurchaseOrderBC"
                Return "broadcastorders"
            Case "tVoucherCC"
                Return "creditcardcharges"
            Case "tJournalEntry"
                Return "journalentries"
            Case "tReviewDeliverable"
                Return "deliverables"
            Case "tRequest"
                Return "projectrequests"
            Case "submittedMeeting"
                Return "meetings"
            Case "tTask"
                Return "tasks"
            Case "tQuoteReply"
                Return "quotereplies"
            Case "tActivity"
                Return "conversations"
            Case "tForm"
                Return "trackingforms"
            Case "tForecast"
                Return "revenueforecasts"
            Case "tBilling", "tBillingApprove"
                Return "billingworksheets"
            Case Else
                Return String.Empty
        End Select
    End Function
End Class
End Namespace
