' Wraps a remote SOAP web service that hands out release information and release files for a site,
' and records when a release was downloaded or installed. Each remote operation is exposed four
' ways: a blocking call, a Begin/End pair, and an XxxAsync method that reports through a matching
' XxxCompleted event. All of these forward the operation name and a positional argument array to
' the SoapHttpClientProtocol base, which sends the request and deserializes the reply. The Url and
' UseDefaultCredentials properties share one flag, so that default Windows credentials switched on
' for a local endpoint are switched off again when the client is pointed at a non-local one.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PAAdmin
    
    ''' <summary>
    ''' The binding name and namespace here must match the service description, because the base
    ''' protocol uses them to build each request's SOAP action and XML namespaces.
    ''' DebuggerStepThrough makes the debugger step over this class's members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebReleaseSoap", [Namespace]:="http://tempuri.org/ElriNo.Management/WebRelease")>  _
    Public Class WebRelease
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these completion callbacks is created on the first call to its XxxAsync overload
        ''' and then reused for later calls. Each points at the private OnXxxOperationCompleted
        ''' method, which turns the base class's InvokeCompletedEventArgs into the public
        ''' XxxCompleted event.
        ''' </summary>
        Private GetReleaseInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDORLEMEXReleaseInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetReleaseInfoX64OperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetReleaseFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetReleaseFileX64OperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetEncryptedSizeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateDownloadedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateInstaledOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen by a caller (True) or only switched on
        ''' automatically for a local endpoint (False). The Url setter turns credentials off again
        ''' only while this is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter below rather than straight to
            ' the base, so the credential rule in that setter is applied to the configured address
            ' as well.
            Me.Url = My.MySettings.Default.SolraLix_PAAdmin_WebRelease
            ' If the configured address is localhost on a port of 1024 or more, default
            ' credentials are switched on for it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The assignment just above goes through the shadowed UseDefaultCredentials
                ' setter, which sets the flag to True. It must be reset to False afterwards, or a
                ' later move to a non-local Url would not turn the credentials off again. Swapping
                ' these two lines would break that.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local starting address the flag is set True, so later Url changes
                ' never alter UseDefaultCredentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Because this is Shadows rather than Overrides, the rule applies only when the object is
        ''' used through the WebRelease type. Code holding it as a SoapHttpClientProtocol sets the
        ''' base Url directly and skips the check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold. Worked case: the old address is host localhost
                ' on port 8080, credentials were switched on by the constructor (flag False), and
                ' the new address has a different host, so credentials are turned off. If the new
                ' address is still localhost on 8080, or a caller set the credentials explicitly,
                ' they stay as they are.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, not Me.UseDefaultCredentials, so the flag
                    ' stays False and the automatic behaviour continues for later Url changes.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even one that repeats the current value, marks the setting as explicit.
        ''' After that the Url setter never changes it again.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetReleaseInfoCompleted As GetReleaseInfoCompletedEventHandler
        
        '''<remarks/>
        Public Event GetDORLEMEXReleaseInfoCompleted As GetDORLEMEXReleaseInfoCompletedEventHandler
        
        '''<remarks/>
        Public Event GetReleaseInfoX64Completed As GetReleaseInfoX64CompletedEventHandler
        
        '''<remarks/>
        Public Event GetReleaseFileCompleted As GetReleaseFileCompletedEventHandler
        
        '''<remarks/>
        Public Event GetReleaseFileX64Completed As GetReleaseFileX64CompletedEventHandler
        
        '''<remarks/>
        Public Event GetEncryptedSizeCompleted As GetEncryptedSizeCompletedEventHandler
        
        '''<remarks/>
        Public Event UpdateDownloadedCompleted As UpdateDownloadedCompletedEventHandler
        
        '''<remarks/>
        Public Event UpdateInstaledCompleted As UpdateInstaledCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/GetReleaseInfo", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetReleaseInfo(ByVal SiteName As String) As System.Data.DataSet
            ' Invoke blocks until the reply arrives. It finds the operation by this method name
            ' and serializes the array entries in the order of this method's parameters, so the
            ' array order must match the signature. The first element of the returned array is the
            ' operation's return value.
            Dim results() As Object = Me.Invoke("GetReleaseInfo", New Object() {SiteName})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginGetReleaseInfo(ByVal SiteName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same request without blocking. The returned IAsyncResult must be passed
            ' to EndGetReleaseInfo to get the DataSet, or any error, back.
            Return Me.BeginInvoke("GetReleaseInfo", New Object() {SiteName}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetReleaseInfo(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke waits for the call to finish if it is still running, and rethrows any
            ' failure from the call as an exception here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetReleaseInfoAsync(ByVal SiteName As String)
            ' Passes Nothing as userState. The base class then has no distinct token for this
            ' call, so CancelAsync cannot single it out.
            Me.GetReleaseInfoAsync(SiteName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetReleaseInfoAsync(ByVal SiteName As String, ByVal userState As Object)
            ' The callback delegate is built only once, on first use, and reused for every later
            ' GetReleaseInfoAsync call.
            If (Me.GetReleaseInfoOperationCompleted Is Nothing) Then
                Me.GetReleaseInfoOperationCompleted = AddressOf Me.OnGetReleaseInfoOperationCompleted
            End If
            ' Returns at once. When the reply or an error arrives, the base class calls
            ' OnGetReleaseInfoOperationCompleted with an InvokeCompletedEventArgs that carries the
            ' userState given here.
            Me.InvokeAsync("GetReleaseInfo", New Object() {SiteName}, Me.GetReleaseInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when a GetReleaseInfoAsync call finishes, whether it succeeded, failed or was
        ''' cancelled. Errors are not thrown here; they are carried in the event arguments.
        ''' </summary>
        Private Sub OnGetReleaseInfoOperationCompleted(ByVal arg As Object)
            ' GetReleaseInfoCompletedEvent is the backing delegate that Visual Basic declares for
            ' the GetReleaseInfoCompleted event. When no handler is attached it is Nothing, and
            ' the result is dropped without building event arguments.
            If (Not (Me.GetReleaseInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes on the raw Results array together with Error, Cancelled and UserState.
                ' Handlers should check Error and Cancelled before reading the result.
                RaiseEvent GetReleaseInfoCompleted(Me, New GetReleaseInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/GetDORLEMEXReleaseInfo", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDORLEMEXReleaseInfo(ByVal SiteName As String) As System.Data.DataSet
            ' Same pattern as GetReleaseInfo, sent to the GetDORLEMEXReleaseInfo operation.
            Dim results() As Object = Me.Invoke("GetDORLEMEXReleaseInfo", New Object() {SiteName})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginGetDORLEMEXReleaseInfo(ByVal SiteName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same Begin/End contract as BeginGetReleaseInfo, but for the GetDORLEMEXReleaseInfo
            ' operation and its own EndGetDORLEMEXReleaseInfo.
            Return Me.BeginInvoke("GetDORLEMEXReleaseInfo", New Object() {SiteName}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetDORLEMEXReleaseInfo(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetDORLEMEXReleaseInfoAsync(ByVal SiteName As String)
            Me.GetDORLEMEXReleaseInfoAsync(SiteName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetDORLEMEXReleaseInfoAsync(ByVal SiteName As String, ByVal userState As Object)
            ' This operation has its own lazily created callback field, so its completions raise
            ' only GetDORLEMEXReleaseInfoCompleted and never GetReleaseInfoCompleted.
            If (Me.GetDORLEMEXReleaseInfoOperationCompleted Is Nothing) Then
                Me.GetDORLEMEXReleaseInfoOperationCompleted = AddressOf Me.OnGetDORLEMEXReleaseInfoOperationCompleted
            End If
            Me.InvokeAsync("GetDORLEMEXReleaseInfo", New Object() {SiteName}, Me.GetDORLEMEXReleaseInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDORLEMEXReleaseInfoOperationCompleted(ByVal arg As Object)
            ' Skipped when no handler is subscribed to GetDORLEMEXReleaseInfoCompleted.
            If (Not (Me.GetDORLEMEXReleaseInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDORLEMEXReleaseInfoCompleted(Me, New GetDORLEMEXReleaseInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/GetReleaseInfoX64", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetReleaseInfoX64(ByVal SiteName As String) As System.Data.DataSet
            ' Takes the same single SiteName argument as GetReleaseInfo, but calls the separate
            ' GetReleaseInfoX64 operation and casts the first result to a DataSet.
            Dim results() As Object = Me.Invoke("GetReleaseInfoX64", New Object() {SiteName})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BeginGetReleaseInfoX64(ByVal SiteName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetReleaseInfoX64", New Object() {SiteName}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetReleaseInfoX64(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetReleaseInfoX64Async(ByVal SiteName As String)
            Me.GetReleaseInfoX64Async(SiteName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetReleaseInfoX64Async(ByVal SiteName As String, ByVal userState As Object)
            ' Its own callback field keeps X64 completions apart from the other release-info
            ' events.
            If (Me.GetReleaseInfoX64OperationCompleted Is Nothing) Then
                Me.GetReleaseInfoX64OperationCompleted = AddressOf Me.OnGetReleaseInfoX64OperationCompleted
            End If
            Me.InvokeAsync("GetReleaseInfoX64", New Object() {SiteName}, Me.GetReleaseInfoX64OperationCompleted, userState)
        End Sub
        
        Private Sub OnGetReleaseInfoX64OperationCompleted(ByVal arg As Object)
            If (Not (Me.GetReleaseInfoX64CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetReleaseInfoX64Completed(Me, New GetReleaseInfoX64CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/GetReleaseFile", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetReleaseFile(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The three arguments go on the wire in the order SiteName, ReleaseKey, FileName.
            ' Because of the base64Binary attribute on the return type, the reply element is read
            ' as base64 text and decoded into this byte array, so the whole file is held in memory
            ' at once.
            Dim results() As Object = Me.Invoke("GetReleaseFile", New Object() {SiteName, ReleaseKey, FileName})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Function BeginGetReleaseFile(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The argument order must match the blocking GetReleaseFile method, because the base
            ' class maps array entries to parameters by position.
            Return Me.BeginInvoke("GetReleaseFile", New Object() {SiteName, ReleaseKey, FileName}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetReleaseFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetReleaseFileAsync(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String)
            Me.GetReleaseFileAsync(SiteName, ReleaseKey, FileName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetReleaseFileAsync(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String, ByVal userState As Object)
            ' Completions of this operation raise GetReleaseFileCompleted through their own
            ' callback field.
            If (Me.GetReleaseFileOperationCompleted Is Nothing) Then
                Me.GetReleaseFileOperationCompleted = AddressOf Me.OnGetReleaseFileOperationCompleted
            End If
            Me.InvokeAsync("GetReleaseFile", New Object() {SiteName, ReleaseKey, FileName}, Me.GetReleaseFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetReleaseFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetReleaseFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetReleaseFileCompleted(Me, New GetReleaseFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/GetReleaseFileX64", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetReleaseFileX64(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same arguments and base64 byte-array result as GetReleaseFile, but sent to the
            ' GetReleaseFileX64 operation.
            Dim results() As Object = Me.Invoke("GetReleaseFileX64", New Object() {SiteName, ReleaseKey, FileName})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Function BeginGetReleaseFileX64(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetReleaseFileX64", New Object() {SiteName, ReleaseKey, FileName}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetReleaseFileX64(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetReleaseFileX64Async(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String)
            Me.GetReleaseFileX64Async(SiteName, ReleaseKey, FileName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetReleaseFileX64Async(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal FileName As String, ByVal userState As Object)
            ' The callback is created once and routes only to GetReleaseFileX64Completed.
            If (Me.GetReleaseFileX64OperationCompleted Is Nothing) Then
                Me.GetReleaseFileX64OperationCompleted = AddressOf Me.OnGetReleaseFileX64OperationCompleted
            End If
            Me.InvokeAsync("GetReleaseFileX64", New Object() {SiteName, ReleaseKey, FileName}, Me.GetReleaseFileX64OperationCompleted, userState)
        End Sub
        
        Private Sub OnGetReleaseFileX64OperationCompleted(ByVal arg As Object)
            If (Not (Me.GetReleaseFileX64CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetReleaseFileX64Completed(Me, New GetReleaseFileX64CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/GetEncryptedSize", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEncryptedSize(ByVal ReleaseKey As Long, ByVal FileName As String) As Long
            ' Unlike the file download, this operation takes no SiteName, only ReleaseKey and
            ' FileName. The first result is converted to Long.
            Dim results() As Object = Me.Invoke("GetEncryptedSize", New Object() {ReleaseKey, FileName})
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Function BeginGetEncryptedSize(ByVal ReleaseKey As Long, ByVal FileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetEncryptedSize", New Object() {ReleaseKey, FileName}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetEncryptedSize(ByVal asyncResult As System.IAsyncResult) As Long
            ' EndInvoke rethrows any failure of the call before the result is converted to Long.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetEncryptedSizeAsync(ByVal ReleaseKey As Long, ByVal FileName As String)
            Me.GetEncryptedSizeAsync(ReleaseKey, FileName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetEncryptedSizeAsync(ByVal ReleaseKey As Long, ByVal FileName As String, ByVal userState As Object)
            ' The callback is created once and routes completions to GetEncryptedSizeCompleted.
            If (Me.GetEncryptedSizeOperationCompleted Is Nothing) Then
                Me.GetEncryptedSizeOperationCompleted = AddressOf Me.OnGetEncryptedSizeOperationCompleted
            End If
            Me.InvokeAsync("GetEncryptedSize", New Object() {ReleaseKey, FileName}, Me.GetEncryptedSizeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetEncryptedSizeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetEncryptedSizeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetEncryptedSizeCompleted(Me, New GetEncryptedSizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/UpdateDownloaded", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateDownloaded(ByVal SiteName As String, ByVal ReleaseKey As Long)
            ' The operation returns no value, so the result array from Invoke is ignored. A fault
            ' from the service still surfaces as an exception from this call.
            Me.Invoke("UpdateDownloaded", New Object() {SiteName, ReleaseKey})
        End Sub
        
        '''<remarks/>
        Public Function BeginUpdateDownloaded(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateDownloaded", New Object() {SiteName, ReleaseKey}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub EndUpdateDownloaded(ByVal asyncResult As System.IAsyncResult)
            ' There is no value to return, but EndUpdateDownloaded must still be called, because
            ' that is where a failed request raises its exception.
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateDownloadedAsync(ByVal SiteName As String, ByVal ReleaseKey As Long)
            Me.UpdateDownloadedAsync(SiteName, ReleaseKey, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateDownloadedAsync(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal userState As Object)
            ' The callback is created once and routes completions to UpdateDownloadedCompleted.
            If (Me.UpdateDownloadedOperationCompleted Is Nothing) Then
                Me.UpdateDownloadedOperationCompleted = AddressOf Me.OnUpdateDownloadedOperationCompleted
            End If
            Me.InvokeAsync("UpdateDownloaded", New Object() {SiteName, ReleaseKey}, Me.UpdateDownloadedOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateDownloadedOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateDownloadedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This operation has no result, so the plain AsyncCompletedEventArgs is used and
                ' the Results array is not passed on. Handlers can only check Error, Cancelled and
                ' UserState.
                RaiseEvent UpdateDownloadedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ElriNo.Management/WebRelease/UpdateInstaled", RequestNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", ResponseNamespace:="http://tempuri.org/ElriNo.Management/WebRelease", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateInstaled(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal LogText As String)
            ' Sends the site name, release key and free-text LogText in that order, and discards
            ' the empty result.
            Me.Invoke("UpdateInstaled", New Object() {SiteName, ReleaseKey, LogText})
        End Sub
        
        '''<remarks/>
        Public Function BeginUpdateInstaled(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal LogText As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateInstaled", New Object() {SiteName, ReleaseKey, LogText}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub EndUpdateInstaled(ByVal asyncResult As System.IAsyncResult)
            ' As with EndUpdateDownloaded, this is the point where a failed asynchronous call
            ' raises its exception.
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateInstaledAsync(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal LogText As String)
            Me.UpdateInstaledAsync(SiteName, ReleaseKey, LogText, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UpdateInstaledAsync(ByVal SiteName As String, ByVal ReleaseKey As Long, ByVal LogText As String, ByVal userState As Object)
            ' The callback is created once and routes completions to UpdateInstaledCompleted.
            If (Me.UpdateInstaledOperationCompleted Is Nothing) Then
                Me.UpdateInstaledOperationCompleted = AddressOf Me.OnUpdateInstaledOperationCompleted
            End If
            Me.InvokeAsync("UpdateInstaled", New Object() {SiteName, ReleaseKey, LogText}, Me.UpdateInstaledOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateInstaledOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateInstaledCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Like UpdateDownloaded, there is no result, so only Error, Cancelled and
                ' UserState reach the handlers.
                RaiseEvent UpdateInstaledCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which cancels the pending XxxAsync call started with
            ' this same userState. Its completion event then reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the address has the host localhost, in any letter case, and a
        ''' port of 1024 or higher. For example, localhost on port 8080 gives True, while localhost
        ''' on port 80, or any other host name, gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing, and the String.Empty instance, return False before parsing, so an unset
            ' address is never treated as local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The System.Uri constructor throws for relative or badly formed strings, so such an
            ' address makes both the constructor and the Url setter throw.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' System.Uri reports the scheme's default port when none is written, for example 80
            ' for http. An address with no explicit port therefore fails the 1024 test and is not
            ' treated as local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
