''' <summary>The currency-rate feed: the admin currency list's (CurrencyRateX) and the rate lookups' (CurrencyRates).</summary>
Public Class CommonTests

    ''' <summary>Counts the requests made to the rate service's address; no request leaves the machine.</summary>
    Private Class FeedCounter
        Implements IWebRequestCreate
        ''' <summary>
        ''' Shared so that the test can reset it and read it. Each Create adds one and then throws,
        ''' so no request goes out.
        ''' </summary>
        Public Shared Calls As Integer
        Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            Calls += 1
            Throw New WebException("no rate service in tests")
        End Function
    End Class

    ''' <summary>
    ''' Gives the handler a current HttpContext, which it reads, and clears it afterwards even if
    ''' the call throws.
    ''' </summary>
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
        ' From here on, any request to this address prefix is created by FeedCounter.
        WebRequest.RegisterPrefix("https://admin.rates-service.example/", New FeedCounter())
        FeedCounter.Calls = 0
        Dim parameters As New ASObject From {{"CurrencyID", "EUR"}, {"ToCurrencyID", "USD"}, {"GLCompanyKey", 0}}
        ' The request has an empty authentication, which fails the registration check. A call
        ' count of zero proves the check runs before the feed is asked.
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
                ' Nothing listens on port 1 of the loopback host, so the post fails, returns an
                ' empty string and leaves the error in the handler's response.
                text = handler.httpPostXML("http://127.0.0.1:1/ExchangeRates.aspx?q", , 5000)
                response = handler.response
                Return response
            End Function)
        Assert.Equal("", text)
        Assert.Contains("An error occurred while getting the exchange rate", CStr(CType(CType(response("errors"), ArrayList)(0), ASObject)("message")))
    End Sub

    ''' <summary>Mono's ServicePointManager reads its configuration once; first touched inside a test request it fails for the whole run.</summary>
    Shared Sub New()
        ' Reading one setting forces the one-time configuration load here, outside any request.
        Dim limit = ServicePointManager.DefaultConnectionLimit
    End Sub

    ''' <summary>Answers the rate service's address (CurrencyRates) from 127.0.0.1 with the given replies in turn.</summary>
    Private Class Feed
        Implements IWebRequestCreate, IDisposable
        Private ReadOnly listener As New HttpListener()
        Private ReadOnly port As Integer
        Public Sub New(ParamArray replies As String())
            ' Binding port 0 and reading the port back finds a free one. The probe is stopped so
            ' that HttpListener can take the port.
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            Threading.Tasks.Task.Run(
                Sub()
                    ' Each reply answers exactly one request, in order. After the last one the
                    ' task ends and later requests go unanswered.
                    For Each reply In replies
                        Dim exchange = listener.GetContext()
                        Dim body = Text.Encoding.UTF8.GetBytes(reply)
                        exchange.Response.OutputStream.Write(body, 0, body.Length)
                        exchange.Response.Close()
                    Next
                End Sub)
            ' Requests to this prefix go to Create, which sends them to the local listener with
            ' their path and query kept.
            WebRequest.RegisterPrefix("https://admin.rateservice.example/", Me)
        End Sub
        Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            Return WebRequest.CreateDefault(New Uri("http://127.0.0.1:" & port & uri.PathAndQuery))
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Close()
        End Sub
    End Class

    Private Class Rates
        Inherits WJAPP.Framework.CommonObjects.CurrencyRates
        Public ReadOnly Property Db As GALTEVIO.Framework.DAL
            Get
                ' Exposes the inherited DAL so that the test can read the parameters set for the
                ' stored procedure.
                Return d
            End Get
        End Property
    End Class

    <Fact>
    Public Sub FeedReplyGivesTheRateOfItsFirstRowOrItsErrorText()
        ' The first reply serves the EUR lookup and the second serves the XXX lookup.
        Using New Feed("EUR*1.0834|GBP*2", "**Invalid currency**")
            Dim rates As New Rates
            ' The first row's second field is the rate stored for the asked pair; without SQL Server it stops at sptCurrencyRateUpdate.
            Assert.Throws(Of InvalidOperationException)(Function() rates.getRateFromFeed(7, 3, "EUR", Today, "USD"))
            ' EUR*1.0834 gives 1.0834; the GBP*2 row after it has no effect.
            Assert.Equal(1.0834, rates.Db.GetParameterValue("@ExchangeRate"))
            Assert.Equal("USD", rates.Db.GetParameterValue("@ToCurrencyID"))

            ' A reply holding ** is the service's error: it is passed on and the rate stays 1.
            Assert.Equal(1.0, rates.getRateFromFeed(7, 3, "XXX", Today, "USD"))
            Assert.Equal("**Invalid currency**", CStr(CType(CType(rates.response("errors"), ArrayList)(0), ASObject)("message")))
        End Using
    End Sub

End Class
