' Sends SOAP requests to a remote weather service and returns its replies as typed objects or as
' arrays of objects. Every operation follows one path: a blocking function hands its arguments to
' Invoke and casts reply element 0, while a pair of async overloads funnels into InvokeAsync with
' a lazily created callback that turns the library's completion data into a typed Completed event.
' The constructor loads the address from application settings and then decides whether to use
' default credentials. The shadowed Url and UseDefaultCredentials setters share one flag, so an
' automatic credential choice can later be undone without overriding a choice the caller made.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Modules
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Global.GALTEVIO.net.wxbug.api
    
    ''' <summary>
    ''' The XmlInclude entries tell the serializer which derived types may appear inside Object()
    ''' replies, so elements of the location, station, alert and forecast lists are read as those
    ''' types. A new element type returned by the service needs its own entry here.
    ''' DebuggerStepThrough makes the debugger step over this class's code instead of into it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WeatherBugWebServicesSoap", [Namespace]:="http://api.wxbug.net/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ApiLocationData)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ApiStationData)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ApiAlertData)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ApiForecastData)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object()))>  _
    Public Class WeatherBugWebServices
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One callback field per operation. Each stays Nothing until that operation is first
        ''' started asynchronously.
        ''' </summary>
        Private GetLocationListOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Set only in GetUSWorldCityByLatLongAsync and pointing at
        ''' OnGetUSWorldCityByLatLongOperationCompleted. Every field in this group pairs one
        ''' operation's async method with its own completion handler in the same way, so two
        ''' operations never share a callback.
        ''' </summary>
        Private GetUSWorldCityByLatLongOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetStationListByCityCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetStationListByUSZipCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLiveCompactWeatherByCityCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLiveCompactWeatherByUSZipCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLiveCompactWeatherByStationIDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLiveWeatherByCityCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLiveWeatherByUSZipCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetLiveWeatherByStationIDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAlertsDataListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetForecastIssueDetailsByCityCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetForecastIssueDetailsByUSZipCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetForecastByCityCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetForecastByUSZipCodeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on automatically for a local address.
        ''' Both the UseDefaultCredentials setter and a non-local start set it to true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The address is read from application settings each time an instance is built. The
        ''' credential check must run after the Url assignment because it tests the address that was
        ''' just stored.
        ''' </summary>
        Public Sub New()
            ' Base construction runs first, so the base properties hold their defaults before this
            ' constructor changes the address and credentials.
            MyBase.New
            ' The assignment passes through the shadowed Url setter. At this point MyBase.Url has
            ' not been set by this class, so the setter makes no credential change. The If below
            ' then decides the starting value.
            Me.Url = Global.GALTEVIO.Modules.My.MySettings.Default.WJ_net_wxbug_api_WeatherBugWebServices
            ' Me.Url reads back the stored address. If the setting is malformed, New Uri throws
            ' UriFormatException inside this test and construction fails instead of yielding an
            ' instance with an unusable address.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed setter, which also raises the flag to true. The
                ' next statement must therefore come after it to lower the flag again. With the
                ' two swapped, the flag would stay true and a later move to a remote address would
                ' keep default credentials switched on.
                Me.UseDefaultCredentials = true
                ' False marks the default credentials as chosen automatically. The Url setter
                ' checks this flag before it switches them off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local starting address the flag is set as if the caller had chosen. A
                ' later move between addresses therefore never alters credentials on its own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows, so an assignment made through a base-typed reference skips the credential
        ''' adjustment below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads straight from the base class, so an address set through a base-typed
                ' reference is also returned here.
                Return MyBase.Url
            End Get
            Set
                ' The three tests run left to right with short-circuiting, so value is parsed only
                ' when the current address is local and the flag is false. Otherwise this setter
                ' never parses it. Example: the instance starts on localhost port 8080 and is then
                ' given an address on another host. The current address is local, the flag is
                ' false and the new address is not local, so default credentials are switched off.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly, so the flag stays false. Nothing in
                    ' this setter turns credentials back on, so a later return to a local address
                    ' leaves them off.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored only after the checks because the first test must see
                ' the old address. If the address were stored earlier, the first and third tests
                ' would examine the same address and could never both pass, so credentials would
                ' never be switched off.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' The property is Shadows, not Overrides. Code holding this object through a variable
        ''' typed as the base protocol class reaches the base property and leaves the flag
        ''' unchanged.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Returns the base value, so a change made through a base-typed reference shows up
                ' here even though the flag was not touched.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base property is written first and the flag follows, so any assignment
                ' through this setter changes both.
                MyBase.UseDefaultCredentials = value
                ' The flag is raised on every assignment, even one that repeats the current value.
                ' From then on, Url changes leave the caller's choice alone. Writing
                ' MyBase.UseDefaultCredentials directly skips the flag, and the Url setter may
                ' then override that value.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only for calls started through GetLocationListAsync. The blocking GetLocationList
        ''' returns its result directly and raises nothing.
        ''' </summary>
        Public Event GetLocationListCompleted As GetLocationListCompletedEventHandler
        
        Public Event GetUSWorldCityByLatLongCompleted As GetUSWorldCityByLatLongCompletedEventHandler
        
        Public Event GetStationListByCityCodeCompleted As GetStationListByCityCodeCompletedEventHandler
        
        Public Event GetStationListByUSZipCodeCompleted As GetStationListByUSZipCodeCompletedEventHandler
        
        Public Event GetLiveCompactWeatherByCityCodeCompleted As GetLiveCompactWeatherByCityCodeCompletedEventHandler
        
        Public Event GetLiveCompactWeatherByUSZipCodeCompleted As GetLiveCompactWeatherByUSZipCodeCompletedEventHandler
        
        Public Event GetLiveCompactWeatherByStationIDCompleted As GetLiveCompactWeatherByStationIDCompletedEventHandler
        
        Public Event GetLiveWeatherByCityCodeCompleted As GetLiveWeatherByCityCodeCompletedEventHandler
        
        Public Event GetLiveWeatherByUSZipCodeCompleted As GetLiveWeatherByUSZipCodeCompletedEventHandler
        
        Public Event GetLiveWeatherByStationIDCompleted As GetLiveWeatherByStationIDCompletedEventHandler
        
        Public Event GetAlertsDataListCompleted As GetAlertsDataListCompletedEventHandler
        
        Public Event GetForecastIssueDetailsByCityCodeCompleted As GetForecastIssueDetailsByCityCodeCompletedEventHandler
        
        Public Event GetForecastIssueDetailsByUSZipCodeCompleted As GetForecastIssueDetailsByUSZipCodeCompletedEventHandler
        
        Public Event GetForecastByCityCodeCompleted As GetForecastByCityCodeCompletedEventHandler
        
        ''' <summary>
        ''' This is the last of fifteen Completed events, one per operation. Each event is raised
        ''' from exactly one private completion method below.
        ''' </summary>
        Public Event GetForecastByUSZipCodeCompleted As GetForecastByUSZipCodeCompletedEventHandler
        
        ''' <summary>
        ''' The first string is sent as the SOAP action. Literal with Wrapped sends the arguments as
        ''' child elements of one element named after the operation, in the request namespace.
        ''' Changing any of these values stops the service matching the call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetLocationList", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLocationList(ByVal searchString As String, ByVal ACode As String) As Object()
            ' Invoke blocks until the reply arrives. A service fault comes back as SoapException
            ' and a network failure as WebException. Arguments are matched to the operation's
            ' parameters by position, so their order in this array must follow the parameter
            ' order. The single return value is element 0.
            Dim results() As Object = Me.Invoke("GetLocationList", New Object() {searchString, ACode})
            ' Each element is one of the XmlInclude types on the class, so callers must cast every
            ' item. CType of Nothing yields Nothing, so an absent result returns Nothing instead
            ' of throwing. A result of any other type throws InvalidCastException.
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetLocationListAsync(ByVal searchString As String, ByVal ACode As String)
            ' Passes Nothing as userState, so nothing distinguishes this call in the completed
            ' event.
            Me.GetLocationListAsync(searchString, ACode, Nothing)
        End Sub
        
        ''' <summary>
        ''' The argument array must list searchString and ACode in the same order as the blocking
        ''' GetLocationList. InvokeAsync reads that function's attribute and signature to build the
        ''' request.
        ''' </summary>
        Public Overloads Sub GetLocationListAsync(ByVal searchString As String, ByVal ACode As String, ByVal userState As Object)
            ' The callback delegate is created on the first asynchronous call and reused for all
            ' later ones.
            If (Me.GetLocationListOperationCompleted Is Nothing) Then
                ' AddressOf binds the delegate to this instance, so a completion always raises
                ' this instance's event and not another client's.
                Me.GetLocationListOperationCompleted = AddressOf Me.OnGetLocationListOperationCompleted
            End If
            ' Returns at once. The result arrives through the stored callback on the
            ' synchronization context captured when this call was made. userState is handed back
            ' in the completed event and is the key CancelAsync uses to pick this call.
            Me.InvokeAsync("GetLocationList", New Object() {searchString, ACode}, Me.GetLocationListOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the completion data as Object because SendOrPostCallback takes a single Object
        ''' argument.
        ''' </summary>
        Private Sub OnGetLocationListOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the reply is dropped, including any error or cancellation.
            If (Not (Me.GetLocationListCompletedEvent) Is Nothing) Then
                ' CType throws InvalidCastException if anything other than
                ' InvokeCompletedEventArgs is posted to this callback.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No exception is thrown here for a failed call. The error and the cancelled flag
                ' travel in the event arguments, so handlers must check them before reading
                ' results.
                RaiseEvent GetLocationListCompleted(Me, New GetLocationListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Under the wrapped style, the parameter names latitude, longitude and ACode become the
        ''' request's child element names. Renaming a parameter therefore changes what the service
        ''' receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetUSWorldCityByLatLong", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUSWorldCityByLatLong(ByVal latitude As Decimal, ByVal longitude As Decimal, ByVal ACode As String) As LocationUSWorldCityData
            ' Latitude and longitude are Decimal, so they are written as exact decimal text with
            ' no binary floating-point rounding. Element 0 is cast to LocationUSWorldCityData;
            ' Nothing passes through as Nothing.
            Dim results() As Object = Me.Invoke("GetUSWorldCityByLatLong", New Object() {latitude, longitude, ACode})
            ' A reply element that is not LocationUSWorldCityData throws InvalidCastException
            ' here, after the network round trip has already finished.
            Return CType(results(0),LocationUSWorldCityData)
        End Function
        
        ''' <summary>
        ''' Delegates to the four-argument overload with a Nothing userState. Only that overload
        ''' touches the callback field.
        ''' </summary>
        Public Overloads Sub GetUSWorldCityByLatLongAsync(ByVal latitude As Decimal, ByVal longitude As Decimal, ByVal ACode As String)
            Me.GetUSWorldCityByLatLongAsync(latitude, longitude, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetUSWorldCityByLatLongAsync(ByVal latitude As Decimal, ByVal longitude As Decimal, ByVal ACode As String, ByVal userState As Object)
            ' The field is written only on the next line, from Nothing to a delegate. Once set, it
            ' keeps that delegate for the life of the instance.
            If (Me.GetUSWorldCityByLatLongOperationCompleted Is Nothing) Then
                Me.GetUSWorldCityByLatLongOperationCompleted = AddressOf Me.OnGetUSWorldCityByLatLongOperationCompleted
            End If
            ' InvokeAsync finds the SOAP metadata through this method-name string, which must
            ' equal the name of the blocking function that carries the attribute. Renaming
            ' GetUSWorldCityByLatLong without updating the string breaks the async call at run
            ' time.
            Me.InvokeAsync("GetUSWorldCityByLatLong", New Object() {latitude, longitude, ACode}, Me.GetUSWorldCityByLatLongOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUSWorldCityByLatLongOperationCompleted(ByVal arg As Object)
            ' GetUSWorldCityByLatLongCompletedEvent is the hidden field that Visual Basic creates
            ' behind the event declaration. It is Nothing while no handler is attached.
            If (Not (Me.GetUSWorldCityByLatLongCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is handed to the event arguments, not just element 0.
                RaiseEvent GetUSWorldCityByLatLongCompleted(Me, New GetUSWorldCityByLatLongCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request element names follow the parameters cityCode, unitType and ACode. The
        ''' live-weather methods spell their second parameter unittype, so their requests carry an
        ''' element with different letter case.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetStationListByCityCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStationListByCityCode(ByVal cityCode As String, ByVal unitType As UnitType, ByVal ACode As String) As Object()
            ' unitType is an enumeration, and the XML serializer writes it by member name, so
            ' renaming a member changes what the service receives.
            Dim results() As Object = Me.Invoke("GetStationListByCityCode", New Object() {cityCode, unitType, ACode})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetStationListByCityCodeAsync(ByVal cityCode As String, ByVal unitType As UnitType, ByVal ACode As String)
            Me.GetStationListByCityCodeAsync(cityCode, unitType, ACode, Nothing)
        End Sub
        
        ''' <summary>
        ''' The overload called by the three-argument version. Its argument order matches the
        ''' blocking call.
        ''' </summary>
        Public Overloads Sub GetStationListByCityCodeAsync(ByVal cityCode As String, ByVal unitType As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetStationListByCityCodeOperationCompleted Is Nothing) Then
                Me.GetStationListByCityCodeOperationCompleted = AddressOf Me.OnGetStationListByCityCodeOperationCompleted
            End If
            ' A userState object already used by another call that is still running makes
            ' InvokeAsync throw. Concurrent calls therefore each need their own state object.
            Me.InvokeAsync("GetStationListByCityCode", New Object() {cityCode, unitType, ACode}, Me.GetStationListByCityCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetStationListByCityCodeOperationCompleted(ByVal arg As Object)
            ' The test reads the event's backing field, not a property, so checking it costs
            ' nothing when no handler is attached.
            If (Not (Me.GetStationListByCityCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetStationListByCityCodeCompleted(Me, New GetStationListByCityCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetStationListByUSZipCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStationListByUSZipCode(ByVal zipCode As String, ByVal unitType As UnitType, ByVal ACode As String) As Object()
            ' zipCode is sent as a string, so a code such as 01234 keeps its leading zero.
            Dim results() As Object = Me.Invoke("GetStationListByUSZipCode", New Object() {zipCode, unitType, ACode})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetStationListByUSZipCodeAsync(ByVal zipCode As String, ByVal unitType As UnitType, ByVal ACode As String)
            ' The same three arguments are passed on unchanged, plus Nothing for the state object.
            Me.GetStationListByUSZipCodeAsync(zipCode, unitType, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetStationListByUSZipCodeAsync(ByVal zipCode As String, ByVal unitType As UnitType, ByVal ACode As String, ByVal userState As Object)
            ' This callback field is separate from the city-code one, so a completion of one
            ' lookup never reaches the other lookup's event.
            If (Me.GetStationListByUSZipCodeOperationCompleted Is Nothing) Then
                Me.GetStationListByUSZipCodeOperationCompleted = AddressOf Me.OnGetStationListByUSZipCodeOperationCompleted
            End If
            ' The operation name string must match GetStationListByUSZipCode exactly, or the
            ' library cannot find the method's SOAP attribute.
            Me.InvokeAsync("GetStationListByUSZipCode", New Object() {zipCode, unitType, ACode}, Me.GetStationListByUSZipCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetStationListByUSZipCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetStationListByUSZipCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised on the context the callback was posted to. Handlers that update a user
                ' interface rely on that context being the one current when the call started.
                RaiseEvent GetStationListByUSZipCodeCompleted(Me, New GetStationListByUSZipCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetLiveCompactWeatherByCityCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLiveCompactWeatherByCityCode(ByVal cityCode As String, ByVal unittype As UnitType, ByVal ACode As String) As LiveCompactWeatherData
            ' Same call shape as the other weather lookups: location key, unit type, ACode, in
            ' that order. A reply that is not LiveCompactWeatherData throws InvalidCastException.
            Dim results() As Object = Me.Invoke("GetLiveCompactWeatherByCityCode", New Object() {cityCode, unittype, ACode})
            Return CType(results(0),LiveCompactWeatherData)
        End Function
        
        Public Overloads Sub GetLiveCompactWeatherByCityCodeAsync(ByVal cityCode As String, ByVal unittype As UnitType, ByVal ACode As String)
            Me.GetLiveCompactWeatherByCityCodeAsync(cityCode, unittype, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetLiveCompactWeatherByCityCodeAsync(ByVal cityCode As String, ByVal unittype As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetLiveCompactWeatherByCityCodeOperationCompleted Is Nothing) Then
                Me.GetLiveCompactWeatherByCityCodeOperationCompleted = AddressOf Me.OnGetLiveCompactWeatherByCityCodeOperationCompleted
            End If
            ' The same three arguments as the blocking call are passed in the same order. Adding a
            ' parameter means changing both arrays and the attribute-bearing signature together.
            Me.InvokeAsync("GetLiveCompactWeatherByCityCode", New Object() {cityCode, unittype, ACode}, Me.GetLiveCompactWeatherByCityCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLiveCompactWeatherByCityCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLiveCompactWeatherByCityCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled travel with Results, so a handler for this operation sees a
                ' failed lookup as data rather than as an exception.
                RaiseEvent GetLiveCompactWeatherByCityCodeCompleted(Me, New GetLiveCompactWeatherByCityCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetLiveCompactWeatherByUSZipCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLiveCompactWeatherByUSZipCode(ByVal zipCode As String, ByVal unittype As UnitType, ByVal ACode As String) As LiveCompactWeatherData
            ' This differs from the city-code compact lookup only in its first argument, both in
            ' meaning and in the element name sent.
            Dim results() As Object = Me.Invoke("GetLiveCompactWeatherByUSZipCode", New Object() {zipCode, unittype, ACode})
            ' Nothing passes through the cast unchanged, so callers must test the result before
            ' reading its members.
            Return CType(results(0),LiveCompactWeatherData)
        End Function
        
        Public Overloads Sub GetLiveCompactWeatherByUSZipCodeAsync(ByVal zipCode As String, ByVal unittype As UnitType, ByVal ACode As String)
            Me.GetLiveCompactWeatherByUSZipCodeAsync(zipCode, unittype, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetLiveCompactWeatherByUSZipCodeAsync(ByVal zipCode As String, ByVal unittype As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetLiveCompactWeatherByUSZipCodeOperationCompleted Is Nothing) Then
                Me.GetLiveCompactWeatherByUSZipCodeOperationCompleted = AddressOf Me.OnGetLiveCompactWeatherByUSZipCodeOperationCompleted
            End If
            ' Returns before any network work is done. Exceptions from the request arrive later
            ' through the event's Error value, not from this call.
            Me.InvokeAsync("GetLiveCompactWeatherByUSZipCode", New Object() {zipCode, unittype, ACode}, Me.GetLiveCompactWeatherByUSZipCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLiveCompactWeatherByUSZipCodeOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the result is lost. Nothing in this class keeps it for a
            ' later read.
            If (Not (Me.GetLiveCompactWeatherByUSZipCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLiveCompactWeatherByUSZipCodeCompleted(Me, New GetLiveCompactWeatherByUSZipCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetLiveCompactWeatherByStationID", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLiveCompactWeatherByStationID(ByVal stationid As String, ByVal unittype As UnitType, ByVal ACode As String) As LiveCompactWeatherData
            ' stationid is passed through unchanged. Whether the identifier exists is decided by
            ' the service, and a rejected identifier surfaces from Invoke as a fault.
            Dim results() As Object = Me.Invoke("GetLiveCompactWeatherByStationID", New Object() {stationid, unittype, ACode})
            Return CType(results(0),LiveCompactWeatherData)
        End Function
        
        ''' <summary>
        ''' Same shape as the other async wrappers: three operation arguments, then Nothing as the
        ''' state object.
        ''' </summary>
        Public Overloads Sub GetLiveCompactWeatherByStationIDAsync(ByVal stationid As String, ByVal unittype As UnitType, ByVal ACode As String)
            Me.GetLiveCompactWeatherByStationIDAsync(stationid, unittype, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetLiveCompactWeatherByStationIDAsync(ByVal stationid As String, ByVal unittype As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetLiveCompactWeatherByStationIDOperationCompleted Is Nothing) Then
                Me.GetLiveCompactWeatherByStationIDOperationCompleted = AddressOf Me.OnGetLiveCompactWeatherByStationIDOperationCompleted
            End If
            ' The three values are copied into a new array for each call, so later changes to the
            ' caller's variables do not affect a request in progress.
            Me.InvokeAsync("GetLiveCompactWeatherByStationID", New Object() {stationid, unittype, ACode}, Me.GetLiveCompactWeatherByStationIDOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLiveCompactWeatherByStationIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLiveCompactWeatherByStationIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The sender passed to handlers is this client instance, so one handler can serve
                ' several clients and tell them apart.
                RaiseEvent GetLiveCompactWeatherByStationIDCompleted(Me, New GetLiveCompactWeatherByStationIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetLiveWeatherByCityCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLiveWeatherByCityCode(ByVal cityCode As String, ByVal unittype As UnitType, ByVal ACode As String) As LiveWeatherData
            ' Returns LiveWeatherData, not the compact type. The argument order matches the
            ' compact variant.
            Dim results() As Object = Me.Invoke("GetLiveWeatherByCityCode", New Object() {cityCode, unittype, ACode})
            Return CType(results(0),LiveWeatherData)
        End Function
        
        ''' <summary>
        ''' Starts the full live-weather lookup without a state object, so its completion cannot be
        ''' matched to a specific call.
        ''' </summary>
        Public Overloads Sub GetLiveWeatherByCityCodeAsync(ByVal cityCode As String, ByVal unittype As UnitType, ByVal ACode As String)
            Me.GetLiveWeatherByCityCodeAsync(cityCode, unittype, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetLiveWeatherByCityCodeAsync(ByVal cityCode As String, ByVal unittype As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetLiveWeatherByCityCodeOperationCompleted Is Nothing) Then
                Me.GetLiveWeatherByCityCodeOperationCompleted = AddressOf Me.OnGetLiveWeatherByCityCodeOperationCompleted
            End If
            ' Uses the full live-weather operation name. Confusing it with the compact variant
            ' would send the request to the other operation.
            Me.InvokeAsync("GetLiveWeatherByCityCode", New Object() {cityCode, unittype, ACode}, Me.GetLiveWeatherByCityCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLiveWeatherByCityCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLiveWeatherByCityCodeCompletedEvent) Is Nothing) Then
                ' Only GetLiveWeatherByCityCodeAsync registers this callback, so completion data
                ' from another operation cannot arrive here.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLiveWeatherByCityCodeCompleted(Me, New GetLiveWeatherByCityCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetLiveWeatherByUSZipCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLiveWeatherByUSZipCode(ByVal zipCode As String, ByVal unittype As UnitType, ByVal ACode As String) As LiveWeatherData
            ' Same argument order as the other zip-code weather lookups: zip code, unit type, then
            ' ACode.
            Dim results() As Object = Me.Invoke("GetLiveWeatherByUSZipCode", New Object() {zipCode, unittype, ACode})
            ' A compact weather reply would not cast to LiveWeatherData and would throw
            ' InvalidCastException.
            Return CType(results(0),LiveWeatherData)
        End Function
        
        Public Overloads Sub GetLiveWeatherByUSZipCodeAsync(ByVal zipCode As String, ByVal unittype As UnitType, ByVal ACode As String)
            Me.GetLiveWeatherByUSZipCodeAsync(zipCode, unittype, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetLiveWeatherByUSZipCodeAsync(ByVal zipCode As String, ByVal unittype As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetLiveWeatherByUSZipCodeOperationCompleted Is Nothing) Then
                Me.GetLiveWeatherByUSZipCodeOperationCompleted = AddressOf Me.OnGetLiveWeatherByUSZipCodeOperationCompleted
            End If
            ' The callback field is checked and set just before this call, so the delegate always
            ' exists when InvokeAsync runs.
            Me.InvokeAsync("GetLiveWeatherByUSZipCode", New Object() {zipCode, unittype, ACode}, Me.GetLiveWeatherByUSZipCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLiveWeatherByUSZipCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLiveWeatherByUSZipCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event arguments carry the UserState given to GetLiveWeatherByUSZipCodeAsync,
                ' letting a handler match the reply to its request.
                RaiseEvent GetLiveWeatherByUSZipCodeCompleted(Me, New GetLiveWeatherByUSZipCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetLiveWeatherByStationID", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLiveWeatherByStationID(ByVal stationid As String, ByVal unittype As UnitType, ByVal ACode As String) As LiveWeatherData
            ' The station-based full lookup. Together with the city-code and zip-code versions, it
            ' returns the same LiveWeatherData shape.
            Dim results() As Object = Me.Invoke("GetLiveWeatherByStationID", New Object() {stationid, unittype, ACode})
            Return CType(results(0),LiveWeatherData)
        End Function
        
        Public Overloads Sub GetLiveWeatherByStationIDAsync(ByVal stationid As String, ByVal unittype As UnitType, ByVal ACode As String)
            Me.GetLiveWeatherByStationIDAsync(stationid, unittype, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetLiveWeatherByStationIDAsync(ByVal stationid As String, ByVal unittype As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetLiveWeatherByStationIDOperationCompleted Is Nothing) Then
                Me.GetLiveWeatherByStationIDOperationCompleted = AddressOf Me.OnGetLiveWeatherByStationIDOperationCompleted
            End If
            ' An operation name that does not match any attributed method here makes InvokeAsync
            ' fail before anything is sent.
            Me.InvokeAsync("GetLiveWeatherByStationID", New Object() {stationid, unittype, ACode}, Me.GetLiveWeatherByStationIDOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetLiveWeatherByStationIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLiveWeatherByStationIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised at most once per async call, with either a result, an error or a
                ' cancellation.
                RaiseEvent GetLiveWeatherByStationIDCompleted(Me, New GetLiveWeatherByStationIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetAlertsDataList", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAlertsDataList(ByVal zipCode As String, ByVal ACode As String) As Object()
            ' Takes a zip code and ACode only, with no unit type, unlike the forecast and weather
            ' calls.
            Dim results() As Object = Me.Invoke("GetAlertsDataList", New Object() {zipCode, ACode})
            ' Elements of the alert list take the types the reply's XML names, chosen from those
            ' listed in XmlInclude on the class.
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetAlertsDataListAsync(ByVal zipCode As String, ByVal ACode As String)
            ' Two arguments only, matching the blocking call, plus Nothing as the state object.
            Me.GetAlertsDataListAsync(zipCode, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetAlertsDataListAsync(ByVal zipCode As String, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetAlertsDataListOperationCompleted Is Nothing) Then
                Me.GetAlertsDataListOperationCompleted = AddressOf Me.OnGetAlertsDataListOperationCompleted
            End If
            ' The argument array has two entries, so it must not be given the three-argument order
            ' used by the weather calls.
            Me.InvokeAsync("GetAlertsDataList", New Object() {zipCode, ACode}, Me.GetAlertsDataListOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAlertsDataListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAlertsDataListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Alerts arrive as an untyped list in the event arguments as well, so handlers
                ' cast each element just as synchronous callers do.
                RaiseEvent GetAlertsDataListCompleted(Me, New GetAlertsDataListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetForecastIssueDetailsByCityCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetForecastIssueDetailsByCityCode(ByVal cityCode As String, ByVal ACode As String) As ApiForecastIssueData
            ' Issue details take no unit type. The reply is cast to ApiForecastIssueData.
            Dim results() As Object = Me.Invoke("GetForecastIssueDetailsByCityCode", New Object() {cityCode, ACode})
            Return CType(results(0),ApiForecastIssueData)
        End Function
        
        ''' <summary>
        ''' No unit type here either, so the wrapper passes only cityCode, ACode and Nothing.
        ''' </summary>
        Public Overloads Sub GetForecastIssueDetailsByCityCodeAsync(ByVal cityCode As String, ByVal ACode As String)
            Me.GetForecastIssueDetailsByCityCodeAsync(cityCode, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetForecastIssueDetailsByCityCodeAsync(ByVal cityCode As String, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetForecastIssueDetailsByCityCodeOperationCompleted Is Nothing) Then
                Me.GetForecastIssueDetailsByCityCodeOperationCompleted = AddressOf Me.OnGetForecastIssueDetailsByCityCodeOperationCompleted
            End If
            ' The array order cityCode, ACode follows the blocking
            ' GetForecastIssueDetailsByCityCode signature.
            Me.InvokeAsync("GetForecastIssueDetailsByCityCode", New Object() {cityCode, ACode}, Me.GetForecastIssueDetailsByCityCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetForecastIssueDetailsByCityCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetForecastIssueDetailsByCityCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event's result is the issue details reply, not a forecast list.
                RaiseEvent GetForecastIssueDetailsByCityCodeCompleted(Me, New GetForecastIssueDetailsByCityCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetForecastIssueDetailsByUSZipCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetForecastIssueDetailsByUSZipCode(ByVal zipCode As String, ByVal ACode As String) As ApiForecastIssueData
            ' The zip-code variant of the issue-details lookup, taking the same two kinds of
            ' arguments in the same order.
            Dim results() As Object = Me.Invoke("GetForecastIssueDetailsByUSZipCode", New Object() {zipCode, ACode})
            ' A reply of another type throws InvalidCastException, and Nothing is returned as
            ' Nothing.
            Return CType(results(0),ApiForecastIssueData)
        End Function
        
        Public Overloads Sub GetForecastIssueDetailsByUSZipCodeAsync(ByVal zipCode As String, ByVal ACode As String)
            Me.GetForecastIssueDetailsByUSZipCodeAsync(zipCode, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetForecastIssueDetailsByUSZipCodeAsync(ByVal zipCode As String, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetForecastIssueDetailsByUSZipCodeOperationCompleted Is Nothing) Then
                Me.GetForecastIssueDetailsByUSZipCodeOperationCompleted = AddressOf Me.OnGetForecastIssueDetailsByUSZipCodeOperationCompleted
            End If
            ' The callback set just above is reused by every later
            ' GetForecastIssueDetailsByUSZipCodeAsync call on this instance.
            Me.InvokeAsync("GetForecastIssueDetailsByUSZipCode", New Object() {zipCode, ACode}, Me.GetForecastIssueDetailsByUSZipCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetForecastIssueDetailsByUSZipCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetForecastIssueDetailsByUSZipCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No handler means the reply, including any fault, is discarded without a trace.
                RaiseEvent GetForecastIssueDetailsByUSZipCodeCompleted(Me, New GetForecastIssueDetailsByUSZipCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetForecastByCityCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetForecastByCityCode(ByVal cityCode As String, ByVal unitType As UnitType, ByVal ACode As String) As Object()
            ' Returns Object(), not a typed forecast, so each element must be cast by the caller.
            Dim results() As Object = Me.Invoke("GetForecastByCityCode", New Object() {cityCode, unitType, ACode})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetForecastByCityCodeAsync(ByVal cityCode As String, ByVal unitType As UnitType, ByVal ACode As String)
            ' Starts the city-code forecast without a state object.
            Me.GetForecastByCityCodeAsync(cityCode, unitType, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetForecastByCityCodeAsync(ByVal cityCode As String, ByVal unitType As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetForecastByCityCodeOperationCompleted Is Nothing) Then
                Me.GetForecastByCityCodeOperationCompleted = AddressOf Me.OnGetForecastByCityCodeOperationCompleted
            End If
            ' Forecast requests need the unit type in second position, as in the blocking
            ' GetForecastByCityCode.
            Me.InvokeAsync("GetForecastByCityCode", New Object() {cityCode, unitType, ACode}, Me.GetForecastByCityCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetForecastByCityCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetForecastByCityCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The forecast list reaches handlers as the raw Results array wrapped in the event
                ' arguments.
                RaiseEvent GetForecastByCityCodeCompleted(Me, New GetForecastByCityCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.wxbug.net/GetForecastByUSZipCode", RequestNamespace:="http://api.wxbug.net/", ResponseNamespace:="http://api.wxbug.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetForecastByUSZipCode(ByVal zipCode As String, ByVal unitType As UnitType, ByVal ACode As String) As Object()
            ' Same call as the city-code forecast except for the first argument, which is sent as
            ' zipCode.
            Dim results() As Object = Me.Invoke("GetForecastByUSZipCode", New Object() {zipCode, unitType, ACode})
            ' Each element of the returned array has to be cast by the caller to the forecast type
            ' it holds.
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetForecastByUSZipCodeAsync(ByVal zipCode As String, ByVal unitType As UnitType, ByVal ACode As String)
            Me.GetForecastByUSZipCodeAsync(zipCode, unitType, ACode, Nothing)
        End Sub
        
        Public Overloads Sub GetForecastByUSZipCodeAsync(ByVal zipCode As String, ByVal unitType As UnitType, ByVal ACode As String, ByVal userState As Object)
            If (Me.GetForecastByUSZipCodeOperationCompleted Is Nothing) Then
                Me.GetForecastByUSZipCodeOperationCompleted = AddressOf Me.OnGetForecastByUSZipCodeOperationCompleted
            End If
            ' This is the last of the async wrappers. Like the others, it returns at once and
            ' reports through its Completed event.
            Me.InvokeAsync("GetForecastByUSZipCode", New Object() {zipCode, unitType, ACode}, Me.GetForecastByUSZipCodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetForecastByUSZipCodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetForecastByUSZipCodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised with the same four values, results, error, cancelled flag and state, as
                ' every other completion in this class.
                RaiseEvent GetForecastByUSZipCodeCompleted(Me, New GetForecastByUSZipCodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base CancelAsync is protected, and Shadows with Public exposes it. The userState
        ''' must be the same object passed to the asynchronous call being cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Only asynchronous calls can be cancelled this way. A blocking call such as
            ' GetForecastByCityCode runs until it finishes or fails on its own.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Judges an address local by host name text and port only. The constructor and the Url
        ''' setter both use the answer to decide credentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing address counts as not local and is never parsed, so no credential change
            ' follows from it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returning false for an unset address keeps the Url setter's first test from
                ' passing, so an unset current address never switches credentials off.
                Return false
            End If
            ' New Uri throws UriFormatException for relative or malformed text. A bad address
            ' therefore fails here, before MyBase.Url is changed, whether it comes from settings
            ' in the constructor or from a later assignment.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Two tests must both pass: the port is 1024 or higher, and the host text equals
            ' localhost in any letter case. Example: localhost on port 8080 gives true; localhost
            ' on the default HTTP port 80 gives false. A loopback IP address on port 8080 also
            ' gives false, because only the host name text is compared.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Any other host, or a port below 1024, ends here. For example, localhost on port 443
            ' gives false.
            Return false
        End Function
    End Class
    
End Namespace
