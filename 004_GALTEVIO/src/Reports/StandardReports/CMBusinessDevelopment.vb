' Builds a business-development report from three stored-procedure result sets: a weekly level
' trend, late-stage opportunities and activities, plus a text summary of one marketing list. run
' reads the request parameters and moves the as-of date back to the Sunday that starts its week.
' The level-trend result alone decides whether there is any data; only then are condition lines
' added and the other two views fetched. Activity-type filtering goes through a session temp
' table, so the connection is held open from creating that table until the activities call.
' GetMarketingListInfo also fills the marketingListName field that run later reads.
Imports WJFW = GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
  Public Class CMBusinessDevelopment
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private localDAL As GALTEVIO.Framework.DAL = d
    Private UTIL As GALTEVIO.Framework.Utilities = Me

    ''' <summary>
    ''' Set only by GetMarketingListInfo, and only when the list lookup returns a row. run reads it
    ''' afterwards to decide on the Marketing List condition, so that call must come first. It stays
    ''' "" when the key is 0 or less.
    ''' </summary>
    Protected marketingListName As String = ""
    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
      ' The numeric keys here (35041–35046) are the ones embedded in the addCondition strings
      ' below, so the two must stay in step.
      loadLanguage("{'S_35042':{'text':'Account Manager: ','DE':'Account-Manager: ','stringKey':35042,'ES':'Gerente de cuenta: ','FR':'Gestionnaire de compte: '},'S_35043':{'text':'Account Manager: All','DE':'Account Manager: Alle','stringKey':35043,'ES':'Gerente de cuenta: Todos','FR':'Gestionnaire de compte: Tous'}," & _
                                                                   "'S_35041':{'text':'As of Date: ','DE':'Ab Datum: ','stringKey':35041,'ES':'A partir de la fecha: ','FR':'À ce jour: '},'S_35046':{'text':'Activity Types: All','DE':'Aktivitätstypen: Alle','stringKey':35046,'ES':'Tipos de actividad: Todos','FR':'Types d’activité: Tous'},'S_35044':{'text':'Marketing List: ','DE':'Marketingliste: ','stringKey':35044,'ES':'Lista de Marketing: ','FR':'Liste de marketing: '},'S_35045':{'text':'Activity Types: ','DE':'Aktivitätstypen: ','stringKey':35045,'ES':'Tipos de actividad: ','FR':'Types d’activité : '}}")
      ' parms, companyKey and the other base-class state are only usable after initReport
      ' succeeds; on failure the response is returned as is.
      If Not initReport(request, False, False) Then
        Return response
      End If

      Dim accountManagerKey As Long
      Dim asOfDate As String
      Dim activityTypeKeys As String
      Dim activityTypes As String
      Dim marketingListKey As Long
      Dim dvLevelTrend, dvOpportunities, dvActivities As DataView
      Dim sCreateTableQuery As String
      Dim aActNumbers As Array
      Dim marketingListInfo As String = ""
      Dim intShowLevelTrend, intShowOpportunities, intShowActivities As Integer
      Dim dDate As Date = Nothing
      Dim dayOfWeekNumber As Integer
      Dim startofWeekDate As Date


      reportName = "CMBusinessDevelopment"
      rpt = New rptCMBusinessDevelopment

      '****************************************************************************
      'Retrieve Parameters
      '****************************************************************************

      accountManagerKey = UTIL.OverrideBlank(parms("AccountManagerKey"), -1)
      ' Stays a string and defaults to today's short date. It is converted to Date implicitly
      ' further down, which uses the current culture, and it is also passed unchanged to the
      ' activities procedure.
      asOfDate = UTIL.OverrideBlank(parms("AsOfDate"), Now.ToShortDateString)

      activityTypeKeys = UTIL.OverrideBlank(parms("ActivityTypeKeys"), "")
      activityTypes = UTIL.OverrideBlank(parms("ActivityTypes"), "")
      ' A key of 0 (the default) means no list, and GetMarketingListInfo then returns "".
      marketingListKey = UTIL.OverrideBlank(parms("MarketingListKey"), 0)

      ' Each show flag defaults to 1 and is passed straight to the report. Of the three, only the
      ' activities flag also affects which conditions are added.
      intShowLevelTrend = UTIL.OverrideBlank(parms("LevelTrend"), 1)
      intShowOpportunities = UTIL.OverrideBlank(parms("Opportunities"), 1)
      intShowActivities = UTIL.OverrideBlank(parms("Activities"), 1)

      dDate = asOfDate
      dayOfWeekNumber = dDate.DayOfWeek
      ' DayOfWeek is 0 for Sunday, so subtracting it gives that week's Sunday. A Wednesday (3)
      ' moves back 3 days, and a Sunday stays where it is.
      startofWeekDate = dDate.AddDays(-dayOfWeekNumber)
      ' Called before the level-trend query and the condition block because it sets
      ' marketingListName as a side effect.
      marketingListInfo = GetMarketingListInfo(marketingListKey, startofWeekDate)

      '****************************************************************************

      localDAL.RemoveParameters()
      ' GetCurWeek
      localDAL.AddParameter("@AsOfMonday", SqlDbType.DateTime, startofWeekDate)
      localDAL.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
      localDAL.AddParameter("@AccountManagerKey", SqlDbType.Int, accountManagerKey)
      ' @AsOfMonday receives the week-start Sunday computed above, not the raw as-of date.
      dvLevelTrend = localDAL.ExecuteDataView("spRptWWPLevelTrend")

      ' When this is empty, the opportunity and activity queries never run and only the "No Data
      ' Found" error is recorded.
      If localDAL.Populated Then  ' the first dataview determines whether we populated the report.  Others may be blank if the user said no.
        ' The condition shows the week-start date rather than the date the user entered.
        addCondition("|35041|As of Date: |" & UTIL.FormatDate(startofWeekDate, runMgr.culture), 100)

        If accountManagerKey > 0 Then
          addCondition("|35042|Account Manager: |" & UserName(accountManagerKey), 100)
        Else
          addCondition("|35043|Account Manager: All|", 100)
        End If

        If (Len(marketingListName) > 0) Then
          addCondition("|35044|Marketing List: |" & marketingListName, 100)
        End If
        ' The activity-type line appears only when the activities section is shown. The keys
        ' decide between "All" and a listed value, while activityTypes supplies the display text.
        If intShowActivities = 1 Then
          If (Len(activityTypeKeys) > 0) Then
            addCondition("|35045|Activity Types: |" & activityTypes, 100)
          Else
            addCondition("|35046|Activity Types: All|", 100)
          End If
        End If

        localDAL.RemoveParameters() '  Get Opportunities
        localDAL.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        localDAL.AddParameter("@AccountManagerKey", SqlDbType.Int, accountManagerKey)

        ' Opportunities are filtered only by company and account manager; neither the date nor the
        ' marketing list applies.
        dvOpportunities = localDAL.ExecuteDataView("spRptWWPLateStageOpportunities")
        ' The #activity_type temp table exists only for this connection's session. Keeping the
        ' connection open lets spRptWWPActivities still see it; auto-close is restored once that
        ' call returns.
        localDAL.AutoCloseConnection = False
        localDAL.RemoveParameters()

        sCreateTableQuery = "create table #activity_type (ActivityTypeKey int null)"

        ' Created even when no activity-type keys were given, so the activities procedure can
        ' always read it.
        localDAL.ExecNonQuery(CommandType.Text, sCreateTableQuery, True)

        If Len(activityTypeKeys) > 0 Then
          ' Keys may arrive separated by pipes, commas or both. For example, "3|7,9" becomes
          ' "3,7,9", and the loop builds a single multi-row insert: values (3) ,(7) ,(9).
          activityTypeKeys = activityTypeKeys.Replace("|", ",")
          aActNumbers = activityTypeKeys.Split(",")
          sCreateTableQuery = "insert #activity_type (ActivityTypeKey) " & _
                               " values "
          For i As Integer = 0 To aActNumbers.Length - 1
            If i > 0 Then sCreateTableQuery &= ","
            ' CLng(Val(...)) puts only numbers into the SQL text. Val reads leading digits, so
            ' "12abc" gives 12, and an empty or non-numeric piece (such as one after a trailing
            ' comma) gives 0.
            sCreateTableQuery &= "(" & CLng(Val(aActNumbers(i))) & ") "
          Next
          localDAL.ExecNonQuery(CommandType.Text, sCreateTableQuery, True)
        End If
        localDAL.RemoveParameters()   'get Activities
        ' Activities use the raw as-of date string, not the week-start Sunday.
        localDAL.AddParameter("@AsOfDate", SqlDbType.DateTime, asOfDate)
        localDAL.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        localDAL.AddParameter("@AccountManagerKey", SqlDbType.Int, accountManagerKey)
        dvActivities = localDAL.ExecuteDataView("spRptWWPActivities")

        ' Restored only after the last call that depends on the temp table.
        localDAL.AutoCloseConnection = True

        rpt.conditions = conditions
        rpt.dvLevelTrend = dvLevelTrend
        rpt.dvOpportunities = dvOpportunities
        rpt.dvActivities = dvActivities
        rpt.showLevelTrend = intShowLevelTrend
        rpt.showOpportunities = intShowOpportunities
        rpt.showActivities = intShowActivities
        rpt.marketingListInfo = marketingListInfo

      Else
        appendError("No Data Found", "row")
      End If

      ' The report is rendered only when no errors were recorded, including the "No Data Found"
      ' case.
      If Not errorsExist Then
        runReport()
      End If
      setEndTime()
      Return response
    End Function
    ''' <summary>
    ''' Returns "" when marketingListKey is 0 or less. The added-contacts window runs from AsOfDate
    ''' minus 7 days through the whole of AsOfDate. From run this is the week-start
    ''' Sunday, so the window is the previous Sunday through this one.
    ''' </summary>
    Private Function GetMarketingListInfo(ByVal marketingListKey As Long, ByVal AsOfDate As Date) As String
      Dim sReturn As String = ""
      Dim strSQL As String = ""
      Dim adddedDateStart, adddedDateEnd As String
      Dim formattedDateStart, formattedDateEnd As String
      Dim sListName As String = ""
      Dim dv As DataView
      Dim iCountContacts, iAddedContacts As Long
      ' These short-date strings are used only for display. The SQL filter builds its own
      ' invariant yyyyMMdd bounds separately.
      adddedDateStart = AsOfDate.AddDays(-7).ToShortDateString
      adddedDateEnd = AsOfDate.ToShortDateString
      ' A key of 0 or less skips all three queries and leaves marketingListName untouched.
      If (marketingListKey > 0) Then
        strSQL = "select ml.ListName from tMarketingList ml (nolock) "
        ' The key is a Long, so only a number is concatenated into the SQL.
        strSQL &= " where ml.MarketingListKey = " & marketingListKey
        dv = localDAL.ExecuteDataView(CommandType.Text, strSQL)
        ' If the list is not found, sListName stays "" and marketingListName keeps its previous
        ' value.
        If localDAL.Populated Then
          sListName = UTIL.OverrideNull(dv(0)("ListName"), "")
          marketingListName = sListName
        End If

        'total contacts on list
        strSQL = "select count(mll.EntityKey) as Contacts from tMarketingListList mll (nolock) "
        strSQL &= " where mll.MarketingListKey = " & marketingListKey
        dv = localDAL.ExecuteDataView(CommandType.Text, strSQL)
        If localDAL.Populated Then
          iCountContacts = UTIL.OverrideNull(dv(0)("Contacts"), 0)
        End If
        'now contacts added within a week of as of date
        strSQL = "select count(mll.EntityKey) as Contacts from tMarketingListList mll (nolock) "
        strSQL &= " where mll.MarketingListKey = " & marketingListKey
        ' The window is half-open: from midnight 7 days before AsOfDate up to midnight of the
        ' following day, so the whole as-of day is included. The unseparated yyyyMMdd form is read
        ' by SQL Server regardless of its language setting.
        strSQL &= " and  mll.DateAdded >= '" & AsOfDate.Date.AddDays(-7).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' and mll.DateAdded < '" & AsOfDate.Date.AddDays(1).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' "
        dv = localDAL.ExecuteDataView(CommandType.Text, strSQL)
        If localDAL.Populated Then
          iAddedContacts = UTIL.OverrideNull(dv(0)("Contacts"), 0)
        End If
        ' Formatted with the culture field, whereas run formats its condition with runMgr.culture.
        formattedDateStart = UTIL.FormatDate(adddedDateStart, culture)
        formattedDateEnd = UTIL.FormatDate(adddedDateEnd, culture)
        ' A list with zero total contacts gets the short message, and the added count is not
        ' shown.
        If iCountContacts = 0 Then
          sReturn = sListName & " has no contacts."
        Else
          ' For example, a list named Leads with 4 added and 120 in total reads "Leads has 4
          ' contact(s) added (start - end) and a total of 120 contact(s).", with both dates in
          ' short-date form.
          sReturn = sListName & " has " & iAddedContacts & " contact(s) added (" & formattedDateStart & " - " & formattedDateEnd & ") and a total of " & iCountContacts & " contact(s)."
        End If
      End If
      Return sReturn

    End Function
  End Class
End Namespace
