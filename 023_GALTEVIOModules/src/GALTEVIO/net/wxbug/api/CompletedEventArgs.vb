' The event arguments of the WeatherBugWebServices.vb SOAP proxy's asynchronous calls (the generated proxy code that was left out): each holds the reply the call's Result gives.
Namespace Global.GALTEVIO.net.wxbug.api

    ''' <summary>
    ''' Holds the outcome of one GetLocationList call. The base class keeps Error, Cancelled and
    ''' UserState, and this class adds Result, taken from the first slot of the reply array.
    ''' DebuggerStepThrough makes the debugger pass over these members, so an exception thrown by
    ''' Result shows up at the line that read it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetLocationListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The reply values are held by reference. Only index 0 is ever read, so any further
        ''' elements are ignored.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly can build one. exception and cancelled decide
        ''' whether Result throws, and userState is passed to the base class unchanged so callers
        ''' can tell concurrent calls apart.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the caller's array itself rather than a copy, so later changes to that array
            ' show through Result.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object()
            Get
                ' Runs before the index so a failed or cancelled call never reaches results(0). A
                ' non-null Error is thrown wrapped in a TargetInvocationException whose
                ' InnerException is the original; otherwise Cancelled = True throws
                ' InvalidOperationException.
                Me.RaiseExceptionIfNecessary()
                ' Array covariance lets this cast accept any array of a reference type: a String()
                ' of three items comes back as an Object() of length 3. An array of a value type
                ' or a non-array throws InvalidCastException, and a Nothing slot returns Nothing.
                Return CType(Me.results(0), Object())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern for GetUSWorldCityByLatLong, except that Result is one LocationUSWorldCityData
    ''' instead of an array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetUSWorldCityByLatLongCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' If this array is Nothing, Result throws NullReferenceException, and if it is empty,
        ''' IndexOutOfRangeException; either happens only after the error check has passed.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As LocationUSWorldCityData
            Get
                ' Error is checked before Cancelled, so a call that both failed and was cancelled
                ' reports the failure.
                Me.RaiseExceptionIfNecessary()
                ' CType to a class succeeds for that class or a subclass and yields Nothing when
                ' slot 0 is Nothing; any other type throws InvalidCastException.
                Return CType(Me.results(0), LocationUSWorldCityData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' GetStationListByCityCode results have the same shape as GetLocationList's: Result is the
    ''' Object() in slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetStationListByCityCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' The three base values go straight to AsyncCompletedEventArgs; results isn't examined
        ''' here, so a bad array only surfaces when Result is read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object()
            Get
                ' Reading Result on a failed call throws on every read, because the stored Error
                ' never changes.
                Me.RaiseExceptionIfNecessary()
                ' Each element comes back typed as Object, so reaching its members needs a further
                ' cast per element.
                Return CType(Me.results(0), Object())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The zip-code twin of GetStationListByCityCode, with the same field and the same Object()
    ''' Result; it differs only in the call it reports.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetStationListByUSZipCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object()
            Get
                ' Worked case: with exception = Nothing and cancelled = False this check does
                ' nothing, and Result just returns results(0).
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Object())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Result is one LiveCompactWeatherData. The three LiveCompactWeather classes (city code, US
    ''' zip code, station ID) are identical apart from the call named.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetLiveCompactWeatherByCityCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' userState is readable through UserState even when Result throws, so a handler can still
        ''' match a failed reply to its request.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As LiveCompactWeatherData
            Get
                Me.RaiseExceptionIfNecessary()
                ' A slot holding some other type throws InvalidCastException here, not at
                ' construction.
                Return CType(Me.results(0), LiveCompactWeatherData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Zip-code form of the LiveCompactWeather result; it follows the same error-first read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetLiveCompactWeatherByUSZipCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As LiveCompactWeatherData
            Get
                Me.RaiseExceptionIfNecessary()
                ' A Nothing slot returns Nothing rather than throwing, so a caller has to test for
                ' it.
                Return CType(Me.results(0), LiveCompactWeatherData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Station-ID form of the LiveCompactWeather result, with the same shape as the two above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetLiveCompactWeatherByStationIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As LiveCompactWeatherData
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), LiveCompactWeatherData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The three LiveWeather classes mirror the LiveCompactWeather ones, but their Result is
    ''' declared as LiveWeatherData, a different type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetLiveWeatherByCityCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As LiveWeatherData
            Get
                Me.RaiseExceptionIfNecessary()
                ' Reads slot 0 only after the error check, as in every class here.
                Return CType(Me.results(0), LiveWeatherData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Zip-code form of the LiveWeather result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetLiveWeatherByUSZipCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As LiveWeatherData
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), LiveWeatherData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Station-ID form of the LiveWeather result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetLiveWeatherByStationIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As LiveWeatherData
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), LiveWeatherData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' GetAlertsDataList returns Object() too. An empty array in slot 0 comes back as a zero-length
    ''' Result, while a Nothing slot comes back as Nothing, so a caller sees two different cases.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetAlertsDataListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Object())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Result is one ApiForecastIssueData; this city-code class and the zip-code one below differ
    ''' only in the call they report.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetForecastIssueDetailsByCityCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As ApiForecastIssueData
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), ApiForecastIssueData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Zip-code form of the forecast-issue result, with the same single-object Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetForecastIssueDetailsByUSZipCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As ApiForecastIssueData
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), ApiForecastIssueData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' GetForecastByCityCode returns an Object(), unlike the single ApiForecastIssueData of the
    ''' forecast-issue classes above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetForecastByCityCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Object())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Zip-code twin of GetForecastByCityCode, with the same Object() Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetForecastByUSZipCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object()
            Get
                ' The last class shares the error-first order: Error, then Cancelled, then the
                ' read of slot 0.
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Object())
            End Get
        End Property
    End Class

End Namespace
