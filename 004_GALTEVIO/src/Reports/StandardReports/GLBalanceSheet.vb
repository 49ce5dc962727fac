' Runs the general-ledger balance sheet report. It loads translated condition strings and
' initialises from the request. It then fills two temporary tables with the selected class and GL
' company keys, and calls spRptBalanceSheet on the same connection. Child amounts are rolled up
' into parents, filters and sort are applied, condition text is collected, and the view is bound
' to rptGLBalanceSheet. Auto-close is turned off until the stored procedure has run, so the #
' temporary tables, which last only for the database session, still exist when it executes.
Imports GALTEVIO.Framework.functionSupport
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Public Class GLBalanceSheet : Inherits GALTEVIO.Reports.Framework.StandardReportBase

   Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

      loadLanguage("{'S_35178':{'text':'Hide Subaccounts','DE':'Unterkonten ausblenden','stringKey':35178,'ES':'Ocultar subcuentas','FR':'Masquer les sous-comptes'},'S_35180':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35180,'ES':'Empresa: ','FR':'Société: '},'S_35182':{'text':'Accrual Basis Mode','DE':'Accrual Basis-Modus','stringKey':35182,'ES':'Modo Base de Acumulación','FR':'Mode de base d’accumulation'},'S_35181':{'text':'Cash Basis Mode','DE':'Cash-Basis-Modus','stringKey':35181,'ES':'Modo de base en efectivo','FR':'Mode de base de trésorerie'},'S_35179':{'text':'Class: ','DE':'Klasse: ','stringKey':35179,'ES':'Clase: ','FR':'Classe: '}}")

      ' If initialisation fails, the response is returned at once and no query runs.
      If Not initReport(request) Then Return response

      reportName = "GLBalanceSheet"

      rpt = New rptGLBalanceSheet

      Dim filter As String = ""
      Dim DBSession As New GALTEVIO.Framework.DBSession
      DBSession.Load("user", userKey)

      Dim GLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
      Dim ClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
      Dim GLCompanyNames As String = OverrideBlank(parms("GLCompanyNames"), "")
      Dim companyName As String = OverrideBlank(parms("companyHeader"), "")
      Dim ClassNames As String = OverrideBlank(parms("ClassNames"), "")
      Dim BalanceDate As String = OverrideBlank(parms("BalanceDate"))
      Dim CashBasis As Short = OverrideBlank(parms("CashBasis"), 0L)
      Dim RunInGLCHomeCurrency As Long = OverrideBlank(parms("RunInGLCHomeCurrency"), 0L)

      d.AutoCloseConnection = False

      d.RemoveParameters()
      ' The table is created even when no keys are given, so it always exists at call time,
      ' possibly empty.
      d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)")
      If ClassKeys <> "" Then
         ' Keys are pipe-separated and each is parsed to a Long, with blanks becoming 0. Negative
         ' values are skipped, so "3|-1|7" inserts 3 and 7. The SQL text is built from the Long,
         ' so only a number reaches it.
         Dim ary() As String = ClassKeys.Split("|")
         Dim uN As Long
         For i As Integer = 0 To ary.Length - 1
            uN = OverrideBlank(ary(i), 0L)
            If Not uN < 0 Then d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & uN.ToString & ")")
         Next
      End If
      d.RemoveParameters()
      d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")
      If GLCompanyKeys <> "" Then
         Dim ary() As String = GLCompanyKeys.Split("|")
         Dim gN As Long
         For i As Integer = 0 To ary.Length - 1
            gN = OverrideBlank(ary(i), 0L)
            If Not gN < 0 Then d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & gN.ToString & ")")
         Next
      End If

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@BalanceDate", BalanceDate)
      d.AddParameter("@CashBasis", CashBasis)
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@RunInGLCHomeCurrency", RunInGLCHomeCurrency)   'Report specific parameters

      dv = d.ExecuteDataView("spRptBalanceSheet")

      ' Auto-close is restored once the query has run.
      d.AutoCloseConnection = True

      ' The long-form balance date is the first condition shown.
      addCondition(FormatDateTime(BalanceDate, DateFormat.LongDate), 100)


      ' When nothing is returned, a No Data error is recorded and the report is not run.
      If d.Populated Then

         ' Rollup Values: This is to handle summarized roll-up.
         ' Sums up the child values into the parents and then returns the sorted dataview.
         RollupValues(dv, "GLAccountKey", "ParentAccountKey", "Amount")

         ' dont show zero balances
         If OverrideBlank(parms("HideZero"), 0L) = 1 Then
            ' The rollup above runs before this filter is applied, so rows kept after filtering
            ' still carry the totals of any hidden children.
            filter = "Amount <> 0 "
            addCondition(vbCrLf & "Hide Zero Amounts", 100)
         End If

         'Hide all subaccount information if the user selected this option
         If DBBool(parms("HideSubaccounts")) Then

            ' The number between the pipes matches a string key loaded at the top of the method,
            ' and the text after it is the English fallback.
            addCondition("|" & 35178 & "|Hide Subaccounts|", 100)

            rpt.HideSubaccounts = True
            If filter.Length > 0 Then
               ' With both options chosen, the filter becomes "(Amount <> 0 ) and ParentAccountKey
               ' = 0", keeping only nonzero top-level accounts.
               filter = "(" & filter & ") and ParentAccountKey = 0"
            Else
               filter = "ParentAccountKey = 0"
            End If

         Else
            rpt.HideSubaccounts = False
         End If

         ' Optional - can add multiple lines of the below command to add complexity to the filtering below:
         dv.RowFilter = filter
         ' Optional - Primary/Secondary/Level2/Level3 Sort
         dv.Sort = "MajorGroup, MedianGroup, MinorGroup, DisplayOrder"

         'Translation Development:
         'Displaying the classes or names of filter items that are passed into the report.

         ' Class Name
         If ClassKeys.Length > 0 Then
            addCondition("|" & 35179 & "|Class: |" & ClassNames, 100)
         End If

         ' Company Name
         If DBSession.UseGLCompanies Then
            If GLCompanyKeys.Length > 0 Then
               addCondition("|" & 35180 & "|Company: |" & GLCompanyNames, 100)
            End If
         End If

         ' Any CashBasis value above 0 is reported as cash basis, and 0 or blank as accrual basis.
         If OverrideBlank(parms("CashBasis"), 0L) > 0 Then
            addCondition("|" & 35181 & "|Cash Basis Mode|", 100)
         Else
            addCondition("|" & 35182 & "|Accrual Basis Mode|", 100)
         End If

         ' Company Name
         rpt.txtCompanyName.Text = companyName
         ' With no header name passed in, the report falls back to the company name stored in the
         ' user's session.
         If companyName = "" Then
            rpt.txtCompanyName.Text = DBSession.Session("LoggedCompanyName")
         End If

         ' System Conditions
         rpt.conditions = conditions
         rpt.txtConditions.Text = conditions

         rpt.DataSource = dv

      Else
         appendError("No Data Found", "row", "", "")
      End If

      ' Any recorded error, including No Data, stops the report from rendering.
      If Not errorsExist Then

         runReport()

      End If

      ' The end time is set on every path that got past initialisation.
      setEndTime()
      Return response

   End Function

End Class
End Namespace
