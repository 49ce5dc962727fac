' Produces the downgraded-opportunities report. Selected manager and stage keys are loaded into
' session temp tables, then spRptCMDowngradedOpps is called with the as-of date, company, contact
' company and three optional threshold checks. The connection is kept open from the first
' temp-table creation through the procedure call so those tables still exist when it runs. When
' rows come back, condition lines describing the filters are added and the view is bound to the
' report. A scheduled run over 5000 rows is recorded as an error instead.
Imports WJFW = GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
  Public Class CMDowngradedOpportunities
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private localDAL As GALTEVIO.Framework.DAL = d
    Private UTIL As GALTEVIO.Framework.Utilities = Me

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
      ' Keys 35047–35054 match the numbers embedded in the addCondition strings further down.
      loadLanguage("{'S_35048':{'text':'Stages: ','DE':'Phasen: ','stringKey':35048,'ES':'Etapas: ','FR':'Étapes: '},'S_35049':{'text':'Stages: All','DE':'Stufen: Alle','stringKey':35049,'ES':'Etapas: Todos','FR':'Étapes: Tous'},'S_35053':{'text':'Downgrade in Opportunity Probability greater than ','DE':'Downgrade in Opportunity-Wahrscheinlichkeit größer als ','stringKey':35053,'ES':'Degradación en Probabilidad de Oportunidad mayor que ','FR':'Déclassement de probabilité d’opportunité supérieure à '}," & _
      "'S_35052':{'text':'Downgrade in Opportunity Amount greater than ','DE':'Downgrade in Opportunity Amount größer als ','stringKey':35052,'ES':'Descenso en la cantidad de oportunidad es mayor que ','FR':'Réduction du montant d’opportunité supérieur à '},'S_35047':{'text':'As of Date: ','DE':'Ab Datum: ','stringKey':35047,'ES':'A partir de la fecha: ','FR':'À ce jour: '},'S_35050':{'text':'Managers: ','DE':'Manager: ','stringKey':35050,'ES':'Gerentes: ','FR':'Gestionnaires: '}," & _
      "'S_35051':{'text':'Managers: All','DE':'Manager: Alle','stringKey':35051,'ES':'Gerentes: Todos','FR':'Gestionnaires: Tous'},'S_35054':{'text':'Slip in Forecasted Close date greater than ','DE':'Slip in Forecasted Close date größer als ','stringKey':35054,'ES':'Deslizamiento en fecha de cierre previsto mayor que ','FR':'Glisser dans la date de clôture prévue plus grande que '}}")

      If Not initReport(request, False, False) Then
        Return response
      End If


      Dim asOfDate As String
      Dim AccountManagerKeys As String
      Dim LeadStageKeys As String
      Dim AccountManagers As String
      Dim LeadStages As String
      Dim ContactCompanyKey As Long
      Dim CheckAmount As Integer
      Dim AmountPercChange As Integer
      Dim CheckProbability As Integer
      Dim ProbabilityPercChange As Integer
      Dim CheckEstCloseDate As Integer
      Dim EstCloseDateChange As Integer

      Dim arrLeadStageKeys() As String
      Dim arrAccountManagerKeys() As String
      Dim strTemp As String

      reportName = "CMDowngradedOpportunities"
      rpt = New rptCMDowngradedOpportunities

      '****************************************************************************
      'Retrieve Parameters
      '****************************************************************************

      asOfDate = UTIL.OverrideBlank(parms("AsOfDate"), Now.ToShortDateString)
      ' Each key list has a matching display list. The keys drive the temp tables and the choice
      ' between "All" and a listed value, while the display lists supply the shown text.
      AccountManagerKeys = UTIL.OverrideBlank(parms("AccountManagerKeys"), "") ' String
      LeadStageKeys = UTIL.OverrideBlank(parms("LeadStageKeys"), "") ' String
      AccountManagers = UTIL.OverrideBlank(parms("AccountManagers"), "") ' String
      LeadStages = UTIL.OverrideBlank(parms("LeadStages"), "") ' String
      ContactCompanyKey = UTIL.OverrideBlank(parms("ContactCompanyKey"), -1) ' Long
      ' Each Check flag and its threshold are both sent to the procedure. A condition line is
      ' added only when the flag equals exactly 1.
      CheckAmount = UTIL.OverrideBlank(parms("CheckAmount"), 0)
      AmountPercChange = UTIL.OverrideBlank(parms("AmountPercChange"), 0)
      CheckProbability = UTIL.OverrideBlank(parms("CheckProbability"), 0)
      ProbabilityPercChange = UTIL.OverrideBlank(parms("ProbabilityPercChange"), 0)
      CheckEstCloseDate = UTIL.OverrideBlank(parms("CheckEstCloseDate"), 0)
      EstCloseDateChange = UTIL.OverrideBlank(parms("EstCloseDateChange"), 0)

      ' This must be set before the first create table. Temp tables live in the connection's
      ' session and would be lost if the connection closed between calls.
      localDAL.AutoCloseConnection = False

      localDAL.RemoveParameters()

      ' Build the account CM table
      strTemp = "create table #account_manager (AccountManagerKey int null)"
      ' Both temp tables are always created, even when no keys were chosen.
      localDAL.ExecNonQuery(CommandType.Text, strTemp, True)
      If Len(AccountManagerKeys) > 0 Then
        ' Pipes are turned into commas before splitting, and each key gets its own insert round
        ' trip. For example, "5|8" produces two inserts, for 5 and 8.
        AccountManagerKeys = AccountManagerKeys.Replace("|", ",")
        arrAccountManagerKeys = AccountManagerKeys.Split(",")
        For i As Integer = 0 To arrAccountManagerKeys.Length - 1
          strTemp = "insert #account_manager (AccountManagerKey) "
          ' CLng(Val(...)) lets only numbers into the SQL; a non-numeric or empty piece becomes 0.
          strTemp &= " values (" & CLng(Val(arrAccountManagerKeys(i))) & ") "
          localDAL.ExecNonQuery(CommandType.Text, strTemp, True)
        Next
      End If

      ' Build the stage table
      strTemp = "create table #stage (LeadStageKey int null)"
      localDAL.ExecNonQuery(CommandType.Text, strTemp, True)
      If Len(LeadStageKeys) > 0 Then
        LeadStageKeys = LeadStageKeys.Replace("|", ",")
        arrLeadStageKeys = LeadStageKeys.Split(",")
        For i As Integer = 0 To arrLeadStageKeys.Length - 1
          strTemp = "insert #stage (LeadStageKey) "
          strTemp &= " values (" & CLng(Val(arrLeadStageKeys(i))) & ") "
          localDAL.ExecNonQuery(CommandType.Text, strTemp, True)
        Next
      End If

      localDAL.RemoveParameters()
      ' The as-of date goes in as entered, with no week alignment.
      localDAL.AddParameter("@AsOfDate", SqlDbType.DateTime, asOfDate)
      localDAL.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
      localDAL.AddParameter("@ContactCompanyKey", SqlDbType.Int, ContactCompanyKey)
      localDAL.AddParameter("@CheckAmount", SqlDbType.Int, CObj(CheckAmount))
      localDAL.AddParameter("@AmountPercChange", SqlDbType.Int, CObj(AmountPercChange))
      localDAL.AddParameter("@CheckProbability", SqlDbType.Int, CObj(CheckProbability))
      localDAL.AddParameter("@ProbabilityPercChange", SqlDbType.Int, CObj(ProbabilityPercChange))
      localDAL.AddParameter("@CheckEstCloseDate", SqlDbType.Int, CObj(CheckEstCloseDate))
      localDAL.AddParameter("@EstCloseDateChange", SqlDbType.Int, CObj(EstCloseDateChange))

      Dim dv As DataView = localDAL.ExecuteDataView("spRptCMDowngradedOpps")

      ' Add report conditions for conditions string.
      If localDAL.Populated Then
        ' A calendarReportKey above 0 marks a scheduled run. Such a run with, say, 5001 rows gets
        ' the error and no conditions or data source, while interactive runs have no row limit.
        If UTIL.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
          appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.")
        Else

        ' Formatted with runMgr.culture for display.
        addCondition("|35047|As of Date: |" & UTIL.FormatDate(asOfDate, runMgr.culture), 100)

        If Len(LeadStageKeys) > 0 Then
          addCondition("|35048|Stages: |" & LeadStages, 100)
        Else
          addCondition("|35049|Stages: All|", 100)
        End If

        If Len(AccountManagerKeys) > 0 Then
          addCondition("|35050|Managers: |" & AccountManagers, 100)
        Else
          addCondition("|35051|Managers: All|", 100)
        End If

        If CheckAmount = 1 Then
          ' The amount and probability thresholds are shown as percentages, while the close-date
          ' slip is shown as a bare number.
          addCondition("|35052|Downgrade in Opportunity Amount greater than |" & AmountPercChange & " %", 100)
        End If
        If CheckProbability = 1 Then
          addCondition("|35053|Downgrade in Opportunity Probability greater than |" & ProbabilityPercChange & " %", 100)
        End If
        If CheckEstCloseDate = 1 Then
          addCondition("|35054|Slip in Forecasted Close date greater than |" & EstCloseDateChange, 100)
        End If

        rpt.conditions = conditions
        rpt.DataSource = dv
        End If
      Else
        appendError("No Data Found", "row")
      End If


      ' Reached on every path after the temp tables were created, so auto-close is restored
      ' whether or not data was found.
      localDAL.AutoCloseConnection = True

      If Not errorsExist Then
        ' Rendering is skipped when either the 5000-row error or the no-data error was recorded.
        runReport()
      End If

      setEndTime()
      Return response
    End Function

  End Class
End Namespace
