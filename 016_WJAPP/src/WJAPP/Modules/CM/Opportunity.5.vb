' Deletes opportunity rows (tLead) and manages the people attached to an opportunity (tLeadUser),
' answering remote requests from the client. Public handlers call initRequest first and check
' access to the lead before changing anything, then run their commands through the shared data
' helper d, whose parameter list is cleared with RemoveParameters before each new command because
' the helper is reused. An opportunity delete first removes its linked project and campaign
' through their Dashboard classes and stops at the first one that reports an error, then removes
' activities, the lead row and attachments, and logs an event. Stakeholder handlers write through
' sptLeadUserUpdateApp or sptLeadUserDelete, and most finish by returning the lead's refreshed
' stakeholder table. Key lists sent by the caller are cut down to whole numbers before they are
' joined into SQL text.
Imports nsoftware.InEBank
Imports WJAPP.Modules.FS
Imports WJAPP.Modules.SY
Imports System.Web
Imports GALTEVIO.Framework.Configuration
Imports WJAPP.Modules.UB

Namespace WJAPP.Modules.CM
Partial Public Class Opportunity
  Inherits GALTEVIO.Framework.RemoteObjectHandler
  Implements GALTEVIO.Framework.IValidation 'reference class for communication between the ActionScript and VB.net code.

