' Builds the trial balance report. run calls the private getData to load rows, turns the chosen
' date, GL companies, classes and options into condition lines, then binds them and the rows to
' rptGLTrailBalance. getData fills three session temp tables (#GLCompanyKeys, #ClassKeys,
' #revaluerate) and then calls spRptGLTrialBalance on the same open connection, filtering the
' resulting view in memory. The public getData returns the same rows as a table. getGoogleString
' and getExcelString return query text for spreadsheets instead of running the report, and
' loadModule prepares the module's package. getData rewrites parms("GLCompanyKeys") and
' parms("ClassKeys"), so run must call it before it reads those keys.
Imports WJFramework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports 'must be the same as in the .rpx file first line 

Public Class FinancialTrialBalance
    Inherits Framework.StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' Each entry's stringKey matches a number that appears between pipes in the addCondition
        ' texts below, such as |35163|As of: |, which ties those labels to these translations; the
        ' company and class lines are added without a key.
        loadLanguage("{'S_35165':{'text':'Cash Basis','DE':'Cash-Basis','stringKey':35165,'ES':'Base en efectivo','FR':'Base de trésorerie'},'S_35163':{'text':'As of: ','DE':'Ab: ','stringKey':35163,'ES':'A partir de: ','FR':'À partir de: '},'S_35164':{'text':'Hide Zero Amounts','DE':'NullBeträge ausblenden','stringKey':35164,'ES':'Ocultar importes cero','FR':'Masquer zéro montant'},'S_35166':{'text':'Class: ','DE':'Klasse: ','stringKey':35166,'ES':'Clase: ','FR':'Classe: '}}")

        ' When initReport fails, the response already held by the base class is returned and no
        ' data is read.
        If Not initReport(request, False) Then Return response

        Me.reportName = "FinancialTrialBalance"
        rpt = New rptGLTrailBalance
        ' getData must run before the condition lines are built: for IsPlatinum requests it
        ' rewrites comma-separated company and class keys into pipe-separated ones, and the
        ' Split("|") calls below depend on that.
        dt = getData()
        If d.Populated Then 'no data
            ' Only scheduled runs (calendarReportKey above 0) are capped. A scheduled run
            ' returning 5001 rows gets the error and no conditions or data source, and because an
            ' error now exists runReport is skipped; an interactive run of the same size is built
            ' normally.
            If u.OverrideNull(calendarReportKey, 0) > 0 And dt.Rows.Count > 5000 Then 'catch for scheduler reports to exceed line limit
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.")
            Else
                ' The date is formatted with the request's culture before it becomes the As of
                ' condition.
                If u.OverrideBlank(parms("AsOfDate")).Length > 0 Then addCondition("|35163|As of: |" & u.FormatDate(parms("AsOfDate"), culture, 0), 100)
                If u.OverrideBlank(parms("GLCompanyKeys")).Length > 0 Then
                    Dim glCompanies() As String = u.OverrideBlank(parms("GLCompanyKeys")).Split("|")
                    Dim glStr As String = ""
                    ' The label follows the key count: "3|7" gives "Companies: " followed by the
                    ' names for 3 and 7 joined by ", ", while "3" gives "Company: " and one name.
                    If glCompanies.Length = 1 Then
                        glStr = "Company: "
                    Else
                        glStr = "Companies: "
                    End If

                    For i As Integer = 0 To glCompanies.Length - 1
                        glStr &= f.GetGLCompanyName(glCompanies(i))
                        If i < glCompanies.Length - 1 Then
                            glStr &= ", "
                        End If
                    Next
                    If glStr.Length > 0 Then addCondition(glStr, 100)
                End If
                ' Classes follow the same pattern as companies, with names from f.GetClassName.
                If u.OverrideBlank(parms("ClassKeys")).Length > 0 Then
                    Dim classes() As String = u.OverrideBlank(parms("ClassKeys")).Split("|")
                    Dim classString As String = ""
                    If classes.Length = 1 Then
                        classString = "Class: "
                    Else
                        classString = "Classes: "
                    End If

                    For i As Integer = 0 To classes.Length - 1
                        classString &= f.GetClassName(classes(i))
                        If i < classes.Length - 1 Then
                            classString &= ", "
                        End If
                    Next
                    If classString.Length > 0 Then addCondition(classString, 100)
                End If
                ' HideZero must equal exactly 1 to add its condition, while CashBasis is added for
                ' any value above 0; getData applies the same two tests to the row filter and the
                ' @CashBasis parameter.
                If u.OverrideBlank(parms("HideZero"), 0, "") = 1 Then addCondition("|35164|Hide Zero Amounts|", 100)
                If u.OverrideBlank(parms("CashBasis"), 0, "") > 0 Then addCondition("|35165|Cash Basis|", 100)
                ' Conditions and rows are attached only on this branch, so a run with no rows or
                ' one over the scheduler limit has neither.
                rpt.conditions = conditions
                rpt.DataSource = dt
            End If

        End If

        ' Errors raised in getData, such as No Data Found or a caught exception message, also stop
        ' the render here; setResponse is returned either way.
        If Not errorsExist Then runReport()
        Return setResponse()
    End Function

    ''' <summary>
    ''' Data-only entry point that returns the same filtered rows run would print, as a table named
    ''' "table", without building conditions or rendering.
    ''' </summary>
    Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        addTable(getData(), "table")
        Return setResponse()
    End Function

    Private Function getData() As DataTable
        Dim strFilter As String = "", revaluerates As Array
        Dim sqlStmt As String

        ' Each element of RevalueRates is indexed by "CurrencyID", "PreviousRate" and
        ' "CurrentRate" below and becomes one row of #revaluerate; if the value is Nothing, the
        ' For Each throws and the catch records the message.
        revaluerates = parms("RevalueRates")
        '------------------------------------------------------------------------------------------------
        'Convert Platinum Financial Report Params
        '------------------------------------------------------------------------------------------------
        Dim runInGLCHomeCurrency As Long = u.OverrideBlank(parms("RunInGLCHomeCurrency"), 0)
        Try
            ' IsPlatinum requests send keys separated by commas. They are rewritten in parms to
            ' use pipes, so "3,7" becomes "3|7", because both the temp-table inserts here and the
            ' condition lines in run split on "|".
            If u.OverrideBlank(parms("IsPlatinum"), False) Then
                If u.OverrideBlank(parms("GLCompanyKeys")).Length > 0 Then parms("GLCompanyKeys") = u.OverrideBlank(parms("GLCompanyKeys")).Replace(",", "|")
                If u.OverrideBlank(parms("ClassKeys")).Length > 0 Then parms("ClassKeys") = u.OverrideBlank(parms("ClassKeys")).Replace(",", "|")
            End If

            ' Tables prefixed with # exist only for the database session that created them, so the
            ' connection is kept open from here through the stored procedure call.
            ' AutoCloseConnection is set back to True after the Try, so this also happens on the
            ' error path.
            d.AutoCloseConnection = False
            ' The table is created even when no companies were chosen, in which case it stays
            ' empty. A key that CLng cannot convert throws, and a repeated key violates the
            ' primary key.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys(GLCompanyKey int NOT NULL PRIMARY KEY)", True)
            If u.OverrideBlank(parms("GLCompanyKeys")).Length > 0 Then
                Dim keys() As String = u.OverrideBlank(parms("GLCompanyKeys")).Split("|")
                For Each key As String In keys
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO #GLCompanyKeys VALUES(" & CLng(key) & ")", True) ' just need primary keys
                Next
            End If

            ' #ClassKeys follows the same rules as #GLCompanyKeys.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys(ClassKey int NOT NULL PRIMARY KEY)", True)
            If u.OverrideBlank(parms("ClassKeys")).Length > 0 Then
                Dim keys() As String = u.OverrideBlank(parms("ClassKeys")).Split("|")
                For Each key As String In keys
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO #ClassKeys VALUES(" & CLng(key) & ")", True) ' just need primary keys
                Next
            End If


            '------------------------------------------------------------------------------------------------
            'Use Alternate Currency Rate
            '------------------------------------------------------------------------------------------------

            Dim row As Object
            Dim currencyID As String, PreviousRate As Double, CurrentRate As Double
            ' decimal(24,7) keeps seven decimal places, matching the 7 given to u.OverrideBlank
            ' when each rate is read.
            sqlStmt = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sqlStmt, True)

            For Each row In revaluerates
                ' The 1.0 argument is the fallback for a blank rate, so a currency sent without
                ' figures is inserted with both rates at 1.0.
                PreviousRate = u.OverrideBlank(row("PreviousRate"), 1.0, "", 7)
                CurrentRate = u.OverrideBlank(row("CurrentRate"), 1.0, "", 7)
                currencyID = u.OverrideBlank(row("CurrencyID"), "")
                sqlStmt = "insert #revaluerate (CurrencyID , PreviousRate, CurrentRate) values ( "
                ' Single quotes are doubled so an ID such as A'B stays one SQL string literal.
                sqlStmt &= "'" & currencyID.Replace("'", "''") & "'"
                ' InvariantCulture keeps a period as the decimal point. Under a German culture
                ' 1.25 would print as 1,25, which the INSERT would read as two values.
                sqlStmt &= ", " & PreviousRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sqlStmt &= ", " & CurrentRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sqlStmt &= ")"
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sqlStmt, True)
            Next

            ' Parameters are cleared so that none left over from the inserts reach the stored
            ' procedure.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@AsOfDate", SqlDbType.DateTime, u.DBValue(parms("AsOfDate")))
            d.AddParameter("@CashBasis", SqlDbType.Int, u.OverrideBlank(parms("CashBasis"), 0, ""))
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            d.AddParameter("@RunInGLCHomeCurrency", runInGLCHomeCurrency, 0)
            dv = d.ExecuteDataView("spRptGLTrialBalance")

            If Not d.Populated Then
                appendError("No Data Found")
            Else
                'get rid of zeroed out accounts
                If u.OverrideBlank(parms("HideZero"), 0, "") = 1 Then
                    ' With HideZero = 1, any account whose debit minus credit is zero is dropped,
                    ' active or not; otherwise only accounts that are both zero and inactive are
                    ' dropped. For example, an active account with Debit 100 and Credit 100 is
                    ' hidden only when HideZero is 1. ISNULL counts a missing side as 0.
                    strFilter = "(ISNULL(Debit, 0) - ISNULL(Credit, 0)) <> 0"
                Else
                    strFilter = "NOT ((ISNULL(Debit, 0) - ISNULL(Credit, 0)) = 0 AND Active = 0)"
                End If
                dv.RowFilter = strFilter


                ' The filter can empty a populated view, and that case is reported as No Data
                ' Found just like an empty result.
                If dv.Count = 0 Then
                    appendError("No Data Found")
                End If

            End If
            ' ToTable copies only the rows that pass the filter, so both run and the data endpoint
            ' receive the filtered set.
            dt = dv.ToTable
        Catch ex As Exception
            appendError(ex.Message)
        End Try

        d.AutoCloseConnection = True
        Return dt
    End Function


    ''' <summary>
    ''' Returns the text from f.getGoogleFinancialsQueryString for "gettrialbalance", passing the
    ''' request's Criteria unchanged.
    ''' </summary>
    Public Function getGoogleString(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response


        Dim f As New GALTEVIO.Framework.Functions

        data.Add("QueryString", f.getGoogleFinancialsQueryString(userKey, "gettrialbalance", parms("Criteria"), 0))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds a Power Query (M) expression that posts the chosen criteria as JSON to the site's
    ''' reports API and shapes the reply into a table of AccountNumber, AccountName, Debit, Credit
    ''' and AsOfDate. The text is returned under QueryString; it is not run here.
    ''' </summary>
    Public Function getExcelString(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim asOfDate As String = u.OverrideBlank(parms("Criteria")("AsOfDate"))
        Dim companies As String = ""
        Dim classes As String = ""
        ' When the top-level HideZeroAccounts and UseCashBasisAccountType values are given, they
        ' take precedence over the Criteria values.
        Dim hideZero As String = u.OverrideBlank(parms("HideZeroAccounts"), u.OverrideBlank(parms("Criteria")("HideZero")))
        Dim cashBasis As String = u.OverrideBlank(parms("UseCashBasisAccountType"), u.OverrideBlank(parms("Criteria")("CashBasis")))


        'Sets up paths to use with String below

        Dim nl As String = vbCrLf
        Const dblQ As String = """"
        ' dblE closes a quoted value and the bracket of the Headers record in one step.
        Const dblE As String = dblQ & "]"

        Dim qString As String = "let " & nl

        ' The URL is built from the PublicSiteAddress setting, so the expression targets whichever
        ' site is configured.
        Dim pathTo As String = u.GetAppSetting("PublicSiteAddress") & "/api/beta1/reports"

        qString = qString & "Source = Json.Document(Web.Contents(" & dblQ & pathTo & dblQ & "," & nl

        Dim f As New GALTEVIO.Framework.Functions
        Dim userRow As DataRow = f.GetUserRow(userKey)

        ' The API looks GL companies and classes up by name, with "|" between names.
        For Each key As String In u.OverrideBlank(parms("Criteria")("GLCompanyKeys")).Split(New Char() {"|"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            ' Keys are split on both "|" and ",", with empty entries removed, so "3,7|" yields 3
            ' and 7 whichever separator the criteria used.
            companies &= If(companies.Length > 0, "|", "") & f.GetGLCompanyName(CLng(key))
        Next
        For Each key As String In u.OverrideBlank(parms("Criteria")("ClassKeys")).Split(New Char() {"|"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            d.RemoveParameters()
            d.AddParameter("@ClassKey", SqlDbType.Int, CLng(key))
            ' A class whose sptClassGet lookup comes back unpopulated is skipped, so no empty name
            ' lands between pipes.
            Dim classRow As DataRow = d.ExecuteDataRow("sptClassGet")
            If d.Populated Then classes &= If(classes.Length > 0, "|", "") & u.OverrideNull(classRow("ClassName"))
        Next

        ' A missing token records an error, but the expression is still built and returned with
        ' whatever token values the row holds.
        If u.OverrideBlank(userRow("PublicUserToken"), "") = "" Or u.OverrideBlank(userRow("APIAccessToken"), "") = "" Then
            Me.appendError("|0|The API user and company tokens must both be created|")
        End If

        Dim HDRString As String = "[Headers=[#" + dblQ + "Content-Type" + dblQ + "=" + dblQ + "application/json" + dblQ + ", UserToken = " + dblQ + userRow("PublicUserToken") + dblQ + ", APIAccessToken = " + dblQ + userRow("APIAccessToken") + dblE + "," + nl
        qString = qString & HDRString

        Dim JSONString As String = ""
        JSONString = "Content = Json.FromValue([" & nl
        JSONString = JSONString & "reportId = " & dblQ & "TB" & dblQ & ", " & nl
        ' The date, company names and class names are placed between double quotes as they stand,
        ' so they reach the expression as text literals.
        JSONString = JSONString & "searchCriteria = [asOfDate=" & dblQ & asOfDate & dblQ & ", glCompanies=" & dblQ & companies & dblQ & ", class=" & dblQ & classes & dblQ & "], " & nl

        JSONString = JSONString & "displayOptions = [hideZero=" & dblQ & hideZero & dblQ & ", cashBasis=" & dblQ & cashBasis & dblQ & "] " & nl
        ' The "])" closes the JSON record and Json.FromValue; the next line's "]))" closes the
        ' options record opened in the header text, then Web.Contents and Json.Document, ending
        ' the Source step.
        JSONString = JSONString & "    ])" & nl
        JSONString = JSONString & "    ]))," & nl


        qString = qString & JSONString

        Dim qPartTwo As String = ""
        '        The search criteria can vary, but the functionality to implement on your end is the same as above assuming the user's search criteria is on the spreadsheet. 
        'For example, in the beginning of my query, I have an editable field like this: " + glCompanies + " and " + classes + ". 
        'The label glCompanies follows the API schema for Trial Balance search criteria. Since there can be 1 or more companies selected, there will be more than one glCompanies key. I overwrite end the glCompanies variable 
        'in my code to be all of the glCompany keys associated with that company name, separated by | for a match in our database.


        qPartTwo = qPartTwo & " data = Source[data], " & nl
        ' The reply is read as a data record whose success field is a list of account records.
        ' Each record is expanded into four columns, tagged with the requested as-of date, and
        ' renamed.
        qPartTwo = qPartTwo & "   success = data[success], " & nl
        qPartTwo = qPartTwo & "   #" & dblQ & "Converted to Table" & dblQ & " = Table.FromList(success, Splitter.SplitByNothing(), null, null, ExtraValues.Error)," & nl
        qPartTwo = qPartTwo & "    #" & dblQ & "Expanded Column1" & dblQ & " = Table.ExpandRecordColumn(#" & dblQ & "Converted to Table" & dblQ & ", " & dblQ & "Column1" & dblQ & ", {" & dblQ & "accountNumber" & dblQ & ", " & dblQ & "accountName" & dblQ & ", " & dblQ & "debit" & dblQ & ", " & dblQ & "credit" & dblQ & "}, {" & dblQ & "Column1.accountNumber" & dblQ & ", " & dblQ & "Column1.accountName" & dblQ & ", " & dblQ & "Column1.debit" & dblQ & ", " & dblQ & "Column1.credit" & dblQ & " })," & nl
        qPartTwo = qPartTwo & "    #" & dblQ & "Added Custom" & dblQ & " = Table.AddColumn(#" & dblQ & "Expanded Column1" & dblQ & ", " & dblQ & "AsOfDate" & dblQ & ", each " & dblQ & asOfDate & dblQ & ")," & nl
        qPartTwo = qPartTwo & "    #" & dblQ & "Renamed Columns" & dblQ & " = Table.RenameColumns(#" & dblQ & "Added Custom" & dblQ & ",{{" & dblQ & "Column1.accountNumber" & dblQ & ", " & dblQ & "AccountNumber" & dblQ & "}, {" & dblQ & "Column1.accountName" & dblQ & ", " & dblQ & "AccountName" & dblQ & "}, {" & dblQ & "Column1.debit" & dblQ & ", " & dblQ & "Debit" & dblQ & "}, {" & dblQ & "Column1.credit" & dblQ & ", " & dblQ & "Credit" & dblQ & "}})" & nl
        ' The let expression returns its last step, the renamed table.
        qPartTwo = qPartTwo & "in" & nl
        qPartTwo = qPartTwo & "    #" & dblQ & "Renamed Columns" & dblQ & nl

        qString = qString & qPartTwo

        data.Add("QueryString", qString)

        Return setResponse()
    End Function

    Public Function loadModule(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        ' packageSetup runs only while loaded("loaded") is false, so it is skipped once the module
        ' has been loaded.
        If Not loaded("loaded") Then packageSetup(data, "", "adminUserSettings", "FirstMonth", "financialTB")
        Return setResponse()
    End Function
End Class

End Namespace
