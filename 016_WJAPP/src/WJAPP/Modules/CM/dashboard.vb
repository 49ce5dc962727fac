' Serves dashboard data to a remote client. Each public function passes its ASObject request
' through initRequest and returns the base class response at once if that fails. It then fills
' parameters on the d data helper, runs a stored procedure or SQL text, and adds the result table
' under a fixed name before setResponse builds the reply. Because d keeps its parameters between
' calls, every query clears them first with RemoveParameters. Three of the opportunity loaders
' call the same procedure, sptLeadGetDashDetails, and differ only in the Type string they send.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.CM
Public Class Dashboard
    Inherits GALTEVIO.Framework.RemoteObjectHandler

  Dim jsonSer As New GALTEVIO.Framework.Converters.WJsonSerializer

#Region "Sales Person Dashboard"

  ''' <summary>
  ''' Builds the first sales dashboard load. Access is refused only when the caller lacks both
  ''' useOpp and useActivities, because the two negated checks are joined with And. packageSetup
  ''' runs only when the request has no loaded flag. The company's sales people are always added as
  ''' salesPeopleData.
  ''' </summary>
  Public Function loadSalesDashboard(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

    If Not initRequest(request) Then Return response

    If Not hasRight("useOpp") And Not hasRight("useActivities") Then Return setResponseAccessDenied()

    If Not loaded("loaded") Then packageSetup(data, "", "adminUserSettings,addOpp,useOpp,addContacts,useContacts,addCompanies,useCompanies,useActivities,useLeads,addLeads", "UseWWP", "salesDashboard", "")

    d.RemoveParameters()
    d.AddParameter("CompanyKey", companyKey)
    addTable(d.ExecuteDataTable("sptSalesPersonGet"), "salesPeopleData")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Uses the same access rule as loadSalesDashboard, but returns only the package setup for the
  ''' drilldown view and runs no query of its own.
  ''' </summary>
  Public Function loadSalesDashboardDetails(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

    If Not initRequest(request) Then Return response

    If Not hasRight("useOpp") And Not hasRight("useActivities") Then Return setResponseAccessDenied()

    If Not loaded("loaded") Then packageSetup(data, "", "adminUserSettings", "", "salesDashboardDrilldown", "")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Returns one detailed drilldown set from sptLeadGetDashDetails, with Detailed set to 1 and Type
  ''' and Key taken from the request unchanged. Two user keys are sent: UserKey is the signed-in
  ''' user, and CurrentUserKey is the request's UserKey passed through OverrideBlank with userKey as
  ''' its second argument. No right check is made beyond initRequest.
  ''' </summary>
  Public Function loadDetail(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim CurrentUserKey As Int64 = OverrideBlank(parms("UserKey"), userKey)

    d.RemoveParameters()
    d.AddParameter("Type", parms("type"))
    d.AddParameter("Key", parms("key"))
    d.AddParameter("UserKey", userKey)
    d.AddParameter("CompanyKey", companyKey)
    d.AddParameter("Detailed", 1)
    d.AddParameter("CurrentUserKey", CurrentUserKey)

    addTable(d.ExecuteDataTable("sptLeadGetDashDetails"), "details")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Lists favorite users for the viewed user, who is passed as AccountManagerKey. The result goes
  ''' through dt before being added as favoriteUsers.
  ''' </summary>
  Public Function loadFavoriteUsers(ByVal request As ASObject) As ASObject ' Load favorite User

    If Not initRequest(request) Then Return response

    Dim CurrentUserKey As Int64 = OverrideBlank(parms("UserKey"), userKey)

    d.RemoveParameters()
    d.AddParameter("CompanyKey", companyKey)
    d.AddParameter("AccountManagerKey", CurrentUserKey)
    dt = d.ExecuteDataTable("sptUserGetFavoriteContactWithTwitterIDs")

    addTable(dt, "favoriteUsers")
    Return setResponse()

  End Function

#End Region

#Region "Opportunity Dashboard"

  ''' <summary>
  ''' Sends a summary request (Detailed = 0) for neglected opportunities with Key fixed at 0. The
  ''' next two loaders are identical except for Type. All three write to the same table name,
  ''' details, so a client calling more than one must keep the replies apart.
  ''' </summary>
  Public Function loadNeglectedOpportunities(ByVal request As ASObject) As ASObject

    If Not initRequest(request, True) Then Return response

    Dim CurrentUserKey As Int64 = OverrideBlank(parms("UserKey"), userKey)

    d.RemoveParameters()
    d.AddParameter("Type", "byNeglected")
    d.AddParameter("Key", 0)
    d.AddParameter("UserKey", userKey)
    d.AddParameter("CompanyKey", companyKey)
    d.AddParameter("Detailed", 0)
    d.AddParameter("CurrentUserKey", CurrentUserKey)

    addTable(d.ExecuteDataTable("sptLeadGetDashDetails"), "details")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Makes the same call as loadNeglectedOpportunities, with Type set to byStage.
  ''' </summary>
  Public Function loadOpportunitiesByStage(ByVal request As ASObject) As ASObject

    If Not initRequest(request, True) Then Return response

    Dim CurrentUserKey As Int64 = OverrideBlank(parms("UserKey"), userKey)

    d.RemoveParameters()
    d.AddParameter("Type", "byStage")
    d.AddParameter("Key", 0)
    d.AddParameter("UserKey", userKey)
    d.AddParameter("CompanyKey", companyKey)
    d.AddParameter("Detailed", 0)
    d.AddParameter("CurrentUserKey", CurrentUserKey)

    addTable(d.ExecuteDataTable("sptLeadGetDashDetails"), "details")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Sends Type byLevel and is otherwise identical to the other summary loaders.
  ''' </summary>
  Public Function loadOpportunitiesByWWP(ByVal request As ASObject) As ASObject

    If Not initRequest(request, True) Then Return response

    Dim CurrentUserKey As Int64 = OverrideBlank(parms("UserKey"), userKey)

    d.RemoveParameters()
    d.AddParameter("Type", "byLevel")
    d.AddParameter("Key", 0)
    d.AddParameter("UserKey", userKey)
    d.AddParameter("CompanyKey", companyKey)
    d.AddParameter("Detailed", 0)
    d.AddParameter("CurrentUserKey", CurrentUserKey)

    addTable(d.ExecuteDataTable("sptLeadGetDashDetails"), "details")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Loads target figures for the viewed user, passed as AccountManagerKey, at the CurrentDate the
  ''' client supplies.
  ''' </summary>
  Public Function loadOpportunitiesDashTarget(ByVal request As ASObject) As ASObject

    If Not initRequest(request, True) Then Return response

    Dim CurrentUserKey As Int64 = OverrideBlank(parms("UserKey"), userKey)

    d.RemoveParameters()
    d.AddParameter("AccountManagerKey", CurrentUserKey)
    d.AddParameter("CurrentDate", parms("CurrentDate"), 0, 0)
    d.AddParameter("CompanyKey", companyKey)

    dt = d.ExecuteDataTable("sptLeadGetDashboardTarget")
    addTable(dt, "dashTarget")

    Return setResponse()

  End Function

  Public Function loadOpportunitiesDashFavorites(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    If Not hasRight("useOpp") Then Return setResponseAccessDenied()

    Dim CurrentUserKey As Int64 = OverrideBlank(parms("UserKey"), userKey)
    Dim strSQL As String = String.Empty
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)

    ' A positive CurrentUserKey limits results to that user's favorites. A value of 0 or below
    ' takes the Else branch, which returns favorites of every company user whose SalesPerson flag
    ' is 1; ISNULL counts a null flag as 0.
    If CurrentUserKey > 0 Then
      d.AddParameter("@UserKey", CurrentUserKey)
      strSQL = "Select l.LeadKey, l.Subject, l.VALLELOR, c.CompanyName "
      strSQL += vbCrLf & " From tLead l (nolock) "
      ' The outer join keeps leads that have no matching company, and their CompanyName comes back
      ' null. A company matches only if its OwnerCompanyKey is the caller's company.
      strSQL += vbCrLf & " left outer join tCompany c (nolock) on l.ContactCompanyKey = c.CompanyKey and c.OwnerCompanyKey = @CompanyKey"
      strSQL += vbCrLf & " inner join tAppFavorite af (nolock) on l.LeadKey = af.ActionKey and af.ActionID = 'cm.opportunities' and af.UserKey = @UserKey and af.CompanyKey = @CompanyKey"
      strSQL += vbCrLf & " Where l.CompanyKey = @CompanyKey"
      strSQL += vbCrLf & " Order By l.VALLELOR DESC"
    Else
      strSQL = "Select l.LeadKey, l.Subject, l.VALLELOR, c.CompanyName "
      strSQL += vbCrLf & " From tLead l (nolock) "
      strSQL += vbCrLf & " left outer join tCompany c (nolock) on l.ContactCompanyKey = c.CompanyKey and c.OwnerCompanyKey = @CompanyKey"
      strSQL += vbCrLf & " inner join tAppFavorite af (nolock) on l.LeadKey = af.ActionKey and af.ActionID = 'cm.opportunities' and af.CompanyKey = @CompanyKey"
      ' The join produces one row per favorite, so a lead favored by two sales people is returned
      ' twice.
      strSQL += vbCrLf & "    and af.UserKey in ( select UserKey from tUser (nolock) where CompanyKey = @CompanyKey and ISNULL(SalesPerson, 0) = 1) "
      strSQL += vbCrLf & " Where l.CompanyKey = @CompanyKey"
      strSQL += vbCrLf & " Order By l.VALLELOR DESC"
    End If

    ' The text runs with the parameters added above. @UserKey is added only in the first branch,
    ' which is the only text that references it.
    dt = d.ExecuteDataTable(CommandType.Text, strSQL)

    addTable(dt, "opportunities")

    Return setResponse()

  End Function


#End Region

End Class
End Namespace
