' The event-handler delegates of the emmaRemoteService_Service.vb SOAP proxy's asynchronous calls (the generated proxy code that was left out).
Namespace Global.GALTEVIO.myEmma

    ''' <summary>
    ''' A Sub delegate for the addMember completion that takes the sender and an
    ''' addMemberCompletedEventArgs; it returns nothing, so a handler passes results on only through
    ''' side effects.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub addMemberCompletedEventHandler(ByVal sender As Object, ByVal e As addMemberCompletedEventArgs)

    ''' <summary>
    ''' editMember has its own delegate type. A method of matching shape binds to it with AddressOf,
    ''' but an instance of another delegate type here can't be assigned to it without conversion,
    ''' even though the two have the same shape.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub editMemberCompletedEventHandler(ByVal sender As Object, ByVal e As editMemberCompletedEventArgs)

    ''' <summary>
    ''' Being multicast, several handlers can be combined on this type; they run in the order added,
    ''' and one that throws stops the ones after it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteMemberCompletedEventHandler(ByVal sender As Object, ByVal e As deleteMemberCompletedEventArgs)

    ''' <summary>
    ''' e is typed to the matching args class, so a handler reaches what that class exposes without
    ''' a cast; sender is only Object and needs one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getMemberGroupsCompletedEventHandler(ByVal sender As Object, ByVal e As getMemberGroupsCompletedEventArgs)

    ''' <summary>
    ''' getGroups and getGroupMembers are separate types, so a field of one can't hold a delegate of
    ''' the other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getGroupsCompletedEventHandler(ByVal sender As Object, ByVal e As getGroupsCompletedEventArgs)

    ''' <summary>
    ''' Invoking a Nothing instance of this type throws NullReferenceException, which is why
    ''' RaiseEvent checks for Nothing before calling.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getGroupMembersCompletedEventHandler(ByVal sender As Object, ByVal e As getGroupMembersCompletedEventArgs)

    ''' <summary>
    ''' deleteAllMembersInGroup and emptyGroup each take their own args type. One method can handle
    ''' both only if its e parameter is a type both convert to, such as Object under Visual Basic's
    ''' relaxed delegate rules.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteAllMembersInGroupCompletedEventHandler(ByVal sender As Object, ByVal e As deleteAllMembersInGroupCompletedEventArgs)

    ''' <summary>
    ''' The handler runs on whatever thread invokes the delegate; the signature itself says nothing
    ''' about threads.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub groupShiftStatusCompletedEventHandler(ByVal sender As Object, ByVal e As groupShiftStatusCompletedEventArgs)

    ''' <summary>
    ''' Same shape as the others: sender, then getLoginTempHashCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getLoginTempHashCompletedEventHandler(ByVal sender As Object, ByVal e As getLoginTempHashCompletedEventArgs)

    ''' <summary>
    ''' getMailings, getOverview and the report-style delegates below differ only in the args type
    ''' of e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getMailingsCompletedEventHandler(ByVal sender As Object, ByVal e As getMailingsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getOverviewCompletedEventHandler(ByVal sender As Object, ByVal e As getOverviewCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getOptOutsCompletedEventHandler(ByVal sender As Object, ByVal e As getOptOutsCompletedEventArgs)

    ''' <summary>
    ''' A lambda with matching parameters converts to this type as readily as a named method.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getOpensCompletedEventHandler(ByVal sender As Object, ByVal e As getOpensCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getBouncesCompletedEventHandler(ByVal sender As Object, ByVal e As getBouncesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getSentCompletedEventHandler(ByVal sender As Object, ByVal e As getSentCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getClicksCompletedEventHandler(ByVal sender As Object, ByVal e As getClicksCompletedEventArgs)

    ''' <summary>
    ''' getSubscribers gets a distinct delegate, even though its shape matches every other one here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub getSubscribersCompletedEventHandler(ByVal sender As Object, ByVal e As getSubscribersCompletedEventArgs)

    ''' <summary>
    ''' addMemberToGroup and addMembersToGroup are separate types with separate args classes; a
    ''' handler written for one doesn't bind to the other with the strict parameter type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub addMemberToGroupCompletedEventHandler(ByVal sender As Object, ByVal e As addMemberToGroupCompletedEventArgs)

    ''' <summary>
    ''' deleteMemberFromGroup, deleteMemberFromAllGroups, deleteMembersFromGroup and
    ''' deleteMultipleMembers are four distinct delegates, so each needs its own handler binding.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteMemberFromGroupCompletedEventHandler(ByVal sender As Object, ByVal e As deleteMemberFromGroupCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteMemberFromAllGroupsCompletedEventHandler(ByVal sender As Object, ByVal e As deleteMemberFromAllGroupsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub addMembersToGroupCompletedEventHandler(ByVal sender As Object, ByVal e As addMembersToGroupCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteMembersFromGroupCompletedEventHandler(ByVal sender As Object, ByVal e As deleteMembersFromGroupCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteMultipleMembersCompletedEventHandler(ByVal sender As Object, ByVal e As deleteMultipleMembersCompletedEventArgs)

    ''' <summary>
    ''' memberSearch follows the same pattern; only the args type of e changes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub memberSearchCompletedEventHandler(ByVal sender As Object, ByVal e As memberSearchCompletedEventArgs)

    ''' <summary>
    ''' import takes importCompletedEventArgs as e; the delegate is a plain Sub like the rest.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub importCompletedEventHandler(ByVal sender As Object, ByVal e As importCompletedEventArgs)

    ''' <summary>
    ''' addGroup, deleteGroup, emptyGroup and editGroup each get their own delegate and args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub addGroupCompletedEventHandler(ByVal sender As Object, ByVal e As addGroupCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteGroupCompletedEventHandler(ByVal sender As Object, ByVal e As deleteGroupCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub emptyGroupCompletedEventHandler(ByVal sender As Object, ByVal e As emptyGroupCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub editGroupCompletedEventHandler(ByVal sender As Object, ByVal e As editGroupCompletedEventArgs)

    ''' <summary>
    ''' addField and deleteField follow the same single-method shape.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub addFieldCompletedEventHandler(ByVal sender As Object, ByVal e As addFieldCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub deleteFieldCompletedEventHandler(ByVal sender As Object, ByVal e As deleteFieldCompletedEventArgs)

    ''' <summary>
    ''' testAuth is the last delegate here and has the same shape: sender as Object, then its own
    ''' args class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")>  _
    Public Delegate Sub testAuthCompletedEventHandler(ByVal sender As Object, ByVal e As testAuthCompletedEventArgs)

End Namespace
