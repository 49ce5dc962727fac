Namespace Global.GALTEVIO.Framework.EmailMarketing
''' <summary>
''' What an e-mail marketing vendor link offers: the member and delete lists to sync, the vendor's
''' mailing setup, and the member/group/campaign calls. EmailMarketingCore (the myEmma SOAP link)
''' and EmailMarketingBase (the JSON links such as EmmaJSON) implement it; Contact picks one.
''' </summary>
Public Interface IEmailMarketingBase
    Sub initUserList(Optional ByVal lastModified As String = "01/01/1901")
    Sub initDeleteList(Optional ByVal lastModified As String = "01/01/1901")
    ReadOnly Property getUserList() As DataTable
    ReadOnly Property getDeleteList() As DataTable
    ReadOnly Property getMailingInfo() As DataTable
    ReadOnly Property isInitialized() As Boolean
    ReadOnly Property lastSync() As DateTime
    Property startTime() As DateTime
    Sub updateInitialized(ByVal data As Object)
    Sub updateMember(ByVal data As Object)
    Sub deleteMember(ByVal data As Object)
    Sub createGroup(ByVal data As Object)
    Sub addMembersToGroup(ByVal data As Object)
    Sub addFields()
    Sub addMember(ByVal data As Object)
    Sub updateGroups(ByVal data As Object)
    Sub removeMembersFromGroup(ByVal data As Object)
    Function getCampaigns(ByVal data As Object) As ASObject
    Function getMailingSetup() As DataRow
    Sub processCampaigns(ByVal data As Object)
End Interface
End Namespace
