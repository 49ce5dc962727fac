' Calls a remote SOAP service that manages list members, groups, custom fields and mailing
' reports, and returns each of the service's replies as a plain string. Every operation has a
' blocking function that passes its arguments to Invoke in signature order, plus an async pair
' that starts InvokeAsync with a completion delegate built on first use, whose private handler
' raises that operation's Completed event. The constructor reads the endpoint from application
' settings and turns on the current Windows credentials for a high-port localhost endpoint. The
' shadowed Url and UseDefaultCredentials properties share one flag, so that automatic choice is
' undone by a move to a remote endpoint, but never after a caller has set credentials. Option
' Strict Off lets the CType casts on reply values convert at run time.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Modules
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Global.GALTEVIO.myEmma
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="emmaRemoteService_Binding", [Namespace]:="https://rsvc1.e2ma.net/emmaWebServices.wsdl"),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(KeyValue))>  _
    Partial Public Class emmaRemoteService_Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' This is the client proxy for the emmaRemoteService SOAP binding, using RPC-encoded
        ''' messages in the urn:emmaWebService namespace, with KeyValue registered for encoded
        ''' serialization. Each operation comes in three parts. A blocking Function returns the
        ''' service's reply string. Two ...Async overloads start the same request in the background.
        ''' A private handler turns the completion into the matching ...Completed event. These
        ''' fields hold one completion delegate per operation, each created on the first async call
        ''' of that operation.
        ''' </summary>
        Private addMemberOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for editMember. It is created by the userState overload of
        ''' editMemberAsync the first time that overload runs, and points at
        ''' OneditMemberOperationCompleted from then on.
        ''' </summary>
        Private editMemberOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteMember. While it is Nothing, no deleteMember call has yet
        ''' gone through deleteMemberAsync on this proxy.
        ''' </summary>
        Private deleteMemberOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Points at OngetMemberGroupsOperationCompleted once getMemberGroupsAsync has run, and is
        ''' shared by every later getMemberGroups request on this proxy.
        ''' </summary>
        Private getMemberGroupsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getGroups. Only the userState overload of getGroupsAsync writes
        ''' it.
        ''' </summary>
        Private getGroupsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getGroupMembers, bound to OngetGroupMembersOperationCompleted on
        ''' first use.
        ''' </summary>
        Private getGroupMembersOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteAllMembersInGroup, set on first use by that operation's
        ''' async overload.
        ''' </summary>
        Private deleteAllMembersInGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for groupShiftStatus, set on first use by that operation's async
        ''' overload.
        ''' </summary>
        Private groupShiftStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getLoginTempHash. It is built on the first async call and reused
        ''' afterwards.
        ''' </summary>
        Private getLoginTempHashOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getMailings, bound to OngetMailingsOperationCompleted.
        ''' </summary>
        Private getMailingsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getOverview, bound to OngetOverviewOperationCompleted.
        ''' </summary>
        Private getOverviewOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The six report operations that follow each keep their own delegate, so their completions
        ''' raise separate events even though all six send the same argument shape.
        ''' </summary>
        Private getOptOutsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getOpens, bound to OngetOpensOperationCompleted.
        ''' </summary>
        Private getOpensOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getBounces, bound to OngetBouncesOperationCompleted.
        ''' </summary>
        Private getBouncesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getSent, bound to OngetSentOperationCompleted.
        ''' </summary>
        Private getSentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getClicks, bound to OngetClicksOperationCompleted.
        ''' </summary>
        Private getClicksOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for getSubscribers, bound to OngetSubscribersOperationCompleted.
        ''' </summary>
        Private getSubscribersOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for addMemberToGroup, set on first use.
        ''' </summary>
        Private addMemberToGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteMemberFromGroup, set on first use.
        ''' </summary>
        Private deleteMemberFromGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteMemberFromAllGroups, set on first use.
        ''' </summary>
        Private deleteMemberFromAllGroupsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for addMembersToGroup, the batch form of addMemberToGroup.
        ''' </summary>
        Private addMembersToGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteMembersFromGroup, the batch form of deleteMemberFromGroup.
        ''' </summary>
        Private deleteMembersFromGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteMultipleMembers.
        ''' </summary>
        Private deleteMultipleMembersOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for memberSearch.
        ''' </summary>
        Private memberSearchOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for import, whose calls are the ones most likely to stay pending a
        ''' long time.
        ''' </summary>
        Private importOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for addGroup.
        ''' </summary>
        Private addGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteGroup.
        ''' </summary>
        Private deleteGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for emptyGroup.
        ''' </summary>
        Private emptyGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for editGroup.
        ''' </summary>
        Private editGroupOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for addField.
        ''' </summary>
        Private addFieldOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for deleteField.
        ''' </summary>
        Private deleteFieldOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for testAuth.
        ''' </summary>
        Private testAuthOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is True once a caller has assigned UseDefaultCredentials, or when the constructor
        ''' found a non-local endpoint. It is False only while the credentials are still the
        ''' constructor's localhost default, which is the only state in which the Url setter may
        ''' turn them off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor runs first. When the Url setter below runs,
            ' useDefaultCredentialsSetExplicitly still holds its Boolean default of False, so the
            ' setter's drop check depends only on the old base Url and the new value.
            MyBase.New
            ' This assignment goes through the shadowed Url setter. The configured value is parsed
            ' with System.Uri by the local-endpoint check below, so it must be an absolute URI. A
            ' relative or malformed value throws here, while the object is being constructed.
            Me.Url = Global.GALTEVIO.Modules.My.MySettings.Default.WJ_myEmma_emmaRemoteService_Service
            ' Me.Url reads back through the shadowed getter, which returns the base value just
            ' stored. A configured localhost address on port 8080 gives True here. A host on
            ' another machine gives False.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' A localhost endpoint on port 1024 or higher starts with the current Windows
                ' credentials. Any other endpoint keeps the base class default.
                Me.UseDefaultCredentials = true
                ' The assignment just above went through the shadowed setter, which raised the
                ' flag to True. Lowering it afterwards marks the credentials as automatic. If
                ' these two lines were swapped, the flag would stay True and the Url setter could
                ' never turn these credentials off again.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' When the proxy starts on a remote endpoint, the flag is raised at once. A later
                ' move to a localhost endpoint therefore does not switch default credentials on,
                ' because only this constructor does that automatically.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that a change of endpoint can also reset default credentials.
        ''' Shadows is not an override, so code that holds this proxy as SoapHttpClientProtocol or
        ''' WebClientProtocol sets the base property directly and skips that reset.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The getter adds nothing, so reading Url through this class or through a
                ' base-typed reference gives the same value.
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are dropped only when all three conditions hold: the old URL
                ' is a local endpoint, no caller has assigned UseDefaultCredentials, and the new
                ' URL is not local. For example, moving from localhost on port 8080 to a remote
                ' host turns them off. Moving between two localhost ports, or moving after any
                ' explicit UseDefaultCredentials assignment, leaves them as they are.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly so the explicit flag stays False. An
                    ' automatic change here is then never mistaken for a caller's choice, and a
                    ' later move back to localhost does not look like one either.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base Url is replaced only after the check above, because that check has to
                ' read the old value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller chose a value. Setting it
        ''' through a base-typed reference does not update useDefaultCredentialsSetExplicitly.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Reads straight from the base, so the value reflects both caller assignments and
                ' the automatic drop made by the Url setter.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Assigning False here has the same effect on the base as the Url setter's
                ' automatic drop. This path also raises the flag, so the two are not
                ' interchangeable as far as later Url changes are concerned.
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, even one that repeats the current value.
                ' After it, Url changes never touch the credentials again.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event addMemberCompleted As addMemberCompletedEventHandler
        
        '''<remarks/>
        Public Event editMemberCompleted As editMemberCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteMemberCompleted As deleteMemberCompletedEventHandler
        
        '''<remarks/>
        Public Event getMemberGroupsCompleted As getMemberGroupsCompletedEventHandler
        
        '''<remarks/>
        Public Event getGroupsCompleted As getGroupsCompletedEventHandler
        
        '''<remarks/>
        Public Event getGroupMembersCompleted As getGroupMembersCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteAllMembersInGroupCompleted As deleteAllMembersInGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event groupShiftStatusCompleted As groupShiftStatusCompletedEventHandler
        
        '''<remarks/>
        Public Event getLoginTempHashCompleted As getLoginTempHashCompletedEventHandler
        
        '''<remarks/>
        Public Event getMailingsCompleted As getMailingsCompletedEventHandler
        
        '''<remarks/>
        Public Event getOverviewCompleted As getOverviewCompletedEventHandler
        
        '''<remarks/>
        Public Event getOptOutsCompleted As getOptOutsCompletedEventHandler
        
        '''<remarks/>
        Public Event getOpensCompleted As getOpensCompletedEventHandler
        
        '''<remarks/>
        Public Event getBouncesCompleted As getBouncesCompletedEventHandler
        
        '''<remarks/>
        Public Event getSentCompleted As getSentCompletedEventHandler
        
        '''<remarks/>
        Public Event getClicksCompleted As getClicksCompletedEventHandler
        
        '''<remarks/>
        Public Event getSubscribersCompleted As getSubscribersCompletedEventHandler
        
        '''<remarks/>
        Public Event addMemberToGroupCompleted As addMemberToGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteMemberFromGroupCompleted As deleteMemberFromGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteMemberFromAllGroupsCompleted As deleteMemberFromAllGroupsCompletedEventHandler
        
        '''<remarks/>
        Public Event addMembersToGroupCompleted As addMembersToGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteMembersFromGroupCompleted As deleteMembersFromGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteMultipleMembersCompleted As deleteMultipleMembersCompletedEventHandler
        
        '''<remarks/>
        Public Event memberSearchCompleted As memberSearchCompletedEventHandler
        
        '''<remarks/>
        Public Event importCompleted As importCompletedEventHandler
        
        '''<remarks/>
        Public Event addGroupCompleted As addGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteGroupCompleted As deleteGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event emptyGroupCompleted As emptyGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event editGroupCompleted As editGroupCompletedEventHandler
        
        '''<remarks/>
        Public Event addFieldCompleted As addFieldCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteFieldCompleted As deleteFieldCompletedEventHandler
        
        '''<remarks/>
        Public Event testAuthCompleted As testAuthCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function addMember(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal member_info() As KeyValue, ByVal flags() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Invoke matches this array by position against the parameters of the method that
            ' carries the SoapRpcMethod attribute, so the order here must follow the signature
            ' exactly. The name string must equal the WSDL operation name. A SOAP fault is thrown
            ' from here as SoapException, and a transport failure as WebException.
            Dim results() As Object = Me.Invoke("addMember", New Object() {auth_info, member_id, member_info, flags})
            ' The response has a single "return" part, so results holds exactly one item. A
            ' missing or nil return comes back as Nothing rather than an empty string.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addMemberAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal member_info() As KeyValue, ByVal flags() As KeyValue)
            ' With Nothing as userState, the completion event carries no token, so concurrent
            ' addMember calls started this way cannot be told apart or cancelled one by one.
            Me.addMemberAsync(auth_info, member_id, member_info, flags, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addMemberAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal member_info() As KeyValue, ByVal flags() As KeyValue, ByVal userState As Object)
            ' The delegate is built once and then reused by every later addMember call, however
            ' many are in flight. Completions are told apart only by userState.
            If (Me.addMemberOperationCompleted Is Nothing) Then
                ' The delegate is bound to this instance. Completions therefore raise the event on
                ' the proxy that started the call, never on another instance.
                Me.addMemberOperationCompleted = AddressOf Me.OnaddMemberOperationCompleted
            End If
            ' Starts the request and returns at once. The completion is posted through the
            ' delegate to the synchronization context that was current when this ran, for example
            ' the UI thread of a forms application. InvokeAsync rejects a userState that is still
            ' in use by a pending call. This userState is also the token CancelAsync uses to find
            ' the call.
            Me.InvokeAsync("addMember", New Object() {auth_info, member_id, member_info, flags}, Me.addMemberOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each call that finishes, fails or is cancelled. The arg is the
        ''' InvokeCompletedEventArgs that InvokeAsync built.
        ''' </summary>
        Private Sub OnaddMemberOperationCompleted(ByVal arg As Object)
            ' addMemberCompletedEvent is the hidden backing field Visual Basic creates for the
            ' event. When no handler is attached, the result is discarded, including any Error,
            ' and no exception reaches the caller.
            If (Not (Me.addMemberCompletedEvent) Is Nothing) Then
                ' Results is the raw object array from the response, shaped like the one the
                ' blocking addMember indexes at 0. The event-args type receives the whole array
                ' rather than the extracted string.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed through unchanged. When Error
                ' is set, it holds the same exception the blocking addMember would have thrown.
                RaiseEvent addMemberCompleted(Me, New addMemberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function editMember(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal member_info() As KeyValue, ByVal flags() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Takes the same four arguments in the same order as addMember. Every operation in
            ' this class carries the same SOAP action string, so the server tells editMember from
            ' addMember only by the body element named after this method.
            Dim results() As Object = Me.Invoke("editMember", New Object() {auth_info, member_id, member_info, flags})
            ' No length check is made before reading index 0. That read relies on Invoke returning
            ' one slot for the single return part declared on this method.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub editMemberAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal member_info() As KeyValue, ByVal flags() As KeyValue)
            ' A thin forwarder: all delegate and InvokeAsync handling lives in the overload below,
            ' so changes to the async path belong there.
            Me.editMemberAsync(auth_info, member_id, member_info, flags, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub editMemberAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal member_info() As KeyValue, ByVal flags() As KeyValue, ByVal userState As Object)
            ' If two threads pass this test together, each stores a delegate to the same handler.
            ' Whichever one is kept behaves the same.
            If (Me.editMemberOperationCompleted Is Nothing) Then
                ' AddressOf creates a new delegate object each time it runs. Caching it in the
                ' field means that happens once per operation rather than once per call.
                Me.editMemberOperationCompleted = AddressOf Me.OneditMemberOperationCompleted
            End If
            ' The operation name string must match the blocking editMember, because both paths
            ' find the same attributed method through it.
            Me.InvokeAsync("editMember", New Object() {auth_info, member_id, member_info, flags}, Me.editMemberOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This handler is reached only through the delegate passed to InvokeAsync, never called
        ''' directly elsewhere in the class.
        ''' </summary>
        Private Sub OneditMemberOperationCompleted(ByVal arg As Object)
            ' RaiseEvent already skips a missing handler on its own. This outer test only saves
            ' the cast and the event-args allocation when no one is listening.
            If (Not (Me.editMemberCompletedEvent) Is Nothing) Then
                ' The argument InvokeAsync passes to its callback is this args type, so the cast
                ' matches the completion path used here.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler runs on the synchronization context captured when editMemberAsync
                ' started. A handler that blocks here holds up that context, for example a form's
                ' message loop.
                RaiseEvent editMemberCompleted(Me, New editMemberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteMember(ByVal auth_info() As KeyValue, ByVal member_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends only the member id. The reply string is returned as is, and this proxy does
            ' not interpret it.
            Dim results() As Object = Me.Invoke("deleteMember", New Object() {auth_info, member_id})
            ' member_id is declared without an integer DataType, so it travels as a plain string,
            ' and this side places no format limits on it.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteMemberAsync(ByVal auth_info() As KeyValue, ByVal member_id As String)
            ' All deleteMember calls started through this overload report a UserState of Nothing
            ' in deleteMemberCompleted.
            Me.deleteMemberAsync(auth_info, member_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteMemberAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal userState As Object)
            ' The same first-use check guards every operation's delegate field. Each field is
            ' written at most once per proxy, apart from the two-thread case.
            If (Me.deleteMemberOperationCompleted Is Nothing) Then
                Me.deleteMemberOperationCompleted = AddressOf Me.OndeleteMemberOperationCompleted
            End If
            ' Starting a delete this way returns before the server has acted. The outcome is known
            ' only when deleteMemberCompleted fires.
            Me.InvokeAsync("deleteMember", New Object() {auth_info, member_id}, Me.deleteMemberOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteMemberOperationCompleted(ByVal arg As Object)
            ' Handlers attached after the call started but before it finishes still receive the
            ' result, because this field is read only at completion time.
            If (Not (Me.deleteMemberCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' One deleteMemberCompleted event serves every deleteMember call, so a handler
                ' attached for one call also receives the completions of any others in flight.
                RaiseEvent deleteMemberCompleted(Me, New deleteMemberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getMemberGroups(ByVal auth_info() As KeyValue, ByVal member_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' deleteMember sends exactly the same argument array, so only this name string
            ' separates a read from a delete. A call copied from there with the string left
            ' unchanged would compile and run the delete instead.
            Dim results() As Object = Me.Invoke("getMemberGroups", New Object() {auth_info, member_id})
            ' The reply comes back as one string, so any structure it holds has to be parsed by
            ' the caller.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getMemberGroupsAsync(ByVal auth_info() As KeyValue, ByVal member_id As String)
            ' Forwards with Nothing as userState. Callers who need to match this completion to its
            ' request should use the overload below.
            Me.getMemberGroupsAsync(auth_info, member_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getMemberGroupsAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal userState As Object)
            ' The same first-use check as in the other async overloads, applied to the
            ' getMemberGroups field.
            If (Me.getMemberGroupsOperationCompleted Is Nothing) Then
                Me.getMemberGroupsOperationCompleted = AddressOf Me.OngetMemberGroupsOperationCompleted
            End If
            ' The array has two slots, matching the two parameters of the blocking
            ' getMemberGroups.
            Me.InvokeAsync("getMemberGroups", New Object() {auth_info, member_id}, Me.getMemberGroupsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetMemberGroupsOperationCompleted(ByVal arg As Object)
            ' Reading the event's backing field directly is how Visual Basic code tests for
            ' attached handlers, since the Event itself cannot be compared with Nothing.
            If (Not (Me.getMemberGroupsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The sender is Me, so a handler shared by several proxy instances can tell which
                ' proxy finished from its sender argument.
                RaiseEvent getMemberGroupsCompleted(Me, New getMemberGroupsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getGroups(ByVal auth_info() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' auth_info is the only argument, as in testAuth. Differing outcomes between the two
            ' calls point at the operation rather than at the credentials.
            Dim results() As Object = Me.Invoke("getGroups", New Object() {auth_info})
            ' The CType conversion from Object to String runs at run time under Option Strict Off.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getGroupsAsync(ByVal auth_info() As KeyValue)
            ' Forwards with Nothing as userState to the overload that does the work.
            Me.getGroupsAsync(auth_info, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getGroupsAsync(ByVal auth_info() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getGroups field.
            If (Me.getGroupsOperationCompleted Is Nothing) Then
                Me.getGroupsOperationCompleted = AddressOf Me.OngetGroupsOperationCompleted
            End If
            ' A one-element argument array, matching the single parameter of the blocking
            ' getGroups.
            Me.InvokeAsync("getGroups", New Object() {auth_info}, Me.getGroupsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetGroupsOperationCompleted(ByVal arg As Object)
            ' The event is raised for success, failure and cancellation alike, so this test is the
            ' only gate between a completion and the handlers.
            If (Not (Me.getGroupsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' When Cancelled or Error is set the event still fires, so handlers must check
                ' both before relying on Results.
                RaiseEvent getGroupsCompleted(Me, New getGroupsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getGroupMembers(ByVal auth_info() As KeyValue, ByVal group_id As String, <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")> ByVal offset As String, ByVal new_since As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' offset is sent as xsd:integer, so it must hold only a whole number written as
            ' digits, such as "0" or "500". .NET maps xsd:integer to String because the schema
            ' type has no size limit.
            Dim results() As Object = Me.Invoke("getGroupMembers", New Object() {auth_info, group_id, offset, new_since})
            ' Blocks the calling thread until the reply arrives or the proxy's Timeout expires, so
            ' on a UI thread getGroupMembersAsync avoids freezing the interface.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getGroupMembersAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal offset As String, ByVal new_since As String)
            ' Forwards offset and new_since unchanged, with Nothing as userState.
            Me.getGroupMembersAsync(auth_info, group_id, offset, new_since, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getGroupMembersAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal offset As String, ByVal new_since As String, ByVal userState As Object)
            ' The same first-use check applied to the getGroupMembers field.
            If (Me.getGroupMembersOperationCompleted Is Nothing) Then
                ' This binding is made once, however many pages are later requested through this
                ' overload.
                Me.getGroupMembersOperationCompleted = AddressOf Me.OngetGroupMembersOperationCompleted
            End If
            ' The userState rules and the single shared delegate work as in addMemberAsync. offset
            ' and new_since are passed through as given.
            Me.InvokeAsync("getGroupMembers", New Object() {auth_info, group_id, offset, new_since}, Me.getGroupMembersOperationCompleted, userState)
        End Sub
        
        Private Sub OngetGroupMembersOperationCompleted(ByVal arg As Object)
            ' The handler test happens per completion, so attaching or detaching handlers between
            ' page requests affects only the completions that arrive afterwards.
            If (Not (Me.getGroupMembersCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' RaiseEvent calls each attached handler in turn on this thread. An exception from
                ' one handler stops the rest and propagates out of this callback.
                RaiseEvent getGroupMembersCompleted(Me, New getGroupMembersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteAllMembersInGroup(ByVal auth_info() As KeyValue, ByVal group_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends only the group id. The reply string is returned unchanged.
            Dim results() As Object = Me.Invoke("deleteAllMembersInGroup", New Object() {auth_info, group_id})
            ' Sends the same two-element argument shape as emptyGroup and deleteGroup, so only the
            ' operation name tells these three group calls apart.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteAllMembersInGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String)
            ' Forwards with Nothing as userState.
            Me.deleteAllMembersInGroupAsync(auth_info, group_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteAllMembersInGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal userState As Object)
            ' The same first-use check applied to the deleteAllMembersInGroup field.
            If (Me.deleteAllMembersInGroupOperationCompleted Is Nothing) Then
                Me.deleteAllMembersInGroupOperationCompleted = AddressOf Me.OndeleteAllMembersInGroupOperationCompleted
            End If
            ' The async form sends exactly the two arguments the blocking deleteAllMembersInGroup
            ' sends.
            Me.InvokeAsync("deleteAllMembersInGroup", New Object() {auth_info, group_id}, Me.deleteAllMembersInGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteAllMembersInGroupOperationCompleted(ByVal arg As Object)
            ' Only this handler turns a deleteAllMembersInGroup completion into an event. No other
            ' code in the class reads these completion arguments.
            If (Not (Me.deleteAllMembersInGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The four InvokeCompletedEventArgs values are handed on in the order the
                ' event-args constructor takes them.
                RaiseEvent deleteAllMembersInGroupCompleted(Me, New deleteAllMembersInGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function groupShiftStatus(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal status As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' status is sent as plain text and is not checked on this side.
            Dim results() As Object = Me.Invoke("groupShiftStatus", New Object() {auth_info, group_id, status})
            ' group_id comes before status. Both are strings, so a swap compiles and still
            ' serializes.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub groupShiftStatusAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal status As String)
            ' Forwards group_id and status unchanged, with Nothing as userState.
            Me.groupShiftStatusAsync(auth_info, group_id, status, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub groupShiftStatusAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal status As String, ByVal userState As Object)
            ' The same first-use check applied to the groupShiftStatus field.
            If (Me.groupShiftStatusOperationCompleted Is Nothing) Then
                Me.groupShiftStatusOperationCompleted = AddressOf Me.OngroupShiftStatusOperationCompleted
            End If
            ' The array order group_id then status matches the blocking method's parameters.
            Me.InvokeAsync("groupShiftStatus", New Object() {auth_info, group_id, status}, Me.groupShiftStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OngroupShiftStatusOperationCompleted(ByVal arg As Object)
            ' With no handler attached, a groupShiftStatus reply is discarded once it arrives.
            If (Not (Me.groupShiftStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive the raw Results array through the event args, not a string
                ' already extracted.
                RaiseEvent groupShiftStatusCompleted(Me, New groupShiftStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getLoginTempHash(ByVal auth_info() As KeyValue, ByVal user As String, ByVal password As String, <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")> ByVal account_id As String, ByVal flags() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' account_id is sent as xsd:integer and must hold a whole number in digits. user and
            ' password travel in the same SOAP body as auth_info, in the order shown.
            Dim results() As Object = Me.Invoke("getLoginTempHash", New Object() {auth_info, user, password, account_id, flags})
            ' The reply is returned as a string and is not examined here. Any value it carries is
            ' whatever the service put in the return element.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getLoginTempHashAsync(ByVal auth_info() As KeyValue, ByVal user As String, ByVal password As String, ByVal account_id As String, ByVal flags() As KeyValue)
            ' Forwards all five arguments unchanged, with Nothing as userState.
            Me.getLoginTempHashAsync(auth_info, user, password, account_id, flags, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getLoginTempHashAsync(ByVal auth_info() As KeyValue, ByVal user As String, ByVal password As String, ByVal account_id As String, ByVal flags() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getLoginTempHash field.
            If (Me.getLoginTempHashOperationCompleted Is Nothing) Then
                Me.getLoginTempHashOperationCompleted = AddressOf Me.OngetLoginTempHashOperationCompleted
            End If
            ' The argument order must match the blocking getLoginTempHash, because InvokeAsync
            ' maps the array against that method's parameters.
            Me.InvokeAsync("getLoginTempHash", New Object() {auth_info, user, password, account_id, flags}, Me.getLoginTempHashOperationCompleted, userState)
        End Sub
        
        Private Sub OngetLoginTempHashOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time, on the context captured when the call
            ' started.
            If (Not (Me.getLoginTempHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args carry UserState unchanged, so a caller can use it to match this
                ' reply to the request that asked for it.
                RaiseEvent getLoginTempHashCompleted(Me, New getLoginTempHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getMailings(ByVal auth_info() As KeyValue, ByVal since_date As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' since_date is sent as a plain string, not an xsd date, so its format is not checked
            ' here.
            Dim results() As Object = Me.Invoke("getMailings", New Object() {auth_info, since_date})
            ' The returned string is whatever the service sent for this since_date. An empty or
            ' unexpected reply is passed through as it is.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getMailingsAsync(ByVal auth_info() As KeyValue, ByVal since_date As String)
            ' Forwards since_date unchanged, with Nothing as userState.
            Me.getMailingsAsync(auth_info, since_date, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getMailingsAsync(ByVal auth_info() As KeyValue, ByVal since_date As String, ByVal userState As Object)
            ' The same first-use check applied to the getMailings field.
            If (Me.getMailingsOperationCompleted Is Nothing) Then
                Me.getMailingsOperationCompleted = AddressOf Me.OngetMailingsOperationCompleted
            End If
            ' A two-element array, matching the blocking getMailings.
            Me.InvokeAsync("getMailings", New Object() {auth_info, since_date}, Me.getMailingsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetMailingsOperationCompleted(ByVal arg As Object)
            ' Checked at completion, not when the call starts.
            If (Not (Me.getMailingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Each getMailings completion produces exactly one getMailingsCompleted event,
                ' raised once to all attached handlers.
                RaiseEvent getMailingsCompleted(Me, New getMailingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getOverview(ByVal auth_info() As KeyValue, <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")> ByVal mailing_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' mailing_id is sent as xsd:integer, so it must be a whole number in digits, such as
            ' "12345", and not a name or label.
            Dim results() As Object = Me.Invoke("getOverview", New Object() {auth_info, mailing_id})
            ' Like the other blocking calls, this waits up to the proxy's Timeout, and a SOAP
            ' fault arrives as an exception rather than as a reply string.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getOverviewAsync(ByVal auth_info() As KeyValue, ByVal mailing_id As String)
            ' Forwards mailing_id unchanged. The integer typing applies through the blocking
            ' method's attribute, which InvokeAsync also uses.
            Me.getOverviewAsync(auth_info, mailing_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getOverviewAsync(ByVal auth_info() As KeyValue, ByVal mailing_id As String, ByVal userState As Object)
            ' The same first-use check applied to the getOverview field.
            If (Me.getOverviewOperationCompleted Is Nothing) Then
                Me.getOverviewOperationCompleted = AddressOf Me.OngetOverviewOperationCompleted
            End If
            ' mailing_id is passed on as the same string the caller gave.
            Me.InvokeAsync("getOverview", New Object() {auth_info, mailing_id}, Me.getOverviewOperationCompleted, userState)
        End Sub
        
        Private Sub OngetOverviewOperationCompleted(ByVal arg As Object)
            ' A getOverview completion with no handler attached leaves no trace on the proxy.
            If (Not (Me.getOverviewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error in the event args holds the exception the blocking getOverview would have
                ' thrown for the same failure.
                RaiseEvent getOverviewCompleted(Me, New getOverviewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getOptOuts(ByVal auth_info() As KeyValue, ByVal params() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The report calls getOptOuts, getOpens, getBounces, getSent, getClicks and
            ' getSubscribers all send auth_info plus a KeyValue array of parameters. They differ
            ' only in the operation name.
            Dim results() As Object = Me.Invoke("getOptOuts", New Object() {auth_info, params})
            ' What params may contain is not checked here; the KeyValue items are serialized as
            ' given, including an empty array.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getOptOutsAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue)
            ' Forwards with Nothing as userState.
            Me.getOptOutsAsync(auth_info, params, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getOptOutsAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getOptOuts field.
            If (Me.getOptOutsOperationCompleted Is Nothing) Then
                Me.getOptOutsOperationCompleted = AddressOf Me.OngetOptOutsOperationCompleted
            End If
            ' Because all six report calls send the same array shape, the name string here is the
            ' only thing that selects the opt-out report.
            Me.InvokeAsync("getOptOuts", New Object() {auth_info, params}, Me.getOptOutsOperationCompleted, userState)
        End Sub
        
        Private Sub OngetOptOutsOperationCompleted(ByVal arg As Object)
            ' The handler test runs per completion.
            If (Not (Me.getOptOutsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to getOptOutsCompleted handlers, even while other report calls are
                ' pending on the same proxy.
                RaiseEvent getOptOutsCompleted(Me, New getOptOutsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getOpens(ByVal auth_info() As KeyValue, ByVal params() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same shape as getOptOuts. Copying one report call into another without changing this
            ' string would silently request the wrong report.
            Dim results() As Object = Me.Invoke("getOpens", New Object() {auth_info, params})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getOpensAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue)
            ' Forwards with Nothing as userState.
            Me.getOpensAsync(auth_info, params, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getOpensAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getOpens field.
            If (Me.getOpensOperationCompleted Is Nothing) Then
                Me.getOpensOperationCompleted = AddressOf Me.OngetOpensOperationCompleted
            End If
            ' The name string must match the blocking getOpens method.
            Me.InvokeAsync("getOpens", New Object() {auth_info, params}, Me.getOpensOperationCompleted, userState)
        End Sub
        
        Private Sub OngetOpensOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.getOpensCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to getOpensCompleted handlers.
                RaiseEvent getOpensCompleted(Me, New getOpensCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getBounces(ByVal auth_info() As KeyValue, ByVal params() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same shape as the other report calls; only the operation name differs.
            Dim results() As Object = Me.Invoke("getBounces", New Object() {auth_info, params})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getBouncesAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue)
            ' Forwards with Nothing as userState.
            Me.getBouncesAsync(auth_info, params, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getBouncesAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getBounces field.
            If (Me.getBouncesOperationCompleted Is Nothing) Then
                Me.getBouncesOperationCompleted = AddressOf Me.OngetBouncesOperationCompleted
            End If
            ' The name string must match the blocking getBounces method.
            Me.InvokeAsync("getBounces", New Object() {auth_info, params}, Me.getBouncesOperationCompleted, userState)
        End Sub
        
        Private Sub OngetBouncesOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.getBouncesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to getBouncesCompleted handlers.
                RaiseEvent getBouncesCompleted(Me, New getBouncesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getSent(ByVal auth_info() As KeyValue, ByVal params() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same shape as the other report calls; only the operation name differs.
            Dim results() As Object = Me.Invoke("getSent", New Object() {auth_info, params})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getSentAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue)
            ' Forwards with Nothing as userState.
            Me.getSentAsync(auth_info, params, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSentAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getSent field.
            If (Me.getSentOperationCompleted Is Nothing) Then
                Me.getSentOperationCompleted = AddressOf Me.OngetSentOperationCompleted
            End If
            ' The name string must match the blocking getSent method.
            Me.InvokeAsync("getSent", New Object() {auth_info, params}, Me.getSentOperationCompleted, userState)
        End Sub
        
        Private Sub OngetSentOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.getSentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to getSentCompleted handlers.
                RaiseEvent getSentCompleted(Me, New getSentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getClicks(ByVal auth_info() As KeyValue, ByVal params() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same shape as the other report calls; only the operation name differs.
            Dim results() As Object = Me.Invoke("getClicks", New Object() {auth_info, params})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getClicksAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue)
            ' Forwards with Nothing as userState.
            Me.getClicksAsync(auth_info, params, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getClicksAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getClicks field.
            If (Me.getClicksOperationCompleted Is Nothing) Then
                Me.getClicksOperationCompleted = AddressOf Me.OngetClicksOperationCompleted
            End If
            ' The name string must match the blocking getClicks method.
            Me.InvokeAsync("getClicks", New Object() {auth_info, params}, Me.getClicksOperationCompleted, userState)
        End Sub
        
        Private Sub OngetClicksOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.getClicksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to getClicksCompleted handlers.
                RaiseEvent getClicksCompleted(Me, New getClicksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function getSubscribers(ByVal auth_info() As KeyValue, ByVal params() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The last of the six report calls, with the same argument shape as the rest.
            Dim results() As Object = Me.Invoke("getSubscribers", New Object() {auth_info, params})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getSubscribersAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue)
            ' Forwards with Nothing as userState.
            Me.getSubscribersAsync(auth_info, params, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getSubscribersAsync(ByVal auth_info() As KeyValue, ByVal params() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the getSubscribers field.
            If (Me.getSubscribersOperationCompleted Is Nothing) Then
                Me.getSubscribersOperationCompleted = AddressOf Me.OngetSubscribersOperationCompleted
            End If
            ' The name string must match the blocking getSubscribers method.
            Me.InvokeAsync("getSubscribers", New Object() {auth_info, params}, Me.getSubscribersOperationCompleted, userState)
        End Sub
        
        Private Sub OngetSubscribersOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.getSubscribersCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to getSubscribersCompleted handlers.
                RaiseEvent getSubscribersCompleted(Me, New getSubscribersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function addMemberToGroup(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal group_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The second argument is the member and the third the group. Both are strings, so
            ' swapping them still serializes.
            Dim results() As Object = Me.Invoke("addMemberToGroup", New Object() {auth_info, member_id, group_id})
            ' The single-member form. addMembersToGroup takes a member array and a
            ' detailed_results flag, and sends the group after the members just as this call does.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addMemberToGroupAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal group_id As String)
            ' Forwards member_id and group_id in the same order, with Nothing as userState.
            Me.addMemberToGroupAsync(auth_info, member_id, group_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addMemberToGroupAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal group_id As String, ByVal userState As Object)
            ' The same first-use check applied to the addMemberToGroup field.
            If (Me.addMemberToGroupOperationCompleted Is Nothing) Then
                Me.addMemberToGroupOperationCompleted = AddressOf Me.OnaddMemberToGroupOperationCompleted
            End If
            ' The member-then-group order must match the blocking addMemberToGroup.
            Me.InvokeAsync("addMemberToGroup", New Object() {auth_info, member_id, group_id}, Me.addMemberToGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddMemberToGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.addMemberToGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to addMemberToGroupCompleted handlers.
                RaiseEvent addMemberToGroupCompleted(Me, New addMemberToGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteMemberFromGroup(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal group_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same argument order as addMemberToGroup: the member first, then the group.
            Dim results() As Object = Me.Invoke("deleteMemberFromGroup", New Object() {auth_info, member_id, group_id})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteMemberFromGroupAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal group_id As String)
            ' Forwards member_id and group_id in the same order, with Nothing as userState.
            Me.deleteMemberFromGroupAsync(auth_info, member_id, group_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteMemberFromGroupAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal group_id As String, ByVal userState As Object)
            ' The same first-use check applied to the deleteMemberFromGroup field.
            If (Me.deleteMemberFromGroupOperationCompleted Is Nothing) Then
                Me.deleteMemberFromGroupOperationCompleted = AddressOf Me.OndeleteMemberFromGroupOperationCompleted
            End If
            ' Keeps the member-then-group order of the blocking method.
            Me.InvokeAsync("deleteMemberFromGroup", New Object() {auth_info, member_id, group_id}, Me.deleteMemberFromGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteMemberFromGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.deleteMemberFromGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to deleteMemberFromGroupCompleted handlers.
                RaiseEvent deleteMemberFromGroupCompleted(Me, New deleteMemberFromGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteMemberFromAllGroups(ByVal auth_info() As KeyValue, ByVal member_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' No group is named: only the member id is sent. This is the same argument array as
            ' deleteMember and getMemberGroups, so the name string alone chooses among them.
            Dim results() As Object = Me.Invoke("deleteMemberFromAllGroups", New Object() {auth_info, member_id})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteMemberFromAllGroupsAsync(ByVal auth_info() As KeyValue, ByVal member_id As String)
            ' Forwards with Nothing as userState.
            Me.deleteMemberFromAllGroupsAsync(auth_info, member_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteMemberFromAllGroupsAsync(ByVal auth_info() As KeyValue, ByVal member_id As String, ByVal userState As Object)
            ' The same first-use check applied to the deleteMemberFromAllGroups field.
            If (Me.deleteMemberFromAllGroupsOperationCompleted Is Nothing) Then
                Me.deleteMemberFromAllGroupsOperationCompleted = AddressOf Me.OndeleteMemberFromAllGroupsOperationCompleted
            End If
            ' The name string must match the blocking deleteMemberFromAllGroups.
            Me.InvokeAsync("deleteMemberFromAllGroups", New Object() {auth_info, member_id}, Me.deleteMemberFromAllGroupsOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteMemberFromAllGroupsOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.deleteMemberFromAllGroupsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to deleteMemberFromAllGroupsCompleted handlers.
                RaiseEvent deleteMemberFromAllGroupsCompleted(Me, New deleteMemberFromAllGroupsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function addMembersToGroup(ByVal auth_info() As KeyValue, ByVal member_ids() As String, ByVal group_id As String, ByVal detailed_results As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' member_ids goes out as a SOAP-encoded string array. detailed_results is a string on
            ' the wire, not a Boolean, so its value is passed exactly as given.
            Dim results() As Object = Me.Invoke("addMembersToGroup", New Object() {auth_info, member_ids, group_id, detailed_results})
            ' An empty member_ids array is still sent as an encoded array with no items. Nothing
            ' on this side rejects it.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addMembersToGroupAsync(ByVal auth_info() As KeyValue, ByVal member_ids() As String, ByVal group_id As String, ByVal detailed_results As String)
            ' Forwards all four arguments unchanged, with Nothing as userState.
            Me.addMembersToGroupAsync(auth_info, member_ids, group_id, detailed_results, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addMembersToGroupAsync(ByVal auth_info() As KeyValue, ByVal member_ids() As String, ByVal group_id As String, ByVal detailed_results As String, ByVal userState As Object)
            ' The same first-use check applied to the addMembersToGroup field.
            If (Me.addMembersToGroupOperationCompleted Is Nothing) Then
                Me.addMembersToGroupOperationCompleted = AddressOf Me.OnaddMembersToGroupOperationCompleted
            End If
            ' Keeps the array, group, then flag order of the blocking method.
            Me.InvokeAsync("addMembersToGroup", New Object() {auth_info, member_ids, group_id, detailed_results}, Me.addMembersToGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddMembersToGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.addMembersToGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to addMembersToGroupCompleted handlers.
                RaiseEvent addMembersToGroupCompleted(Me, New addMembersToGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteMembersFromGroup(ByVal auth_info() As KeyValue, ByVal member_ids() As String, ByVal group_id As String, ByVal detailed_results As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same argument shape as addMembersToGroup. Only the operation name differs.
            Dim results() As Object = Me.Invoke("deleteMembersFromGroup", New Object() {auth_info, member_ids, group_id, detailed_results})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteMembersFromGroupAsync(ByVal auth_info() As KeyValue, ByVal member_ids() As String, ByVal group_id As String, ByVal detailed_results As String)
            ' Forwards all four arguments unchanged, with Nothing as userState.
            Me.deleteMembersFromGroupAsync(auth_info, member_ids, group_id, detailed_results, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteMembersFromGroupAsync(ByVal auth_info() As KeyValue, ByVal member_ids() As String, ByVal group_id As String, ByVal detailed_results As String, ByVal userState As Object)
            ' The same first-use check applied to the deleteMembersFromGroup field.
            If (Me.deleteMembersFromGroupOperationCompleted Is Nothing) Then
                Me.deleteMembersFromGroupOperationCompleted = AddressOf Me.OndeleteMembersFromGroupOperationCompleted
            End If
            ' Keeps the array, group, then flag order of the blocking method.
            Me.InvokeAsync("deleteMembersFromGroup", New Object() {auth_info, member_ids, group_id, detailed_results}, Me.deleteMembersFromGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteMembersFromGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.deleteMembersFromGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to deleteMembersFromGroupCompleted handlers.
                RaiseEvent deleteMembersFromGroupCompleted(Me, New deleteMembersFromGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteMultipleMembers(ByVal auth_info() As KeyValue, ByVal member_ids() As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' member_ids goes out as one SOAP-encoded string array, so all the deletions travel in
            ' a single request.
            Dim results() As Object = Me.Invoke("deleteMultipleMembers", New Object() {auth_info, member_ids})
            ' The reply string is returned without interpretation. Whether it reports every id or
            ' only a summary is decided by the service.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteMultipleMembersAsync(ByVal auth_info() As KeyValue, ByVal member_ids() As String)
            ' Forwards member_ids unchanged, with Nothing as userState.
            Me.deleteMultipleMembersAsync(auth_info, member_ids, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteMultipleMembersAsync(ByVal auth_info() As KeyValue, ByVal member_ids() As String, ByVal userState As Object)
            ' The same first-use check applied to the deleteMultipleMembers field.
            If (Me.deleteMultipleMembersOperationCompleted Is Nothing) Then
                Me.deleteMultipleMembersOperationCompleted = AddressOf Me.OndeleteMultipleMembersOperationCompleted
            End If
            ' The whole id array goes into the single request this call starts.
            Me.InvokeAsync("deleteMultipleMembers", New Object() {auth_info, member_ids}, Me.deleteMultipleMembersOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteMultipleMembersOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.deleteMultipleMembersCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to deleteMultipleMembersCompleted handlers.
                RaiseEvent deleteMultipleMembersCompleted(Me, New deleteMultipleMembersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function memberSearch(ByVal auth_info() As KeyValue, ByVal member_emails() As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' member_emails goes out as a SOAP-encoded string array in a single request.
            Dim results() As Object = Me.Invoke("memberSearch", New Object() {auth_info, member_emails})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub memberSearchAsync(ByVal auth_info() As KeyValue, ByVal member_emails() As String)
            ' Forwards member_emails unchanged, with Nothing as userState.
            Me.memberSearchAsync(auth_info, member_emails, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub memberSearchAsync(ByVal auth_info() As KeyValue, ByVal member_emails() As String, ByVal userState As Object)
            ' The same first-use check applied to the memberSearch field.
            If (Me.memberSearchOperationCompleted Is Nothing) Then
                Me.memberSearchOperationCompleted = AddressOf Me.OnmemberSearchOperationCompleted
            End If
            ' The address array is sent as one argument, in one request.
            Me.InvokeAsync("memberSearch", New Object() {auth_info, member_emails}, Me.memberSearchOperationCompleted, userState)
        End Sub
        
        Private Sub OnmemberSearchOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.memberSearchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to memberSearchCompleted handlers.
                RaiseEvent memberSearchCompleted(Me, New memberSearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function import(ByVal auth_info() As KeyValue, ByVal import_file As String, ByVal import_groups() As String, ByVal import_flags() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' import_file is sent as one string inside the request body. import_groups is an
            ' encoded string array, and import_flags a KeyValue array, in that order.
            Dim results() As Object = Me.Invoke("import", New Object() {auth_info, import_file, import_groups, import_flags})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub importAsync(ByVal auth_info() As KeyValue, ByVal import_file As String, ByVal import_groups() As String, ByVal import_flags() As KeyValue)
            ' Forwards all four arguments unchanged, with Nothing as userState.
            Me.importAsync(auth_info, import_file, import_groups, import_flags, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub importAsync(ByVal auth_info() As KeyValue, ByVal import_file As String, ByVal import_groups() As String, ByVal import_flags() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the import field.
            If (Me.importOperationCompleted Is Nothing) Then
                Me.importOperationCompleted = AddressOf Me.OnimportOperationCompleted
            End If
            ' The whole import travels in one call. A large import_file can take longer than the
            ' proxy's Timeout allows on the blocking import, while this async form leaves the
            ' caller free in the meantime.
            Me.InvokeAsync("import", New Object() {auth_info, import_file, import_groups, import_flags}, Me.importOperationCompleted, userState)
        End Sub
        
        Private Sub OnimportOperationCompleted(ByVal arg As Object)
            ' A long-running import that finishes after every handler has been removed is dropped
            ' here without notice.
            If (Not (Me.importCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error carries any timeout or transport exception for the import, so handlers
                ' should inspect it before treating the import as done.
                RaiseEvent importCompleted(Me, New importCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function addGroup(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal group_name As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' group_id and group_name are separate arguments, in this order. Swapping them still
            ' serializes, because both are strings.
            Dim results() As Object = Me.Invoke("addGroup", New Object() {auth_info, group_id, group_name})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal group_name As String)
            ' Forwards group_id and group_name unchanged, with Nothing as userState.
            Me.addGroupAsync(auth_info, group_id, group_name, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal group_name As String, ByVal userState As Object)
            ' The same first-use check applied to the addGroup field.
            If (Me.addGroupOperationCompleted Is Nothing) Then
                Me.addGroupOperationCompleted = AddressOf Me.OnaddGroupOperationCompleted
            End If
            ' Keeps the id-then-name order of the blocking addGroup.
            Me.InvokeAsync("addGroup", New Object() {auth_info, group_id, group_name}, Me.addGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.addGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to addGroupCompleted handlers.
                RaiseEvent addGroupCompleted(Me, New addGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteGroup(ByVal auth_info() As KeyValue, ByVal group_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Shares its argument shape with emptyGroup and deleteAllMembersInGroup, so only this
            ' name string makes the call delete the group.
            Dim results() As Object = Me.Invoke("deleteGroup", New Object() {auth_info, group_id})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String)
            ' Forwards group_id unchanged, with Nothing as userState.
            Me.deleteGroupAsync(auth_info, group_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal userState As Object)
            ' The same first-use check applied to the deleteGroup field.
            If (Me.deleteGroupOperationCompleted Is Nothing) Then
                Me.deleteGroupOperationCompleted = AddressOf Me.OndeleteGroupOperationCompleted
            End If
            ' The name string must match the blocking deleteGroup.
            Me.InvokeAsync("deleteGroup", New Object() {auth_info, group_id}, Me.deleteGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.deleteGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to deleteGroupCompleted handlers.
                RaiseEvent deleteGroupCompleted(Me, New deleteGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function emptyGroup(ByVal auth_info() As KeyValue, ByVal group_id As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Same argument shape as deleteGroup. Only the operation name separates emptying a
            ' group from deleting it.
            Dim results() As Object = Me.Invoke("emptyGroup", New Object() {auth_info, group_id})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub emptyGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String)
            ' Forwards group_id unchanged, with Nothing as userState.
            Me.emptyGroupAsync(auth_info, group_id, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub emptyGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal userState As Object)
            ' The same first-use check applied to the emptyGroup field.
            If (Me.emptyGroupOperationCompleted Is Nothing) Then
                Me.emptyGroupOperationCompleted = AddressOf Me.OnemptyGroupOperationCompleted
            End If
            ' The name string must match the blocking emptyGroup.
            Me.InvokeAsync("emptyGroup", New Object() {auth_info, group_id}, Me.emptyGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OnemptyGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.emptyGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to emptyGroupCompleted handlers.
                RaiseEvent emptyGroupCompleted(Me, New emptyGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function editGroup(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal new_group_name As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The second argument is the group being renamed and the third is its new name. Both
            ' are strings, so a swap is not caught here.
            Dim results() As Object = Me.Invoke("editGroup", New Object() {auth_info, group_id, new_group_name})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub editGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal new_group_name As String)
            ' Forwards group_id and new_group_name unchanged, with Nothing as userState.
            Me.editGroupAsync(auth_info, group_id, new_group_name, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub editGroupAsync(ByVal auth_info() As KeyValue, ByVal group_id As String, ByVal new_group_name As String, ByVal userState As Object)
            ' The same first-use check applied to the editGroup field.
            If (Me.editGroupOperationCompleted Is Nothing) Then
                Me.editGroupOperationCompleted = AddressOf Me.OneditGroupOperationCompleted
            End If
            ' Keeps the id-then-new-name order of the blocking editGroup.
            Me.InvokeAsync("editGroup", New Object() {auth_info, group_id, new_group_name}, Me.editGroupOperationCompleted, userState)
        End Sub
        
        Private Sub OneditGroupOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.editGroupCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to editGroupCompleted handlers.
                RaiseEvent editGroupCompleted(Me, New editGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function addField(ByVal auth_info() As KeyValue, ByVal db_field_name As String, ByVal field_info() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' db_field_name identifies the field, and field_info carries its settings as a
            ' KeyValue array.
            Dim results() As Object = Me.Invoke("addField", New Object() {auth_info, db_field_name, field_info})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addFieldAsync(ByVal auth_info() As KeyValue, ByVal db_field_name As String, ByVal field_info() As KeyValue)
            ' Forwards db_field_name and field_info unchanged, with Nothing as userState.
            Me.addFieldAsync(auth_info, db_field_name, field_info, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addFieldAsync(ByVal auth_info() As KeyValue, ByVal db_field_name As String, ByVal field_info() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the addField field.
            If (Me.addFieldOperationCompleted Is Nothing) Then
                Me.addFieldOperationCompleted = AddressOf Me.OnaddFieldOperationCompleted
            End If
            ' Keeps the name-then-settings order of the blocking addField.
            Me.InvokeAsync("addField", New Object() {auth_info, db_field_name, field_info}, Me.addFieldOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddFieldOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.addFieldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to addFieldCompleted handlers.
                RaiseEvent addFieldCompleted(Me, New addFieldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function deleteField(ByVal auth_info() As KeyValue, ByVal db_field_name As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Only the field name is sent, and it must match the db_field_name used in addField.
            Dim results() As Object = Me.Invoke("deleteField", New Object() {auth_info, db_field_name})
            ' The reply string is returned without interpretation.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteFieldAsync(ByVal auth_info() As KeyValue, ByVal db_field_name As String)
            ' Forwards db_field_name unchanged, with Nothing as userState.
            Me.deleteFieldAsync(auth_info, db_field_name, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteFieldAsync(ByVal auth_info() As KeyValue, ByVal db_field_name As String, ByVal userState As Object)
            ' The same first-use check applied to the deleteField field.
            If (Me.deleteFieldOperationCompleted Is Nothing) Then
                Me.deleteFieldOperationCompleted = AddressOf Me.OndeleteFieldOperationCompleted
            End If
            ' The name string must match the blocking deleteField.
            Me.InvokeAsync("deleteField", New Object() {auth_info, db_field_name}, Me.deleteFieldOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteFieldOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.deleteFieldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to deleteFieldCompletedEventArgs handlers of deleteFieldCompleted.
                RaiseEvent deleteFieldCompleted(Me, New deleteFieldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:emmaWebService", RequestNamespace:="urn:emmaWebService", ResponseNamespace:="urn:emmaWebService")>  _
        Public Function testAuth(ByVal auth_info() As KeyValue) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends nothing but auth_info, so any failure here comes from the credentials or the
            ' transport, not from call arguments.
            Dim results() As Object = Me.Invoke("testAuth", New Object() {auth_info})
            ' Whatever text the service sends back is returned unchanged, so deciding whether the
            ' credentials passed is left to the caller.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub testAuthAsync(ByVal auth_info() As KeyValue)
            ' Forwards with Nothing as userState.
            Me.testAuthAsync(auth_info, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub testAuthAsync(ByVal auth_info() As KeyValue, ByVal userState As Object)
            ' The same first-use check applied to the testAuth field, the last of the
            ' per-operation delegates.
            If (Me.testAuthOperationCompleted Is Nothing) Then
                Me.testAuthOperationCompleted = AddressOf Me.OntestAuthOperationCompleted
            End If
            ' A one-element array, like getGroups, so only the name string selects this operation.
            Me.InvokeAsync("testAuth", New Object() {auth_info}, Me.testAuthOperationCompleted, userState)
        End Sub
        
        Private Sub OntestAuthOperationCompleted(ByVal arg As Object)
            ' The handler test runs at completion time.
            If (Not (Me.testAuthCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only to testAuthCompleted handlers. A failed check still raises the
                ' event, with Error set.
                RaiseEvent testAuthCompleted(Me, New testAuthCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call started with this same userState. That call's Completed
            ' event then reports Cancelled as True. This just forwards to the base class.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether the constructor and the Url setter treat an endpoint as a local service
        ''' that should get the current Windows credentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null URL returns False before any parsing, so an unset endpoint is never treated
            ' as local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returning False here makes the Url setter's first test fail whenever the old
                ' endpoint is Nothing, so an assignment from that state never drops credentials.
                Return false
            End If
            ' Throws UriFormatException for a relative or malformed URL instead of returning
            ' False.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Only the host name localhost counts, in any letter case. A loopback IP address or
            ' the machine's own name returns False. A URL without an explicit port gets the scheme
            ' default (80 for http, 443 for https), so it returns False. Localhost on port 8080
            ' returns True, while localhost on port 80 does not.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Both tests must pass. For a localhost address on port 44300, the port is at
                ' least 1024 and the host matches, so the result is True. Localhost on port 1023
                ' fails the port test and returns False.
                Return true
            End If
            ' Every other case ends here, including a remote host on a high port such as 8443, or
            ' a localhost address on the scheme's default port.
            Return false
        End Function
    End Class
    
End Namespace
