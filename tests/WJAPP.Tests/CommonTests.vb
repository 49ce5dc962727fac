Imports System.IO
Imports System.Net
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Admin

''' <summary>The currency-rate feed of the admin currency list (CurrencyRateX).</summary>
Public Class CommonTests

    ''' <summary>Counts the requests made to the rate service's address; no request leaves the machine.</summary>
    Private Class FeedCounter
        Implements IWebRequestCreate
        Public Shared Calls As Integer
        Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            Calls += 1
            Throw New WebException("no rate service in tests")
        End Function
    End Class

    Private Shared Function Run(action As Func(Of CurrencyRateX, ASObject)) As ASObject
        Dim context As New HttpContext(New HttpRequest("Data.ashx", "http://127.0.0.1/Data.ashx", ""), New HttpResponse(New StringWriter()))
        HttpContext.Current = context
        Try
            Return action(New CurrencyRateX())
        Finally
            HttpContext.Current = Nothing
        End Try
    End Function

    <Fact>
    Public Sub RateFeedIsNotAskedBeforeTheRegistrationCheckPasses()
        WebRequest.RegisterPrefix("https://admin.rates-service.example/", New FeedCounter())
        FeedCounter.Calls = 0
        Dim parameters As New ASObject From {{"CurrencyID", "EUR"}, {"ToCurrencyID", "USD"}, {"GLCompanyKey", 0}}
        Dim request As New ASObject From {{"parameters", parameters}, {"authentication", ""}}
        Dim response = Run(Function(handler) handler.getRateFromFeed(request))
        Assert.Contains("Invalid Registration Code", String.Join("|", CType(response("errors"), ArrayList).ToArray().Select(Function(e) CStr(CType(e, ASObject)("message")))))
        Assert.Equal(0, FeedCounter.Calls)
    End Sub

    <Fact>
    Public Sub UnreachableRateFeedGivesNoTextAndAnError()
        Dim response As ASObject = Nothing
        Dim text = ""
        Run(Function(handler)
                text = handler.httpPostXML("http://127.0.0.1:1/ExchangeRates.aspx?q", , 5000)
                response = handler.response
                Return response
            End Function)
        Assert.Equal("", text)
        Assert.Contains("An error occurred while getting the exchange rate", CStr(CType(CType(response("errors"), ArrayList)(0), ASObject)("message")))
    End Sub

End Class
