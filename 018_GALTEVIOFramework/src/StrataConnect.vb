' Pulls orders, invoices and vendor records from a remote REST API over HTTP and writes them into
' local media-plan tables through stored procedures. The key-taking constructor loads and decrypts
' the company's three API keys. Every fetching method then calls updateToken, which logs on and
' caches a short-lived token, and appends that token to the header string passed to
' HTTPService.Send. syncOrders and syncInvoices read a list of ids and pass each one to getOrder
' or getInvoice. Those methods store the vendor through updateVendor, upsert a parent row, and use
' the key it returns as the foreign key for child rows.
Imports com.TheSilentGroup.Fluorine

Imports GALTEVIO.Framework.Converters

Public Class StrataConnect
#Region "Constructors & variables"
    ''' <summary>
    ''' One DAL instance and its parameter list are shared by every write in the class, so each
    ''' stored-procedure call starts with RemoveParameters. Both constructors replace this default
    ''' instance through getDAL.
    ''' </summary>
    Private d As New DAL
    Private u As New Utilities
    Private f As New Functions
    Private jsonSer As New WJsonSerializer
    ''' <summary>
    ''' This pattern formats dates when a request body is serialized by SerializeASObject.
    ''' </summary>
    Private timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ssZ"

    ''' <summary>
    ''' The three key fields are filled only by the key-taking constructor, as decrypted values.
    ''' After the other constructor they stay Nothing, so the sync and get methods then send a
    ''' subscription header with no key.
    ''' </summary>
    Private strataOrderAPISubscriptionKey As String
    Private strataInvoiceAPISubscriptionKey As String
    Private strataAPIApplicationKey As String

    ''' <summary>
    ''' This key is stamped on plan, voucher and vendor rows. It is set by the key-taking
    ''' constructor and overwritten by syncVendors. Otherwise it stays 0.
    ''' </summary>
    Private companyKey As Long

    Private token As String
    ''' <summary>
    ''' The token starts empty, so the first updateToken call always logs on even though this expiry
    ''' already lies in the future. After each logon the expiry is moved four minutes past the logon
    ''' time.
    ''' </summary>
    Private tokenExpiration As Date = Date.Now.AddMinutes(4)

    Const STRATA_BASE_URL As String = "https://api.adazzle.com"

    ''' <summary>
    ''' This constructor only chooses the data connection. Company key and API keys stay unset,
    ''' which suits testConnection because it takes its keys as arguments.
    ''' </summary>
    Public Sub New(Optional connectionString As String = "")
        d = getDAL(connectionString)
    End Sub

    ' this constructor is an alternate because you want to provide the company key to the class so that it is not necessary to continually pass it in to child functions
    Public Sub New(key As Long, Optional connectionString As String = "")
        ' The company row must hold all three encrypted key columns. If any of them is null or
        ' blank, construction fails before anything is decrypted.
        companyKey = key
        Try
            Dim drCompany As DataRow = f.GetCompanyRow(companyKey)
            If u.OverrideNull(drCompany("StrataOrderAPISubscriptionKey")) = "" _
                Or u.OverrideNull(drCompany("StrataInvoiceAPISubscriptionKey")) = "" _
                Or u.OverrideNull(drCompany("StrataAPIApplicationKey")) = "" Then
                Throw New Exception("Missing Strata API Connection Information")
            Else
                strataOrderAPISubscriptionKey = u.Decrypt(drCompany("StrataOrderAPISubscriptionKey"))
                strataInvoiceAPISubscriptionKey = u.Decrypt(drCompany("StrataInvoiceAPISubscriptionKey"))
                strataAPIApplicationKey = u.Decrypt(drCompany("StrataAPIApplicationKey"))
            End If
            ' The DAL is replaced only after the keys load successfully. Any failure is rethrown
            ' as a new Exception carrying just the original message.
            d = getDAL(connectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Function getDAL(Optional connectionString As String = "") As DAL
        ' An empty string, which is the default, selects the parameterless DAL constructor. Any
        ' other value is passed through as the connection string.
        If connectionString.Length > 0 Then
            Return New DAL(connectionString)
        Else
            Return New DAL()
        End If
    End Function
#End Region

    Private Enum STRATA_CONNECT_PO_KIND As Integer
        PRINT = 1
        INTERACTIVE = 1
        BC = 2
    End Enum

    ''' <summary>
    ''' sendResponse compares its type argument with ORDER. Any value other than 1 is routed to the
    ''' invoice endpoint.
    ''' </summary>
    Private Enum STRATA_API_TYPE As Integer
        ORDER = 1
        INVOICE = 2
    End Enum

    ''' <summary>
    ''' Fetches every pending order id, then runs getOrder for each one in list order. The first
    ''' failure stops the loop, so the remaining ids are not processed. The returned StrataResponse
    ''' wraps an empty ASObject.
    ''' </summary>
    Public Function syncOrders() As StrataResponse
        Dim url As String = "https://api.adazzle.com/FinancialBridgeOrders/api/V4/orders/ids"
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & strataOrderAPISubscriptionKey
        Dim response As ASObject
        Dim responseContent As New ASObject

        Try
            updateToken(strataOrderAPISubscriptionKey)
            headers &= "^token:" & token
            response = jsonSer.DeserializeObject(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, headers))
            ' The deserializer places the top-level JSON array under the "array" key.
            For Each orderId As Integer In response("array")
                getOrder(orderId)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return New StrataResponse(responseContent)
    End Function

    ''' <summary>
    ''' Imports one order as a plan row, one plan-vendor row and one detail row per entry in
    ''' orderDetails. A negative return value from a procedure stops the later writes. The returned
    ''' StrataResponse is always empty.
    ''' </summary>
    Public Function getOrder(id As Long) As StrataResponse
        Dim url As String = "https://api.adazzle.com/FinancialBridgeOrders/api/V4/orders/" & id
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & strataOrderAPISubscriptionKey
        Dim response As ASObject
        Dim responseContent As New ASObject

        Try
            updateToken(strataOrderAPISubscriptionKey)
            headers &= "^token:" & token
            response = jsonSer.DeserializeObject(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, headers))

            Dim poKind As Long
            ' If moduleName matches none of the cases, poKind keeps its default of 0, and 0 is
            ' what gets sent as @POKind.
            Select Case u.OverrideBlank(response("moduleName"))
                Case "Print"
                    poKind = STRATA_CONNECT_PO_KIND.PRINT
                Case "Digital"
                    poKind = STRATA_CONNECT_PO_KIND.INTERACTIVE
                Case "Spot"
                    poKind = STRATA_CONNECT_PO_KIND.BC
            End Select

            Dim estimateCode1, estimateCode2, estimateCode3, estimateCode4, estimateCode5 As String
            If InStr(u.OverrideBlank(response("estimateCode")), ";") Then
                Dim estimateCodes() As String = Split(u.OverrideBlank(response("estimateCode")), ";")
                estimateCode1 = estimateCodes(0).Trim()
                If estimateCodes.GetUpperBound(0) > 0 Then estimateCode2 = estimateCodes(1).Trim()
                If estimateCodes.GetUpperBound(0) > 1 Then estimateCode3 = estimateCodes(2).Trim()
                If estimateCodes.GetUpperBound(0) > 2 Then estimateCode4 = estimateCodes(3).Trim()
                If estimateCodes.GetUpperBound(0) > 3 Then estimateCode5 = estimateCodes(4).Trim()
            Else
                estimateCode1 = u.OverrideBlank(response("estimateCode"))
                estimateCode2 = ""
                estimateCode3 = ""
                estimateCode4 = ""
                estimateCode5 = ""
            End If

            Dim vendorKey As Long
            ' The vendor is upserted before the plan so that its local key can be stored on the
            ' plan-vendor row. Without a positive vendorId, vendorKey becomes 0. updateVendor can
            ' also return -1, and that value is passed through unchanged.
            If u.OverrideBlank(response("vendorId"), 0, "") > 0 Then
                vendorKey = updateVendor(u.OverrideBlank(response("vendorId"), 0, ""), strataOrderAPISubscriptionKey)
            Else
                vendorKey = Nothing
            End If

            d.RemoveParameters()
            d.AddParameter("@MediaPlanKey", 0)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LinkID", u.OverrideBlank(response("key")))
            d.AddParameter("@ProjectKey", DBNull.Value)
            d.AddParameter("@PlanID", DBNull.Value)
            d.AddParameter("@POKind", poKind)
            d.AddParameter("@EstimateLinkID", DBNull.Value)
            d.AddParameter("@Active", 1)
            d.AddParameter("@Description", DBNull.Value)
            d.AddParameter("@PlanName", DBNull.Value)
            d.ExecNonQuery("sptMediaPlanUpdate")

            ' A negative return value from sptMediaPlanUpdate means no plan key is available, so
            ' no vendor or detail rows are written.
            If d.ReturnValue < 0 Then
            Else
                Dim planKey As Long = d.ReturnValue
                d.RemoveParameters()
                d.AddParameter("@MediaPlanVendorKey", 0)
                d.AddParameter("@MediaPlanKey", planKey)

                d.AddParameter("@VendorID", u.OverrideBlank(response("vendorCode")))
                d.AddParameter("@VendorKey", vendorKey)
                ' The station id joins call letters and band code with a hyphen. For example,
                ' "WABC" and "TV" become "WABC-TV".
                d.AddParameter("@StationID", u.OverrideBlank(response("stationCallLetters")) & "-" & u.OverrideBlank(response("stationBandCode")))
                d.AddParameter("@StationKey", DBNull.Value)
                d.AddParameter("@ItemLinkID", u.OverrideBlank(response("productCode")))
                d.AddParameter("@ItemKey", DBNull.Value)

                d.ExecNonQuery("sptMediaPlanVendorUpdate")
                If d.ReturnValue < 0 Then
                Else
                    Dim planVendorKey As Long = d.ReturnValue

                    ' Each order detail becomes one detail row under the plan-vendor key. Dates,
                    ' days and length are read from the nested tvDetail object, and costs from
                    ' costInfo.amount under netCost and grossCost. A detail that lacks tvDetail or
                    ' costInfo throws, which aborts the whole order.
                    For Each spot As ASObject In response("orderDetails")
                        d.RemoveParameters()
                        d.AddParameter("@MediaPlanDetailKey", 0)
                        d.AddParameter("@MediaPlanVendorKey", planVendorKey)
                        d.AddParameter("@SpotLinkID", spot("id"))

                        d.AddParameter("@LineNumber", spot("lineNumber"))
                        d.AddParameter("@Description", spot("comments"))

                        d.AddParameter("@StartDate", spot("tvDetail")("startTime"))
                        d.AddParameter("@EndDate", spot("tvDetail")("endTime"))

                        d.AddParameter("@OrderDays", spot("tvDetail")("daysOfWeek"))
                        d.AddParameter("@OrderTime", DBNull.Value)
                        d.AddParameter("@OrderLength", spot("tvDetail")("length"))

                        d.AddParameter("@Date1", DBNull.Value)
                        d.AddParameter("@Date2", DBNull.Value)
                        d.AddParameter("@Quantity", u.OverrideBlank(spot("totalUnits"), 0, ""))
                        d.AddParameter("@Cost", u.OverrideBlank(spot("netCost")("costInfo")("amount"), 0.0, "", 2))
                        d.AddParameter("@UnitCost", DBNull.Value)
                        d.AddParameter("@Markup", u.OverrideBlank(spot("netPercent"), 0.0, "", 2))
                        d.AddParameter("@Gross", u.OverrideBlank(spot("grossCost")("costInfo")("amount"), 0.0, "", 2))
                        d.AddParameter("@AmountToBill", DBNull.Value)

                        d.AddParameter("@Status", 1)

                        d.ExecNonQuery("sptMediaPlanDetailUpdate")
                    Next
                End If

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return New StrataResponse(responseContent)
    End Function

    ''' <summary>
    ''' Invoice counterpart of syncOrders. It fetches the pending invoice ids and imports each one
    ''' through getInvoice, stopping at the first failure.
    ''' </summary>
    Public Function syncInvoices() As StrataResponse
        Dim url As String = "https://api.adazzle.com/FinancialBridgeAP/api/V4/invoices/ids"
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & strataInvoiceAPISubscriptionKey
        Dim response As ASObject
        Dim responseContent As New ASObject

        Try
            updateToken(strataInvoiceAPISubscriptionKey)
            headers &= "^token:" & token
            response = jsonSer.DeserializeObject(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, headers))
            For Each invoiceId As Integer In response("array")
                getInvoice(invoiceId)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return New StrataResponse(responseContent)
    End Function

    ''' <summary>
    ''' Imports one invoice as a voucher row, then writes detail rows for every invoiceDetail under
    ''' every invoiceEstimate. A negative return value from the voucher procedure skips the detail
    ''' rows.
    ''' </summary>
    Public Function getInvoice(id As Long) As StrataResponse
        Dim url As String = "https://api.adazzle.com/FinancialBridgeAP/api/V4/invoices/" & id
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & strataInvoiceAPISubscriptionKey
        Dim response As ASObject
        Dim responseContent As New ASObject

        Try
            updateToken(strataInvoiceAPISubscriptionKey)
            headers &= "^token:" & token
            response = jsonSer.DeserializeObject(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, headers))

            Dim vendorKey As Long
            ' The vendor id is nested under "vendor" here, unlike the flat vendorId on orders. If
            ' the vendor object is missing, this lookup throws.
            If u.OverrideBlank(response("vendor")("vendorId"), 0, "") > 0 Then
                vendorKey = updateVendor(u.OverrideBlank(response("vendor")("vendorId"), 0, ""), strataInvoiceAPISubscriptionKey)
            Else
                vendorKey = Nothing
            End If

            d.RemoveParameters()
            d.AddParameter("@MediaPlanVoucherKey", 0)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@VendorKey", vendorKey)
            d.AddParameter("@MediaCompanyKey", DBNull.Value)
            d.AddParameter("@MediaPlanKey", 0)

            d.AddParameter("@InvoiceNumber", u.OverrideBlank(response("invoiceNumber")))
            d.AddParameter("@InvoiceDate", u.OverrideBlank(response("invoiceDate")))

            d.ExecNonQuery("sptMediaPlanVoucherUpdate")

            If d.ReturnValue < 0 Then
            Else
                ' The voucher's return value becomes the parent key for every detail row written
                ' below.
                Dim voucherKey As Long = d.ReturnValue

                For Each invoiceEstimate As ASObject In response("invoiceEstimates")
                    For Each invoiceDetail As ASObject In invoiceEstimate("invoiceDetails")
                        ' Every value below comes from invoiceDetail, so each detail writes
                        ' one row.

                            d.RemoveParameters()
                            d.AddParameter("@MediaPlanVoucherDetailKey", 0)
                            d.AddParameter("@MediaPlanVoucherKey", voucherKey)
                            d.AddParameter("@MediaPlanDetailKey", 0)

                            ' LinkID combines the invoice id and the detail id. For example,
                            ' invoiceId 10 and id 3 give "10-3".
                            d.AddParameter("@LinkID", u.OverrideBlank(invoiceDetail("invoiceId")) & "-" & u.OverrideBlank(invoiceDetail("id")))
                            d.AddParameter("@Description", u.OverrideBlank(invoiceDetail("programName")))

                            d.AddParameter("@Quantity", u.OverrideBlank(invoiceDetail("numberOfUnits"), 0, ""))
                            d.AddParameter("@Cost", u.OverrideBlank(invoiceDetail("invoiceDetailNetCost"), 0.0, "", 2))
                            d.AddParameter("@UnitCost", DBNull.Value)
                            d.AddParameter("@Markup", DBNull.Value)
                            d.AddParameter("@Commission", u.OverrideBlank(invoiceDetail("commission"), 0.0, "", 2))
                            d.AddParameter("@Gross", u.OverrideBlank(invoiceDetail("invoiceDetailGrossCost"), 0.0, "", 2))
                            d.AddParameter("@AmountToBill", u.OverrideBlank(invoiceDetail("netCharge"), 0.0, "", 2))
                            d.ExecNonQuery("sptMediaPlanVoucherDetailUpdate")
                    Next
                Next
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return New StrataResponse(responseContent)
    End Function

    ''' <summary>
    ''' Checks keys supplied by the caller by logging on directly, without touching the cached
    ''' token. Failures are returned as a response instead of being thrown.
    ''' </summary>
    Public Function testConnection(subscriptionKey As String, applicationKey As String) As StrataResponse
        Dim url As String = "https://api.adazzle.com/FinancialBridgeAuth/api/V4/app/logon"
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & subscriptionKey
        Dim response As ASObject
        Dim responseContent As New ASObject

        Try
            Dim content As New ASObject
            content.Add("applicationKey", applicationKey)
            response = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(content, timeFormat), HTTPService.HTTPMethod.HTTP_POST, contentType, headers, False, "", "", False, True, True, True, False, ""))
        Catch ex As Exception
            Try
                ' If the exception message is itself JSON, that JSON is returned as the response
                ' content. Otherwise the second catch wraps the parse error under error_code and
                ' error_message.
                Return New StrataResponse(jsonSer.DeserializeObject(ex.Message))
            Catch ex2 As Exception
                responseContent.Add("error_code", "UNKNOWN_STRATA_CONNECT_ERROR")
                responseContent.Add("error_message", ex2.Message)

                Return New StrataResponse(responseContent)
            End Try
        End Try
        Return New StrataResponse(response)
    End Function

    ''' <summary>
    ''' Logs on only when no token is cached or when its expiry has passed. The cached token ignores
    ''' which subscription key is passed, so a token obtained with the order key is also reused for
    ''' invoice calls within the four-minute window.
    ''' </summary>
    Private Sub updateToken(subscriptionKey As String)
        Dim url As String = "https://api.adazzle.com/FinancialBridgeAuth/api/V4/app/logon"
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & subscriptionKey
        Dim response As ASObject


        Try
            If token <> "" AndAlso tokenExpiration >= Date.Now Then
                Return
            End If

            Dim content As New ASObject
            content.Add("applicationKey", strataAPIApplicationKey)
            response = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(content, timeFormat), HTTPService.HTTPMethod.HTTP_POST, contentType, headers, False, "", "", False, True, True, True, False, ""))
            ' A logon reply without a "token" field leaves the token empty, so the next call logs
            ' on again.
            token = response("token")
            tokenExpiration = Date.Now.AddMinutes(4)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Logs off with the order subscription key and the application key. The cached token is left
    ''' in place, and errors are rethrown.
    ''' </summary>
    Public Function logOff() As StrataResponse
        Dim url As String = "https://api.adazzle.com/FinancialBridgeAuth/api/V4/app/logoff"
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & strataOrderAPISubscriptionKey
        Dim response As ASObject


        Try
            Dim content As New ASObject
            content.Add("applicationKey", strataAPIApplicationKey)
            response = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(content, timeFormat), HTTPService.HTTPMethod.HTTP_POST, contentType, headers, False, "", "", False, True, True, True, False, ""))
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return New StrataResponse(response)
    End Function

    ''' <summary>
    ''' Sets companyKey for later vendor writes and fetches the vendor list. The fetched list is not
    ''' stored. Success returns an empty response, and failures are reported the same way as in
    ''' testConnection.
    ''' </summary>
    Public Function syncVendors(key As Long, subscriptionKey As String) As StrataResponse
        Dim url As String = "https://api.adazzle.com/FinancialBridgeMasterData/api/V4/vendors"
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & subscriptionKey
        Dim response As ASObject
        Dim responseContent As New ASObject

        Try
            updateToken(subscriptionKey)
            companyKey = key
            headers &= "^token:" & token
            response = jsonSer.DeserializeObject(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, headers))
        Catch ex As Exception
            Try
                Return New StrataResponse(jsonSer.DeserializeObject(ex.Message))
            Catch ex2 As Exception
                responseContent.Add("error_code", "UNKNOWN_STRATA_CONNECT_ERROR")
                responseContent.Add("error_message", ex2.Message)

                Return New StrataResponse(responseContent)
            End Try
        End Try

        Return New StrataResponse(responseContent)
    End Function

    ''' <summary>
    ''' Fetches one vendor by its remote id and upserts it as a company row owned by companyKey. The
    ''' procedure's return value is returned when positive, and -1 otherwise.
    ''' </summary>
    Private Function updateVendor(vendorKey As Long, subscriptionKey As String) As Long
        Dim url As String = "https://api.adazzle.com/FinancialBridgeMasterData/api/V4/vendors/" & vendorKey.ToString()
        Dim contentType As String = "application/json"
        Dim headers As String = "Ocp-Apim-Subscription-Key:" & subscriptionKey
        Dim response As ASObject

        Try
            updateToken(subscriptionKey)
            headers &= "^token:" & token
            response = jsonSer.DeserializeObject(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, headers))

            d.RemoveParameters()
            d.AddParameter("@OwnerCompanyKey", companyKey)
            d.AddParameter("@CompanyKey", 0)
            ' LinkID prefixes the module name to the remote id. For example, "Print" and 42 give
            ' "Print42".
            d.AddParameter("@LinkID", u.OverrideBlank(response("moduleName")) & u.OverrideBlank(response("id")))
            d.AddParameter("@CompanyName", u.OverrideBlank(response("name")))
            d.AddParameter("@VendorID", u.OverrideBlank(response("code")))

            ' Address parameters are added only when an address object is present, so otherwise
            ' the procedure receives none of them.
            If Not response("address") Is Nothing Then
                d.AddParameter("@Address1", u.OverrideBlank(response("address")("line1")))
                d.AddParameter("@Address2", u.OverrideBlank(response("address")("line2")))
                d.AddParameter("@City", u.OverrideBlank(response("address")("city")))
                d.AddParameter("@State", u.OverrideBlank(response("address")("state")))
                d.AddParameter("@PostalCode", u.OverrideBlank(response("address")("zip")))
            End If

            d.ExecNonQuery("sptMediaPlanVendorUpsert")

            If d.ReturnValue > 0 Then
                Return d.ReturnValue
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Posts an empty JSON body to the order or invoice response endpoint for the given id. For
    ''' example, type 1 with id 77 posts to orders/77/response. The result is True on success and
    ''' False on any send failure.
    ''' </summary>
    Public Function sendResponse(type As Long, id As Long) As Boolean
        Dim url As String = ""
        Dim headers As String = ""
        Dim contentType As String = "application/json"
        If type = STRATA_API_TYPE.ORDER Then
            url = STRATA_BASE_URL & "/FinancialBridgeOrders/api/V4/orders/" & id.ToString() & "/response"
            headers = "Ocp-Apim-Subscription-Key:" & strataOrderAPISubscriptionKey
        Else
            url = STRATA_BASE_URL & "/FinancialBridgeAP/api/V4/invoices/" & id.ToString() & "/response"
            headers = "Ocp-Apim-Subscription-Key:" & strataInvoiceAPISubscriptionKey
        End If
        Dim response As ASObject
        Dim responseContent As New ASObject

        ' The token refresh runs outside the Try, so a logon failure is thrown to the caller
        ' rather than returned as False. The refresh always uses the invoice key.
        updateToken(strataInvoiceAPISubscriptionKey)
        headers &= "^token:" & token

        Try
            response = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(responseContent, timeFormat), HTTPService.HTTPMethod.HTTP_POST, contentType, headers))
            Return True
        Catch ex As Exception
            ' its not clear to me what kind of information we should provide in case of failure but so far there is no such test case
            Return False
        End Try
    End Function
End Class
