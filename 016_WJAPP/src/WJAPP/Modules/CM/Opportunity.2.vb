' Answers client requests for opportunity (lead) data, taking ASObject requests and returning
' ASObject responses: the conversation diary with its attachments, level and stage histories, the
' lead row, a custom-field set, connected opportunity lists, and lookups by ID, by client and
' name, or by outcome key. Each public handler first calls initRequest and, if that fails, returns
' the response as it stands. It then reads its inputs from parms, runs one or more stored
' procedures and puts the results into data. Most handlers first check access to the lead or
' entity and return an access-denied response when that check fails.
Imports System.Web.HttpContext
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.CM
Partial Public Class Opportunity
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "OBJECTS"

    Public Function loadConversation(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If
        ' Held as a Byte, so a conversationMax above 255 cannot be converted. A blank value gives
        ' 0.
        Dim limit As Byte = u.OverrideBlank(parms.Item("conversationMax"), 0)
        Dim unreadCount As Integer = 0
        Dim total As Integer = 0
        Dim searchText As String = u.OverrideBlank(parms.Item("searchText"))
        Dim firstLoad As Boolean = u.OverrideBlank(parms.Item("firstLoad"), False)
        Dim isSearching As Boolean = False
        If searchText.Length > 0 Then
            isSearching = True
        End If
        Dim l As Long = u.OverrideBlank(parms.Item("leadKey"), 0)

        ' unreadCount and total are passed in here and read again further down to build the
        ' response.
        Dim conversation As ArrayList = CommonObjects.ActivityCore.getDiary(companyKey, userKey, "tLead", l, unreadCount, limit, total, searchText, u.OverrideBlank(parms.Item("StartDate")), u.OverrideBlank(parms.Item("EndDate")))
        Dim dtAttach As DataTable = Nothing
        ' Gathers every entry's "Attachments" table into one table and removes the key from each
        ' entry, so the conversation array holds no nested tables. The first entry that has
        ' attachment rows supplies the schema through Clone. If no entry has attachment rows,
        ' dtAttach stays Nothing.
        For Each r In conversation
            If r("Attachments") IsNot Nothing Then
                Dim dtc As DataTable = r("Attachments")
                For Each dr In dtc.Rows
                    If dtAttach Is Nothing Then
                        dtAttach = dtc.Clone
                    End If
                    dtAttach.ImportRow(dr)
                Next
                r.Remove("Attachments")
            End If
        Next
        data.Add("conversation", conversation.ToArray)
        If total > 0 Then
            ' A limit of 0 is compared as 10. With total 12 and limit 0, 12 > 10 gives hasMore
            ' True. With total 12 and limit 20 it gives False.
            If total > If(limit > 0, limit, 10) Then
                data.Add("conversationHasMore", True)
            Else
                data.Add("conversationHasMore", False)
            End If
        Else
            data.Add("conversationHasMore", False)
        End If
        data.Add("unreadCount", unreadCount)
        data.Add("firstLoad", firstLoad)
        data.Add("isSearch", isSearching)
        addTable(dtAttach, "attachments")
        Return setResponse()

    End Function

    Public Function loadLevelHistory(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If

        If Not MyBase.checkAccess("tLead", u.OverrideBlank(parms.Item("leadKey"), 0L), "") Then
            Return setResponseAccessDenied()
        End If

        ' RemoveParameters runs before the parameters are added, so they start from a cleared
        ' list.
        d.RemoveParameters()
        d.AddParameter("LeadKey", u.OverrideBlank(parms.Item("leadKey"), 0))
        d.AddParameter("Table", "tLevelHistory")
        Dim dt = d.ExecuteDataTable("sptLeadGetDetails")
        ' The column is added after the query and filled row by row below.
        dt.Columns.Add("LevelDescription")
        For Each dr As DataRow In dt.Rows
            ' Only levels 1 to 4 get a label. Any other value, including a null level, leaves
            ' LevelDescription unset.
            Select Case u.OverrideNull(dr("Level"))
                Case 1
                    dr("LevelDescription") = "1 - Unaware"
                Case 2
                    dr("LevelDescription") = "2 - Contemplating"
                Case 3
                    dr("LevelDescription") = "3 - Planning"
                Case 4
                    dr("LevelDescription") = "4 - Action"
            End Select
        Next
        data.Add("history", dt)
        Return setResponse()

    End Function

    Public Function loadStageLevelHistory(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If

        ' Package setup for "oppHistory" runs only when the request does not already report
        ' "loaded".
        If Not MyBase.loaded("loaded") Then
            MyBase.packageSetup(data, "", "", "", "oppHistory", "")
        End If

        If Not MyBase.checkAccess("tLead", u.OverrideBlank(parms.Item("leadKey"), 0L), "") Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("LeadKey", u.OverrideBlank(parms.Item("leadKey"), 0))
        ' The lead row is returned as an ASObject under "opp", apart from the history table.
        data.Item("opp") = d.ExecuteASObject("sptLeadGet")

        ' The parameters are not cleared here, so LeadKey from the previous call goes to
        ' sptLeadGetDetails together with Table.
        d.AddParameter("Table", "tLeadStageHistory")
        Dim dt = d.ExecuteDataTable("sptLeadGetDetails")
        data.Add("history", dt)
        Return setResponse()

    End Function

    Public Function loadOpportunityFinancials(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If

        If Not MyBase.checkAccess("tLead", u.OverrideBlank(parms.Item("leadKey"), 0L), "") Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("LeadKey", u.OverrideBlank(parms.Item("leadKey"), 0))
        ' The same sptLeadGet procedure used for "opp" above, here returned as a DataTable.
        Dim dt = d.ExecuteDataTable("sptLeadGet")
        data.Add("opportunity", dt)
        Return setResponse()

    End Function

    Public Function getMultipleOpportunityCustomFields(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return Me.response
        End If
        Dim cf As New GALTEVIO.Framework.CFManager
        Dim objs As New ArrayList
        ' The field set is looked up for the "Lead" type within the current company. loadCF is
        ' given record key 0, not a value taken from the request.
        Dim fsk = cf.getFieldSetKey("Lead", companyKey)

        Dim opportunityASObj As ASObject = New ASObject
        opportunityASObj.Item("CF") = cf.loadCF(fsk, 0, False, userKey)

        data.Add("opportunity", opportunityASObj)
        ' Returns Me.response directly rather than calling setResponse as the other handlers do.
        Return Me.response
    End Function

    Public Function getOpportunities(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If

        Dim entityKey = u.OverrideBlank(parms.Item("EntityKey"), 0L)
        Dim entity = u.OverrideBlank(parms.Item("Entity"), "company")
        ' Any Entity value other than "company" is checked against tUser_Contact. The value also
        ' goes unchanged to the query as @Entity.
        If entity = "company" Then
            If Not MyBase.checkAccess("tCompany", entityKey, "") Then
                Return setResponseAccessDenied()
            End If
        Else
            If Not MyBase.checkAccess("tUser_Contact", entityKey, "") Then
                Return setResponseAccessDenied()
            End If
        End If
        Dim sActions = "addOpp,deleteOpp,editOtherOpp,viewOtherOpp,useOpp,foldersOpp,editOtherCompanies"
        Dim sBaseActions = ""
        Dim sBaseTables = "connectionsOpps"

        ' Package setup with these action names and the "connectionsOpps" table runs only when the
        ' client does not already report "loaded".
        If Not MyBase.loaded("loaded") Then
            MyBase.packageSetup(data, "", sActions, sBaseActions, sBaseTables)
        End If

        ' dt is not declared locally here. The private overload sets it and also returns it. Blank
        ' filters are sent on as empty strings.
        dt = getOpportunities(entityKey, entity, u.OverrideBlank(parms.Item("LeadStageKeys"), ""), u.OverrideBlank(parms.Item("LeadStatusKeys"), ""), u.OverrideBlank(parms.Item("AccountManagerKeys"), ""))
        MyBase.addTable(dt, "opportunities")
        Return setResponse()

    End Function

    Public Function getOpportunityByID(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If

        Dim accountID As Long
        ' The "id" input is read as the lead ID. The lookup is limited to the current company by
        ' @CompanyKey.
        accountID = u.OverrideBlank(parms.Item("id"), 0)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@LeadID", accountID)
        Dim dr As DataRow = d.ExecuteDataRow("sptLeadGetByID")

        Dim o As ASObject = getASObjectFromDataRow(dr, False)
        data.Item("opportunity") = o
        Return setResponse()

    End Function

    Public Function getOpportunityByClientAndName(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If

        Dim oppCompany = u.OverrideBlank(parms.Item("oppCompany"), "")
        Dim oppName = u.OverrideBlank(parms.Item("oppName"), "")
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@OppCompany", oppCompany)
        d.AddParameter("@OppName", oppName)
        ' Looks up the lead by company name and opportunity name within the current company. Blank
        ' inputs are sent as empty strings.
        Dim dr As DataRow = d.ExecuteDataRow("sptLeadGetByClientAndName")

        Dim o As ASObject = getASObjectFromDataRow(dr, False)
        data.Item("opportunity") = o
        Return setResponse()

    End Function

    Public Function getLeadOutcome(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return Me.response
        End If
        Dim leadOutcomeKey = u.OverrideBlank(parms.Item("leadOutcomeKey"), 0L)
        ' A nonzero key is accepted only if it appears in the company's outcome list. Otherwise
        ' the handler returns access denied. A key of 0 skips this check and goes straight to
        ' sptLeadOutcomeGet.
        If leadOutcomeKey <> 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            ' The Select filter is built by joining the Long key as text, for example
            ' "LeadOutcomeKey = 42".
            If d.ExecuteDataTable("sptLeadOutcomeGetList").Select("LeadOutcomeKey = " & leadOutcomeKey.ToString).Length = 0 Then Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("@LeadOutcomeKey", leadOutcomeKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptLeadOutcomeGet")

        Dim o As ASObject = getASObjectFromDataRow(dr, False)
        data.Item("outcome") = o
        Return setResponse()

    End Function

#End Region

#Region "SUBS"

    ''' <summary>
    ''' Sends all filters to sptLeadGetConnections, along with the current company and user. The
    ''' result is stored in the dt member, which getOpportunities above then reads. Optional
    ''' arguments default to the "company" entity and empty filter strings.
    ''' </summary>
    Private Function getOpportunities(ByVal entityKey As Long, Optional ByVal entity As String = "company", Optional ByVal stageKeys As String = "", Optional ByVal statusKeys As String = "", Optional ByVal accountManagerKeys As String = "") As DataTable

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@LeadStageKeys", stageKeys)
        d.AddParameter("@LeadStatusKeys", statusKeys)
        d.AddParameter("@AccountManagerKeys", accountManagerKeys)
        dt = d.ExecuteDataTable("sptLeadGetConnections")

        Return dt

    End Function


#End Region

End Class
End Namespace
