' Lookup handlers that each answer a remote request with rows for a picker or validation:
' campaigns, campaign segments, retainers, billing groups and currencies. Every function follows
' the same sequence: initRequest must succeed first, then the shared sql field is built as one
' query string, then execQuery runs it and setResponse turns the result into the returned object.
' The validateInput flag selects between an exact upper-case match on the search value and a
' contains-style LIKE match. Most queries are scoped to the current companyKey and, depending on
' GL company settings, to the GL companies the current user may access.
Imports System.Web.Services
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.UserInterface


Namespace CommonFunctions
  Partial Public Class Lookup
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Returns a dataset of campaign lookup values
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function campaign(ByVal request As ASObject) As ASObject
      ' Returning the response as it stands when initRequest fails skips all query building and
      ' execution.
      If Not initRequest(request) Then Return response

      Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), True, "")
      Dim clientKey As Long = u.OverrideBlank(parms("clientKey"), 0L, "")
      Dim billByCampaignOnly As Boolean = u.OverrideBlank(parms("billByCampaignOnly"), False, "")
      Dim requireCompany As Boolean = u.OverrideBlank(parms("requireCompany"), False, "")
      Dim includeBillByProject As Boolean = u.OverrideBlank(parms("includeBillByProject"), False, "")
      Dim glCompanyKey As Long = u.OverrideBlank(parms("glCompanyKey"), -1L, "")
      Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "reports")
      Dim clientsMatch As Boolean = u.OverrideBlank(parms("clientsMatch"), False, "")
      Dim restrictSearchToLabelField As Boolean = u.OverrideBlank(parms("restrictSearchToLabelField"), False, "")
      Dim setIDField As String = u.OverrideBlank(parms("setIDField"), "Name")

      ' The derived table counts segments per campaign; the LEFT JOIN plus ISNULL reports 0 for a
      ' campaign with no segments instead of dropping it.
      sql = "Select ca.CampaignKey, ca.CampaignID, ca.CampaignName, c.CustomerID, c.CompanyName, "
      sql &= "ISNULL(cs.SegmentCount, 0) AS SegmentCount "
      sql &= "from tCampaign ca (nolock) "
      sql &= " inner join tCompany c (nolock) on ca.ClientKey = c.CompanyKey "
      sql &= " LEFT JOIN (SELECT COUNT(*) AS SegmentCount, CampaignKey "
      sql &= "FROM tCampaignSegment (nolock) GROUP BY CampaignKey) cs ON ca.CampaignKey = cs.CampaignKey"
      sql &= " Where ca.CompanyKey = " & companyKey
      If activeOnly Then
        sql &= " and ca.Active = 1 and c.ActiveClient = 1"
      End If
      ' With validateInput the search value must equal an ID or name exactly after upper-casing;
      ' otherwise any field containing it matches. An empty value adds no filter in either mode.
      If validateInput Then
        If value.Trim().Length > 0 Then
          ' setIDField chooses which single pair of columns is searched: "ID" compares CampaignID
          ' and CustomerID, any other value (such as "Name") compares CampaignName and
          ' CompanyName.
          If restrictSearchToLabelField Then
            sql &= " AND (UPPER(ca." & IIf(setIDField = "ID", "CampaignID", "CampaignName") & ") = '" & dbSafeUpperValue & "'"
            sql &= "  OR UPPER(c." & IIf(setIDField = "ID", "CustomerID", "CompanyName") & ") = '" & dbSafeUpperValue & "')"
          Else
            ' Without the restriction, the value may match either campaign field or either client
            ' field.
            sql &= " AND ((UPPER(ca.CampaignID) = '" & dbSafeUpperValue & "' OR UPPER(ca.CampaignName) = '" &
                        dbSafeUpperValue & "')"

            sql &= "  OR (UPPER(c.CustomerID) = '" & dbSafeUpperValue & "' OR UPPER(c.CompanyName) = '" &
                        dbSafeUpperValue & "'))"
          End If
        End If
      Else
        If dbSafeUpperValue.Length > 0 Then
          If restrictSearchToLabelField Then
            sql &= " AND (UPPER(ca." & IIf(setIDField = "ID", "CampaignID", "CampaignName") &
                        ") LIKE '%" & dbSafeUpperValue & "%'"
            sql &= "  OR UPPER(c." & IIf(setIDField = "ID", "CustomerID", "CompanyName") &
                        ") LIKE '%" & dbSafeUpperValue & "%' )"
          Else
            sql &= " AND ((UPPER(ca.CampaignID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(ca.CampaignName) LIKE '%" &
            dbSafeUpperValue & "%')"
            sql &= "  OR (UPPER(c.CustomerID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(c.CompanyName) LIKE '%" &
            dbSafeUpperValue & "%'))"
          End If
        End If
      End If
      ' clientsMatch forces a strict client match unless in reports mode with no client. For
      ' example, clientsMatch True, searchMode "reports", clientKey 0 falls to the Else branch;
      ' clientKey 42 appends ca.ClientKey = 42, or with includeChildCompanies also campaigns of
      ' companies whose parent is 42.
      If clientsMatch And (searchMode <> "reports" Or clientKey > 0) Then
        If u.OverrideBlank(parms("includeChildCompanies"), False, "") Then
          sql &= " AND (ca.ClientKey IN (SELECT CompanyKey FROM tCompany WHERE CompanyKey = " _
          & clientKey & " OR ParentCompanyKey = " & clientKey & "))"
        Else
          sql &= " AND ca.ClientKey = " & clientKey
        End If
      Else
        ' When billByCampaignOnly is set this branch adds no client filter; the BillBy = 2
        ' condition below applies instead. Otherwise a clientKey of 42 matches campaigns owned by
        ' 42 or by the parent company of 42.
        If Not billByCampaignOnly Then
          If requireCompany Or clientKey > 0 Then
            ' includeBillByProject also admits campaigns of any client whose BillBy is 1, counting
            ' a null BillBy as 1.
            If includeBillByProject Then
              sql &= " AND ((ca.ClientKey = " & clientKey & " OR ca.ClientKey in (Select ParentCompanyKey "
              sql &= "from tCompany Where CompanyKey = " & clientKey & ")) OR ISNULL(ca.BillBy, 1) = 1)"

            Else
              sql &= " AND (ca.ClientKey = " & clientKey & " OR ca.ClientKey in (Select ParentCompanyKey "
              sql &= "from tCompany Where CompanyKey = " & clientKey & "))"
            End If
          End If
        End If
      End If

      If billByCampaignOnly Then sql &= " AND ca.BillBy = 2 "

      ' A glCompanyKey of -1 means no specific GL company; a key of 0 matches campaigns with a
      ' null GL company because of the isnull. Outside transactions mode the results are further
      ' limited to GL companies listed for userKey in tUserGLCompanyAccess.
      If restrictToGLCompany() Then
        If glCompanyKey <> -1 Then
          sql &= " AND isnull(ca.GLCompanyKey, 0) = " & glCompanyKey
        End If
        If Not searchMode = "transactions" Then sql &= " AND isnull(ca.GLCompanyKey, 0) in (select GLCompanyKey" +
          " from tUserGLCompanyAccess (nolock)" +
          " where UserKey =" & userKey & ") "
      End If

      sql &= " Order By ca.CampaignID"

      execQuery()

      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns a list of campaign Segments 
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function campaignSegment(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), 0L, "")

      sql = "Select cs.CampaignSegmentKey, cs.SegmentName from tCampaignSegment cs (nolock) "
      sql &= " Where cs.CampaignKey = " & campaignKey

      ' Both branches test the trimmed raw value, so a blank search adds no segment-name filter;
      ' results follow DisplayOrder rather than name.
      If validateInput Then
        If value.Trim().Length > 0 Then
          sql &= " AND UPPER(SegmentName) = '" & dbSafeUpperValue & "' "
        End If
      Else
        If value.Trim().Length > 0 Then
          sql &= " AND UPPER(SegmentName) like '%" & dbSafeUpperValue & "%' "
        End If
      End If

      sql &= " Order By DisplayOrder"

      execQuery()

      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns a dataset of retainer lookup values
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks>Retainer search dialog uses this</remarks>
    Function retainer(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), True, "")
      Dim clientKey As Long = u.OverrideBlank(parms("clientKey"), 0L, "")
      Dim glCompanyKey As Long = u.OverrideBlank(parms("glCompanyKey"), -1L, "")
      Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "reports")

      sql = "Select r.RetainerKey, r.Title, c.CustomerID, c.CompanyName from tRetainer r (nolock) "
      sql &= " inner join tCompany c (nolock) on r.ClientKey = c.CompanyKey"
      sql &= " Where r.CompanyKey = " & companyKey
      If activeOnly Then
        sql &= " and r.Active = 1"
      End If

      If validateInput Then
        If value.Trim().Length > 0 Then
          sql &= " AND UPPER(r.Title) = '" & dbSafeUpperValue & "' "
        End If
      Else
        If dbSafeUpperValue.Length > 0 Then
          sql &= " AND UPPER(r.Title) like '%" & dbSafeUpperValue & "%' "
        End If
      End If

      ' Only a positive clientKey narrows by client; unlike campaign, parent companies are not
      ' included.
      If clientKey > 0 Then
        sql &= " and r.ClientKey = " & clientKey
      End If

      ' GL company rules here come from the user's loaded session rather than restrictToGLCompany:
      ' glCompanyKey must be positive to filter, so 0 and -1 both leave it unfiltered, and the
      ' access restriction applies only when the session flag is set and the mode is not
      ' transactions.
      Dim userSession As New DBSession

      userSession.Load("user", userKey, False)

      If userSession.UseGLCompanies Then
        If glCompanyKey > 0 Then
          sql &= " AND isnull(r.GLCompanyKey, 0) = " & glCompanyKey
        End If
        If userSession.RestrictToGLCompany And searchMode <> "transactions" Then
          sql &= " AND isnull(r.GLCompanyKey, 0) in (select GLCompanyKey" +
          " from tUserGLCompanyAccess (nolock)" +
          " where UserKey =" & userKey & ") "
        End If
      End If

      sql &= " Order By r.Title"


      execQuery()
      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns a dataset of BillingGroups lookup values
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks>the RequestOrderForm uses this to determine if it
    ''' should show required field
    ''' </remarks>
    Function billingGroup(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim row As DataRow
      Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), True, "")
      Dim glCompanyKey As Long = u.OverrideBlank(parms("glCompanyKey"), -1L, "")
      Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "reports")

      sql = "Select bg.*, glc.GLCompanyID, glc.GLCompanyName from tBillingGroup bg (nolock) "
      sql &= " left join tGLCompany glc (nolock) on bg.GLCompanyKey = glc.GLCompanyKey"
      sql &= " Where bg.CompanyKey = " & companyKey
      If activeOnly Then
        sql &= " and bg.Active = 1"
      End If

      If validateInput Then
        If value.Trim().Length > 0 Then
          sql &= " AND UPPER(bg.BillingGroupCode) = '" & dbSafeUpperValue & "' "
        End If
      Else
        If dbSafeUpperValue.Length > 0 Then
          sql &= " AND (UPPER(bg.BillingGroupCode) like '%" & dbSafeUpperValue & "%' "
          sql &= " OR UPPER(bg.Description) like '%" & dbSafeUpperValue & "%') "

        End If
      End If

      ' GL company settings here come from the company preference row. A glCompanyKey of 0 or more
      ' filters: 5 matches billing groups of GL company 5 plus any stored with -1, and 0 also
      ' matches null GL companies; -1 skips the filter.
      row = f.GetPreferenceRow(companyKey)
      If u.OverrideNull(row("UseGLCompany"), 0L) = 1 Then
        If glCompanyKey >= 0 Then
          sql &= " AND (isnull(bg.GLCompanyKey, 0) = " & glCompanyKey
          sql &= " OR bg.GLCompanyKey = -1)"
        End If
        ' The Boolean converts to -1 when True and 0 when False, so with a numeric preference
        ' value the bitwise And is nonzero only when RestrictToGLCompany is nonzero and the mode
        ' is not transactions.
        If (u.OverrideNull(row("RestrictToGLCompany"), 0L) And
          (searchMode <> "transactions")) <> 0 Then
          sql &= " AND isnull(bg.GLCompanyKey, 0) in (select GLCompanyKey" +
            " from tUserGLCompanyAccess (nolock)" +
            " where UserKey =" & userKey & ") "
        End If
      End If

      sql &= " Order By bg.BillingGroupCode"

      execQuery()
      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns a dataset of currencies not yet in use for the company
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Function currency(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      ' This first query only probes whether the company has any tCurrencyCompany rows;
      ' d.Populated then picks which currency source the lookup uses.
      sql = "select * from tCurrencyCompany (nolock) where CompanyKey = " & companyKey
      d.RemoveParameters(False)
      d.ExecuteDataTable(CommandType.Text, sql)

      If d.Populated Then
        ' Companies with explicit currency rows get exactly those currencies.
        sql = "select curr.CurrencyID, curr.Description "
        sql &= "from   tCurrencyCompany cc (nolock) "
        sql &= "inner join tCurrency curr (nolock) on cc.CurrencyID = curr.CurrencyID "
        sql &= "where cc.CompanyKey = " & companyKey & " "
      Else
        ' Without such rows, currencies come from the company's GL accounts of AccountType 10
        ' whose currency differs from the preference currency, and only when MultiCurrency is 1;
        ' DISTINCT removes repeats across accounts. Both variants end in a space so the filters
        ' below can be appended.
        sql = "select distinct curr.CurrencyID, curr.Description "
        sql &= "from   tGLAccount gla (nolock) "
        sql &= "inner join tPreference pref (nolock) on gla.CompanyKey = pref.CompanyKey "
        sql &= "inner join tCurrency curr (nolock) on gla.CurrencyID = curr.CurrencyID "
        sql &= "where gla.CompanyKey = " & companyKey & " "
        sql &= "and   gla.AccountType = 10 "
        sql &= "and   gla.CurrencyID is not null "
        sql &= "and   pref.CurrencyID is not null "
        sql &= "and   pref.MultiCurrency = 1 "
        sql &= "and   gla.CurrencyID <> pref.CurrencyID "
      End If

      If validateInput Then
        If value.Trim().Length > 0 Then
          sql &= " AND UPPER(curr.CurrencyID) = '" & dbSafeUpperValue & "' "
        End If
      Else
        If dbSafeUpperValue.Length > 0 Then
          sql &= " AND (UPPER(curr.CurrencyID) like '%" & dbSafeUpperValue & "%' "
          sql &= " OR UPPER(curr.Description) like '%" & dbSafeUpperValue & "%') "

        End If
      End If

      sql &= " Order By curr.CurrencyID"

      ' The returned data comes from this final sql, not from the probe above.
      execQuery()
      Return setResponse()
    End Function

  End Class
End Namespace