#Region "Delete"

    ''' <summary>
    ''' Access to the lead is checked before the delete right, so a user without access gets access
    ''' denied rather than error -1001. A missing LeadKey becomes 0. The Boolean result of
    ''' deleteOpportunityByKey is ignored, so the client learns of a failure only through errors
    ''' that method appends.
    ''' </summary>
    Public Function delete(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        If Not Me.checkAccess("tLead", u.OverrideNull(parms("LeadKey"), 0)) Then Return setResponseAccessDenied()
        If hasRight("deleteOpp") Then
            deleteOpportunityByKey(u.OverrideNull(parms("LeadKey"), 0))
        Else
            appendError(-1001, "row")
        End If
        setEndTime()
        Return response
    End Function
    ''' <summary>
    ''' Grab any opportunities linked to a company and delete them
    ''' </summary>
    ''' <param name="LinkedCompanyKey">To delete an actual opportunity, pass in the key of the linked company</param>
    ''' <remarks></remarks>
    Public Sub deleteAllForACompany(ByVal LinkedCompanyKey As Long)

        ' Without the delete right, the company's opportunities are kept but detached by setting
        ' ContactCompanyKey to NULL. With the right, each lead is still passed through
        ' deleteOpportunityByKey's ownership check. A lead that fails that check is neither
        ' deleted nor detached.
        If hasRight("deleteOpp") Then
            Dim row As DataRow
            Dim temp As DataTable
            d.RemoveParameters()
            temp = d.ExecuteDataTable(CommandType.Text, "Select LeadKey from tLead (nolock) Where ContactCompanyKey = " & LinkedCompanyKey)
            If d.Populated Then
                For Each row In temp.Rows
                    deleteOpportunityByKey(row("LeadKey"))
                Next
            End If
        Else 'you can't delete someone else's projects and this user has no 'delete project' right
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "Update tLead Set ContactCompanyKey = NULL Where ContactCompanyKey = " & LinkedCompanyKey, True)
        End If

    End Sub
    ''' <summary>
    ''' Returns False with no error when the delete right is missing. If sptLeadGet finds no row,
    ''' nothing is deleted and the method still returns True.
    ''' </summary>
    Public Function deleteOpportunityByKey(ByVal leadKey As Long) As Boolean
        If Not Me.hasRight("deleteOpp") Then Return False

        Dim chkAccess As Boolean
        Dim msg = ""
        Dim projectKey As Long
        Dim campaignKey As Long
        d.RemoveParameters()
        d.AddParameter("@LeadKey", leadKey)
        ' This row is read once and reused later for the ownership test and the text of the event
        ' log, after the lead itself has been deleted.
        Dim leadRow As DataRow = d.ExecuteDataRow("sptLeadGet")
        If d.Populated Then
            projectKey = u.OverrideNull(leadRow.Item("ProjectKey"), 0)
            campaignKey = u.OverrideNull(leadRow.Item("CampaignKey"), 0)
        End If
        Dim ses As New GALTEVIO.Framework.DBSession
        ses.Load("user", Me.userKey)
        If d.Populated Then
            ' Users with editOtherOpp may delete any opportunity. Other users may delete only
            ' leads whose AccountManagerKey equals their userKey. A null manager is read as 0.
            If hasRight("editOtherOpp") Then
                chkAccess = True
            Else
                If u.OverrideNull(leadRow.Item("AccountManagerKey"), 0) = userKey Then
                    chkAccess = True
                Else
                    chkAccess = False
                End If
            End If
            If chkAccess Then
                'verify project can be deleted
                If projectKey > 0 Then
                    d.RemoveParameters()
                    msg = "select 1 from tProject (NOLOCK) where ProjectKey = " & projectKey
                    Dim exists As DataRow = d.ExecuteDataRow(CommandType.Text, msg)
                    If d.Populated Then
                        Dim dashboardProject As New Modules.Projects.Dashboard
                        Dim requestProject As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                        Dim responseProject As New com.TheSilentGroup.Fluorine.ASObject
                        requestProject.addParam("projectKey", projectKey)
                        responseProject = dashboardProject.delete(requestProject)
                        Dim projMsg = getResponseErrorMessage(responseProject)
                        If projMsg.Length > 0 Then
                            appendError(projMsg, "row")
                            Return False
                        End If
                    End If
                End If
                ' The campaign is handled like the project, except that its own error message is
                ' replaced by a fixed one. The project delete has already run by this point, so a
                ' campaign failure returns False after the project is gone.
                If campaignKey > 0 Then
                    d.RemoveParameters()
                    msg = "select 1 from tCampaign (NOLOCK) where CampaignKey = " & campaignKey
                    Dim exists As DataRow = d.ExecuteDataRow(CommandType.Text, msg)
                    If d.Populated Then
                        Dim campaignDB As New Modules.Campaigns.Dashboard
                        Dim campaignRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                        Dim campaignResponse As New com.TheSilentGroup.Fluorine.ASObject
                        Dim campaignName As String = f.GetCampaignName(campaignKey)
                        campaignRequest.addParam("campaignKey", campaignKey)
                        campaignResponse = campaignDB.delete(campaignRequest)
                        Dim campaignMsg = getResponseErrorMessage(campaignResponse)
                        If campaignMsg.Length > 0 Then
                            appendError("Any linked campaign projects must be deleted for this opportunity to be deleted.", "row")
                            Return False 'should just return the error..only way to cancel this and capture the error
                        End If
                    End If
                End If
                ' Dependent data is removed in order: activities, then the lead row through
                ' sptLeadDelete, then attachments, and finally the log entry. The log's Subject
                ' and CompanyName come from leadRow, which was read before the delete.
                Dim act As New Activity
                act.userKey = Me.userKey
                act.companyKey = Me.companyKey
                act.deleteAllForAnEntity("tLead", leadKey)
                d.RemoveParameters()
                d.AddParameter("@LeadKey", leadKey)
                d.AddParameter("@UserKey", Me.userKey)
                d.ExecNonQuery("sptLeadDelete")

                f.DeleteAttachments("tLead", leadKey, companyKey, userKey)
                f.LogEvent(userKey, "Opportunity", leadKey, "Deleted", 0, "Opportunity Subject: " & u.OverrideBlank(leadRow.Item("Subject")) & " was deleted", u.OverrideBlank(leadRow.Item("CompanyName")))
            Else
                ' Reached when the user has neither editOtherOpp nor account-manager ownership of
                ' the lead.
                appendError(-1002, "row")
                Return False
            End If
        End If
        Return True
    End Function
#End Region
#Region "stakeholders - used by special form builder"
    ''' <summary>
    ''' optionKey picks the set of active users. Option 1 returns users of CurrentCompanyKey, option
    ''' 2 returns users of the caller's own company, and option 3 returns users whose
    ''' OwnerCompanyKey is the caller's company. Only option 1 checks access, and only when the
    ''' requested company differs from the caller's.
    ''' </summary>
    Public Function searchPeople(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        'mirro partner user search
        Dim currentCompanyKey As Long = u.OverrideBlank(parms("CurrentCompanyKey"))
        ' Invalid entries are dropped. For example, "12, x,7" becomes "12,7". If no key survives,
        ' options 1 and 3 fall back to users with no folder only (CMFolderKey is null).
        Dim contactFolderKeys As String = sanitizeKeyList(u.OverrideBlank(parms("ContactFolderKeys"), ""))
        Dim optionKey As Long = u.OverrideBlank(parms("optionKey"))
        If optionKey = 1 AndAlso currentCompanyKey <> companyKey AndAlso Not Me.checkAccess("tCompany", currentCompanyKey) Then Return setResponseAccessDenied()
        Dim searchText As String = u.OverrideBlank(parms("SearchText"), "")
        Dim currentPeople As String = sanitizeKeyList(u.OverrideBlank(parms("CurrentPeople"), ""))
        Dim sql As String = ""
        Select Case optionKey
            Case 1  'admin users
                sql = "Select UserKey, UserName, u.Email, u.UserRole as Role, u.CompanyName"
                sql = sql & " from vUserName u (nolock) "
                sql = sql & " Where u.Active = 1 AND u.CompanyKey = " & currentCompanyKey
                If contactFolderKeys.Length > 0 Then
                    sql = sql & " AND (CMFolderKey is null OR CMFolderKey in (" & contactFolderKeys & "))"
                Else
                    sql = sql & " AND CMFolderKey is null"
                End If
            Case 2  'my staff users
                sql = "Select UserKey, u.UserName, u.Email, u.UserRole as Role, u.CompanyName"
                sql = sql & " from vUserName u (nolock) "
                sql = sql & " Where u.Active = 1 AND u.CompanyKey = " & companyKey
            Case 3  'Other Partner Users
                sql = "Select UserKey, UserName, u.Email, u.UserRole as Role, u.CompanyName"
                sql = sql & " from vUserName u (nolock) "
                sql = sql & " Where u.Active = 1 AND u.OwnerCompanyKey = " & companyKey
                If contactFolderKeys.Length > 0 Then
                    sql = sql & " AND (CMFolderKey is null OR CMFolderKey in (" & contactFolderKeys & "))"
                Else
                    sql = sql & " AND CMFolderKey is null"
                End If
        End Select
        'handle search text
        If searchText.Length > 0 Then sql = sql & " AND UPPER(UserName) like '%" & u.DBSafe(searchText.ToUpper) & "%' "
        'handle existing people already added
        If currentPeople.Length > 0 Then sql = sql & " AND UserKey not in (" & currentPeople & ")"
        ' The search-text and exclusion filters are appended after the Select Case, so they apply
        ' to every option. The search compares UserName in upper case against the upper-cased
        ' search text after DBSafe.
        sql &= " Order By UserName"
        d.RemoveParameters()
        Dim temp As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
        addTable(temp)
        Return response
    End Function
    ''' <summary>
    ''' Splits the text on commas and keeps only the parts that parse as Long. Each kept part is
    ''' rewritten through ToString, so " 0012" becomes "12" and "-5" is kept. Duplicates are kept.
    ''' Nothing, or a list with no valid parts, returns "".
    ''' </summary>
    Private Function sanitizeKeyList(ByVal keys As String) As String
        If keys Is Nothing Then Return ""
        Dim safeKeys As New List(Of String)
        For Each part As String In keys.Split(","c)
            Dim value As Long
            If Long.TryParse(part.Trim, value) Then safeKeys.Add(value.ToString)
        Next
        Return String.Join(",", safeKeys)
    End Function
    ''' <summary>
    ''' updateStakeholder is passed twice and deleteStakeholder once, keyed on LeadUserKey, and the
    ''' keyMap that update returns goes back to the client. Passing the top-level leadKey check does
    ''' not cover the lines, so each callback checks the lead of its own line.
    ''' </summary>
    Public Function updateStakeholders(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        Dim leadKey As Long = parms.Item("leadKey")
        If Not Me.checkAccess("tLead", leadKey) Then Return setResponseAccessDenied()
        Dim R As New GALTEVIO.Framework.DataManager(parms.Item("lines"))
        response.Item("keyMap") = R.update("lines", "LeadUserKey", AddressOf updateStakeholder, AddressOf updateStakeholder, AddressOf deleteStakeholder, True)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns 0 without writing when the line's lead is not accessible. For an existing row, the
    ''' lead it currently belongs to must also pass, unless it is the same lead or cannot be found.
    ''' For example, moving row 40 from lead 7 to lead 9 needs access to both 7 and 9. Otherwise the
    ''' procedure's ReturnValue is returned.
    ''' </summary>
    Private Function updateStakeholder(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long
        Dim leadUserKey As Long = u.OverrideBlank(item.Item("LeadUserKey"), 0)
        Dim itemLeadKey As Long = u.OverrideBlank(item.Item("LeadKey"), 0)
        If Not Me.checkAccess("tLead", itemLeadKey) Then Return 0
        If leadUserKey > 0 Then
            Dim existingLeadKey As Long = getStakeholderLeadKey(leadUserKey)
            If existingLeadKey <> 0 AndAlso existingLeadKey <> itemLeadKey AndAlso Not Me.checkAccess("tLead", existingLeadKey) Then Return 0
        End If
        d.RemoveParameters()
        d.AddParameter("@LeadUserKey", leadUserKey)
        d.AddParameter("@LeadKey", itemLeadKey)
        d.AddParameter("@UserKey", u.OverrideBlank(item.Item("UserKey"), 0))
        d.AddParameter("@Role", u.DBValue(item.Item("UserRole")))
        d.ExecNonQuery("sptLeadUserUpdateApp")
        Return d.ReturnValue
    End Function
    ''' <summary>
    ''' Unknown rows (lead 0) and rows on leads the user cannot access are skipped without any
    ''' error.
    ''' </summary>
    Private Sub deleteStakeholder(ByVal item As com.TheSilentGroup.Fluorine.ASObject)
        Dim key As Long = u.OverrideBlank(item.Item("LeadUserKey"), 0)
        Dim leadKey As Long = getStakeholderLeadKey(key)
        If leadKey = 0 Then Return
        If Not Me.checkAccess("tLead", leadKey) Then Return
        d.RemoveParameters()
        d.AddParameter("@LeadUserKey", key)
        d.ExecNonQuery("sptLeadUserDelete")
    End Sub
    ''' <summary>
    ''' This lookup clears d's parameters, so callers add their own parameters only after calling
    ''' it, as updateStakeholder and deleteStakeholder both do. A missing row or a null LeadKey
    ''' gives 0.
    ''' </summary>
    Private Function getStakeholderLeadKey(ByVal leadUserKey As Long) As Long
        d.RemoveParameters()
        d.AddParameter("@LeadUserKey", leadUserKey)
        Return u.OverrideBlank(d.ExecScalar(CommandType.Text, "Select LeadKey from tLeadUser (nolock) Where LeadUserKey = @LeadUserKey"), 0)
    End Function
    ''' <summary>
    ''' Each entry with a positive UserKey is inserted as a new row (LeadUserKey 0) with an empty
    ''' role. Entries with a missing or non-positive key are skipped, and a user listed twice is
    ''' sent to the procedure twice.
    ''' </summary>
    Public Function addStakeholders(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        Dim leadKey As Long = u.OverrideBlank(parms.Item("leadKey"), 0)
        If Not Me.checkAccess("tLead", leadKey) Then Return setResponseAccessDenied()

        Dim users As Array = parms.Item("users")
        If Not users Is Nothing Then
            For Each R In users
                Dim partnerUserKey As Long = u.OverrideBlank(R("UserKey"), 0)
                If partnerUserKey > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@LeadUserKey", 0)
                    d.AddParameter("@LeadKey", leadKey)
                    d.AddParameter("@UserKey", partnerUserKey)
                    d.AddParameter("@Role", u.DBValue(""))
                    d.ExecNonQuery("sptLeadUserUpdateApp")
                End If
            Next
        End If
        Return getStakeholders(leadKey)
    End Function
    ''' <summary>
    ''' Repeats the getStakeholderLeadKey lookup inline. An unknown key returns a plain response
    ''' without the stakeholder table. Access is checked against the lead that owns the row, not
    ''' against a key from the caller.
    ''' </summary>
    Public Function removeStakeholder(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        Dim key As Long = u.OverrideBlank(parms.Item("leadUserKey"), 0)
        d.RemoveParameters()
        d.AddParameter("@LeadUserKey", key)
        Dim leadKey As Long = u.OverrideBlank(d.ExecScalar(CommandType.Text, "Select LeadKey from tLeadUser (nolock) Where LeadUserKey = @LeadUserKey"), 0)
        If leadKey = 0 Then Return setResponse()
        If Not Me.checkAccess("tLead", leadKey) Then Return setResponseAccessDenied()
        d.RemoveParameters()
        d.AddParameter("@LeadUserKey", key)
        d.ExecNonQuery("sptLeadUserDelete")
        Return getStakeholders(leadKey)
    End Function
    ''' <summary>
    ''' Adds the lead's rows from sptLeadUserGet to the response under the name "stakeholders".
    ''' </summary>
    Private Sub addStakeholderTable(ByVal leadKey As Long)
        d.RemoveParameters()
        d.AddParameter("@LeadKey", leadKey)
        addTable(d.ExecuteDataTable("sptLeadUserGet"), "stakeholders")
    End Sub
    ''' <summary>
    ''' Shared ending for handlers that must return the refreshed stakeholder list after a change.
    ''' </summary>
    Private Function getStakeholders(ByVal leadKey As Long) As com.TheSilentGroup.Fluorine.ASObject
        addStakeholderTable(leadKey)
        Return setResponse()
    End Function
#End Region
End Class
End Namespace
