''' <summary>The JSON gateway Data.ashx: how it reads c/m and the parameters, and the dispatch gate in front of the handlers.</summary>
Public Class ApiTests

    ''' <summary>Data.ashx with access to its parameter reader.</summary>
    Private Class Gateway
        Inherits WJAPP.Framework.Data
        Public Function ReadParams() As com.TheSilentGroup.Fluorine.ASObject
            Return getRequestParams()
        End Function
        ''' <summary>Hands the page the request as Mono's Page keeps it when it serves one (its full pipeline needs a hosted site).</summary>
        Public Sub Attach(context As HttpContext)
            For Each name In {"_context", "_request", "_response", "_application"}
                Dim field = GetType(System.Web.UI.Page).GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Dim value As Object = If(name = "_context", context, If(name = "_request", context.Request, If(name = "_response", CObj(context.Response), context.Application)))
                If field IsNot Nothing Then field.SetValue(Me, value)
            Next
        End Sub
        Public Sub Serve()
            Page_Load(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Runs the page for one request on 127.0.0.1 and returns what it wrote.</summary>
    Private Shared Function Run(query As String, ParamArray settings As String()) As String
        Dim page As New Gateway() ' Mono's Page reads its configuration when made; made outside a request it reads App.config.
        Dim output As New StringWriter()
        Dim context As New HttpContext(New HttpRequest("Data.ashx", "http://127.0.0.1/Data.ashx", query), New HttpResponse(output))
        HttpContext.Current = context
        Try
            For i As Integer = 0 To settings.Length - 2 Step 2
                context.Application(settings(i)) = settings(i + 1)
            Next
            page.Attach(context)
            page.Serve()
            Return output.ToString()
        Finally
            For i As Integer = 0 To settings.Length - 2 Step 2
                context.Application.Remove(settings(i))
            Next
            HttpContext.Current = Nothing
        End Try
    End Function

    <Fact>
    Public Sub GatewayRefusesAnUnauthenticatedCallToAnAppHandlerInEnforceMode()
        ' A short class name is looked up in WJAPP; the handler is found and the gate stops the call.
        Dim reply = Run("c=Modules.Projects.Brief&m=initBrief&app=internal", "DispatchAuth", "enforce")
        Assert.Contains("Invalid Authentication", reply)
    End Sub

    <Fact>
    Public Sub GatewayAlwaysRefusesServerOnlyHandlersAndForeignNamespaces()
        ' WJFramework names the framework assembly; its Login handler is server-only even in the default log mode.
        Assert.Contains("Invalid Authentication", Run("c=WJFramework.CommonFunctions.Login&m=login&app=internal"))
        Dim reply = Run("c=GALTEVIO.Framework.CommonFunctions.Login&m=login&app=internal")
        Assert.Contains("Invalid class", reply)
        Assert.DoesNotContain("Invalid Authentication", reply)
    End Sub

    <Fact>
    Public Sub GatewayReadsTheQueryParameters()
        Dim page As New Gateway()
        Dim context As New HttpContext(New HttpRequest("Data.ashx", "http://127.0.0.1/Data.ashx", "c=x&m=y&projectKey=12"), New HttpResponse(New StringWriter()))
        HttpContext.Current = context
        Try
            page.Attach(context)
            Dim parms = page.ReadParams()
            Assert.Equal("12", parms("projectKey"))
            Assert.Equal("y", parms("m"))
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

    ''' <summary>A REST endpoint with access to the table conversion its GET replies use.</summary>
    Private Class Endpoint
        Inherits WJAPP.API.APIBase
        Public Overrides Sub getHandler()
        End Sub
        Public Overrides Sub postHandler()
        End Sub
        Public Overrides Sub putHandler()
        End Sub
        Public Overrides Sub deleteHandler()
        End Sub
        Public Function Rows(table As DataTable) As ArrayList
            Return getArrayListFromDataTable(table)
        End Function
    End Class

    <Fact>
    Public Sub RepliesRoundExchangeRatesToSixPlacesAndOtherDecimalsToThree()
        Dim table As New DataTable()
        table.Columns.Add("ExchangeRate", GetType(Decimal))
        table.Columns.Add("Amount", GetType(Decimal))
        table.Rows.Add(1.2345678D, 10.12345D)
        table.Rows.Add(0.9876543D, 2.00049D)
        Dim rows = New Endpoint().Rows(table)
        Assert.Equal(1.234568D, CDec(CType(rows(0), ASObject)("exchangeRate")))
        Assert.Equal(10.123D, CDec(CType(rows(0), ASObject)("amount")))
        Assert.Equal(0.987654D, CDec(CType(rows(1), ASObject)("exchangeRate")))
        Assert.Equal(2D, CDec(CType(rows(1), ASObject)("amount")))
    End Sub

    <Fact>
    Public Sub AReceiptRepliesWithTheCardNumberMaskedAndNoSecurityCode()
        ' Card receipts keep the number encrypted, as the card charge stores it, and the code as typed.
        Dim u As New GALTEVIO.Framework.Utilities
        Dim header As New DataTable()
        For Each name In {"Address1", "Address2", "Address3", "AuthCode", "BCountry", "CCNumber", "CCProcessor", "CVV", "CardHolderName", "CashAccountName", "CashAccountNumber", "CheckAmount", "CheckDate", "CheckKey", "CheckMethod", "City", "ClassID", "ClassName", "Cleared", "ClientID", "ClientKey", "Comment", "CompanyName", "CurrencyID", "CustomerID", "DefaultSalesAccountKey", "DefaultSalesName", "DefaultSalesNumber", "DepositID", "Description", "Downloaded", "Email", "ExpMonth", "ExpYear", "GLCompanyID", "GLCompanyName", "OpeningTransaction", "ParentRecurringTranKey", "Phone1", "PostalCode", "Posted", "PostingDate", "PrepayAccountName", "PrepayAccountNumber", "RateHistory", "ReferenceNumber", "State"}
            header.Columns.Add(name, GetType(Object))
        Next
        Dim row = header.NewRow()
        row("CheckKey") = 7
        row("ClientKey") = 3
        row("CheckAmount") = 10.5
        row("CCNumber") = u.Encrypt("4111111111111111", True)
        row("CVV") = "123"
        header.Rows.Add(row)
        Dim receipt = GetType(WJAPP.API.Receipts).GetMethod("generateReceiptResponse", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(New WJAPP.API.Receipts("receipts"), {New ASObject From {{"CheckHeader", header}, {"Invoices", New ArrayList}}})
        Assert.Equal("************1111", CType(receipt, ASObject)("cCNumber"))
        Assert.Equal("", CType(receipt, ASObject)("cVV"))
    End Sub

    <Fact>
    Public Sub ReportFilterActiveYesMeansActiveOnly()
        ' The budget analysis sends Active as -1 all, 1 active only, 0 inactive only.
        Dim validActive = GetType(WJAPP.API.Reports).GetMethod("validActive", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim reports As New WJAPP.API.Reports("reports")
        Assert.Equal(1S, CShort(validActive.Invoke(reports, {"yes"})))
        Assert.Equal(1S, CShort(validActive.Invoke(reports, {"True"})))
        Assert.Equal(0S, CShort(validActive.Invoke(reports, {"no"})))
    End Sub

End Class
