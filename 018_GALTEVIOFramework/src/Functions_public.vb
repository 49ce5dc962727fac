' Builds request strings for spreadsheet and payment integrations and loads project timeline rows.
' getGoogleBillableHourQueryString turns a parameter object into an =ImportData formula aimed at
' the googleFinancials service page, while getExcelSearchCriteria and getExcelDisplayOptions turn
' parameters into bracketed name="value" clauses. getProjectTimelines fills a session temp table
' with project keys on one held-open connection and joins tasks to timeline segments.
' vPaymentGetAuthToken and the two vPaymentPost overloads assemble a pipe-delimited message,
' encrypt it into a query string, log the request, send it over HTTP GET, log the reply and wrap
' the parsed JSON. getReportApiLimit scales a row limit by column count.
Imports GALTEVIO.Global
Imports com.TheSilentGroup.Fluorine
Imports PreMailer.Net
Imports System.Net.Mime.MediaTypeNames
Imports nsoftware.IPWorksSSL
Imports Google
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports Google.GData
Imports GALTEVIO.Framework.Enumerations
Imports System.Web
Imports nsoftware.InPayWeb

Partial Public Class Functions


#Region "Google Integration"


    ''' <summary>
    ''' This function calls our Net Services to pull in the data from Google Sheets and insert into Excel
    ''' </summary>
    Public Function getGoogleBillableHourQueryString(ByVal UserKey As Long, ByVal Action As String, ByVal Parms As ASObject, Optional ByVal CompanyKey As Long = 0) As String

        ' Returns an empty string, not a formula, when Action is blank or the user key is not
        ' positive, so callers must treat "" as no formula.
        If u.OverrideBlank(Action).Length = 0 Or UserKey <= 0 Then Return ""

        ' With no company passed, the company key is read from the user's session record; if that
        ' still leaves zero, no CompanyKey pair is added further down.
        If CompanyKey = 0 Then
            Dim scompany As New DBSession
            scompany.Load("user", UserKey, False)
            CompanyKey = scompany.CompanyKey
        End If

        'we will need an public user token for our Net Services pages
        Dim r As DataRow = GetUserRow(UserKey)
        Dim PublicUserToken As String = u.OverrideBlank(r("PublicUserToken"))
        Dim APIAccessToken As String = u.OverrideBlank(r("APIAccessToken"))
        ' Only the two tokens from the user row go through Uri.EscapeDataString; every other value
        ' below is appended as it arrives, after pipe-separated key lists are turned into
        ' comma-separated ones.
        Dim strQry As String = u.AppUrl & "/Services/googleFinancials.aspx?APIAccessToken=" & Uri.EscapeDataString(APIAccessToken) & "&UserToken=" & Uri.EscapeDataString(PublicUserToken)
        Dim sp As String = "Action=" & u.OverrideBlank(Action)

        ' Other Params
        Dim OfficeKeys As String = u.OverrideBlank(Parms("OfficeKeys")).Replace("|", ",")
        Dim DepartmentKeys As String = u.OverrideBlank(Parms("DepartmentKeys")).Replace("|", ",")
        Dim ParentClientKey As String = u.OverrideBlank(Parms("ParentClientKey"))
        Dim ClientKey As String = u.OverrideBlank(Parms("ClientKey"))
        Dim TeamKeys As String = u.OverrideBlank(Parms("TeamKeys")).Replace("|", ",")
        Dim ClientDivisionKey As String = u.OverrideBlank(Parms("ClientDivisionKey"))
        Dim ClientProductKey As String = u.OverrideBlank(Parms("ClientProductKey"))
        Dim StartingYear As Short = u.OverrideBlank(Parms("StartingYear"), 1900, "")
        Dim IncludeNonBillable As Short = u.OverrideBlank(Parms("IncludeNonBillable"), 0, "")
        Dim LaborBudgetKey As String = u.OverrideBlank(Parms("LaborBudgetKey"), 0, "")
        Dim GLCompanyKeys As String = u.OverrideBlank(Parms("GLCompanyKeys")).Replace("|", ",")
        Dim UserKeys As String = u.OverrideBlank(Parms("UserKeys")).Replace("|", ",")
        Dim SumBy1 As String = u.OverrideBlank(Parms("SumBy1"), 12, "")
        Dim ActiveOnly As Short = u.OverrideBlank(Parms("ActiveOnly"), 0, "")
        Dim SuppressZeroRows As Integer = u.OverrideBlank(Parms("SuppressZeroRows"), 0, "")
        Dim ExcludeContractor As Short = u.OverrideBlank(Parms("ExcludeContractor"), 0, "")
        Dim StartingMonth As Integer = u.OverrideBlank(Parms("StartingMonth"), 0, "")
        Dim NumberOfMonths As Integer = u.OverrideBlank(Parms("NumberOfMonths"), 0, "")
        Dim YTDLastMonth As Short = u.OverrideBlank(Parms("YTDLastMonth"), 0, "")
        Dim IsStaffInGroup As Short = 0
        SumBy1 = u.OverrideBlank(Parms("SumBy1"), 0, "")
        Dim GroupBy1 As Integer = u.OverrideBlank(Parms("GroupBy1"), 0, "")
        Dim GroupBy2 As Integer = u.OverrideBlank(Parms("GroupBy2"), 0, "")
        Dim GroupBy3 As Integer = u.OverrideBlank(Parms("GroupBy3"), 0, "")

        ' Each optional pair is appended only when its value is non-empty or positive; for example
        ' Action "Hours", CompanyKey 5 and OfficeKeys "1|2" give sp =
        ' "Action=Hours&CompanyKey=5&OfficeKeys=1,2".
        If CompanyKey > 0 Then sp &= "&CompanyKey=" & CompanyKey.ToString
        If ClientKey.Length > 0 Then sp &= "&ClientKey=" & ClientKey
        If OfficeKeys.Length > 0 Then sp &= "&OfficeKeys=" & OfficeKeys
        If UserKeys.Length > 0 Then sp &= "&UserKeys=" & UserKeys
        If DepartmentKeys.Length > 0 Then sp &= "&DepartmentKeys=" & DepartmentKeys
        If TeamKeys.Length > 0 Then sp &= "&TeamKeys=" & TeamKeys
        If GLCompanyKeys.Length > 0 Then sp &= "&GLCompanyKeys=" & GLCompanyKeys
        If ClientDivisionKey.Length > 0 Then sp &= "&ClientDivisionKey=" & ClientDivisionKey
        If ClientProductKey.Length > 0 Then sp &= "&ClientProductKey=" & ClientProductKey
        If LaborBudgetKey > 0 Then sp &= "&LaborBudgetKey=" & LaborBudgetKey
        If StartingYear > 0 Then sp &= "&StartingYear=" & StartingYear
        If StartingMonth > 0 Then sp &= "&StartingMonth=" & StartingMonth
        If NumberOfMonths > 0 Then sp &= "&NumberOfMonths=" & NumberOfMonths
        If IncludeNonBillable > 0 Then sp &= "&IncludeNonBillable=" & IncludeNonBillable
        If ActiveOnly > 0 Then sp &= "&ActiveOnly=" & ActiveOnly
        If ParentClientKey.Length > 0 Then sp &= "&ParentClientKey=" & ParentClientKey
        If SuppressZeroRows > 0 Then sp &= "&SuppressZeroRows=" & SuppressZeroRows
        If GroupBy1 > 0 Then sp &= "&GroupBy1=" & GroupBy1
        If GroupBy2 > 0 Then sp &= "&GroupBy2=" & GroupBy2
        If GroupBy3 > 0 Then sp &= "&GroupBy3=" & GroupBy3
        ' The value read as SumBy1 is sent under the query name SumByMonth.
        If SumBy1 > 0 Then sp &= "&SumByMonth=" & SumBy1.ToString
        If IsStaffInGroup > 0 Then sp &= "&IsStaffInGroup=" & IsStaffInGroup.ToString
        If ExcludeContractor > 0 Then sp &= "&ExcludeContractor=" & ExcludeContractor.ToString
        If YTDLastMonth > 0 Then sp &= "&YTDLastMonth=" & YTDLastMonth

        ' sp always starts with "Action=", so this prefix joins it to the UserToken pair already
        ' ending strQry.
        If sp.Length > 0 Then sp = "&" & sp

        ' Each doubled quote emits one literal quote, giving e.g.
        ' =ImportData("<AppUrl>/Services/googleFinancials.aspx?APIAccessToken=...&UserToken=...&Action=Hours&CompanyKey=5")
        ' for the spreadsheet to evaluate.
        Return "=ImportData(""" & strQry & sp & """)"

    End Function

    ''' <summary>
    ''' Builds the searchCriteria clause as comma-separated name="value" pairs inside square
    ''' brackets, turning numeric Range and OneColumnPer codes into layout names and deriving date
    ''' ranges for the Monthly and Budget layouts; for Range 5 a plain message is returned instead
    ''' of a clause.
    ''' </summary>
    Public Function getExcelSearchCriteria(ByVal Parms As ASObject, Optional ByVal useBalanceDate As Boolean = False) As String

        Dim result As String = " searchCriteria = [ "

        'this is redundant but still make sure we have all of the parameters...
        Dim AsOfDate As String = u.OverrideBlank(Parms("AsOfDate"))
        Dim ComparativeAsOfDate As String = u.OverrideBlank(Parms("ComparativeAsOfDate"))
        Dim GLCompanyKeys As String = u.OverrideBlank(Parms("GLCompanyKeys")).Replace("|", ",")
        Dim OfficeKeys As String = u.OverrideBlank(Parms("OfficeKeys")).Replace("|", ",")
        Dim ClassKeys As String = u.OverrideBlank(Parms("ClassKeys")).Replace("|", ",")
        Dim DepartmentKeys As String = u.OverrideBlank(Parms("DepartmentKeys")).Replace("|", ",")
        Dim OneColumnPer As String = u.OverrideBlank(Parms("OneColumnPer"))
        Dim StartDate As String = u.OverrideBlank(Parms("StartDate"))
        Dim EndDate As String = u.OverrideBlank(Parms("EndDate"))
        Dim StartDateList As String = u.OverrideBlank(Parms("StartDateList"))
        Dim EndDateList As String = u.OverrideBlank(Parms("EndDateList"))
        Dim UseCashBasis As String = u.OverrideBlank(Parms("UseCashBasisAccountType"), u.OverrideBlank(Parms("CashBasis")))
        Dim CashBasisLegacy As String = u.OverrideBlank(Parms("CashBasisLegacy"))

        'new valid layouts: SingleRange, Comparative, Monthly,Budget,Custom
        Dim rangeValue As String = u.OverrideBlank(Parms("Range"))
        Dim BudgetYear As String = u.OverrideBlank(Parms("BudgetYear"))
        Dim BudgetMonth As String = u.OverrideBlank(Parms("BudgetMonth"))
        Dim GLBudgetKey As String = u.OverrideBlank(Parms("GLBudgetKey"))
        Dim startMonth As Byte = u.OverrideBlank(Parms("StartingMonthKey"), 1, "")
        Dim startYear As Integer = u.OverrideBlank(Parms("Year"), 1900, "")
        Dim monthCount As Byte = u.OverrideBlank(Parms("MonthCount"), 12, "")
        ' Range codes: 1 SingleRange (dates from SingleStartDate/SingleEndDate, comparative date
        ' dropped), 2 Comparative, 3 Monthly, 4 Budget, 5 Custom; any other non-blank text is kept
        ' as is and sent as displayMode.
        Select Case u.OverrideBlank(rangeValue, 0, "")
            Case 1  'SingleMonth
                rangeValue = "SingleRange"
                StartDate = u.OverrideBlank(Parms("SingleStartDate"))
                EndDate = u.OverrideBlank(Parms("SingleEndDate"))
                ComparativeAsOfDate = ""
            Case 2  'Comparative
                rangeValue = "Comparative"
            Case 3  'Monthly
                rangeValue = "Monthly"
                ' end date list and start date list are required params for monthly layout
                If StartDateList.Length = 0 Then

                    'start with first day of starting month
                    For i As Byte = 1 To monthCount
                        ' The comma goes before every entry after the first, so the two lists stay
                        ' aligned entry for entry.
                        If StartDateList.Length > 0 Then
                            StartDateList &= ","
                            EndDateList &= ","
                        End If
                        ' Months are zero-padded to two digits; e.g. StartingMonthKey 11, Year Y
                        ' and MonthCount 3 give StartDateList "Y-11-01,Y-12-01," followed by
                        ' January 1 of year Y+1 after the December rollover.
                        StartDateList &= startYear.ToString & "-" & IIf(startMonth.ToString.Length = 1, "0" & startMonth.ToString, startMonth.ToString) & "-01"
                        ' Each end date uses the same year and month as its start date with the
                        ' day from u.LastDayOfMonth, so both lists always have the same number of
                        ' entries.
                        EndDateList &= startYear.ToString & "-" & IIf(startMonth.ToString.Length = 1, "0" & startMonth.ToString, startMonth.ToString) & "-" & u.LastDayOfMonth(startMonth, startYear)
                        startMonth += 1
                        ' Stepping past December resets the month to 1 and advances the year, so a
                        ' generated range may span two or more years.
                        If startMonth > 12 Then
                            startMonth = 1
                            startYear += 1
                        End If
                    Next

                End If

            Case 4  'Budget
                rangeValue = "Budget"
                ' A positive BudgetMonth gives a one-month range in M/D/Y text, e.g. month 2 gives
                ' 2/1/Y to 2/N/Y with N from Date.DaysInMonth for that year; otherwise the range
                ' is the whole year, 1/1/Y to 12/31/Y, with the current year passed as the
                ' fallback for BudgetYear.
                If CInt(u.OverrideBlank(BudgetMonth, -1, "")) > 0 Then
                    StartDate = BudgetMonth & "/1/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                    EndDate = BudgetMonth & "/" & Date.DaysInMonth(u.OverrideBlank(BudgetYear, Now.Year.ToString), BudgetMonth).ToString & "/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                Else
                    StartDate = "1/1/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                    EndDate = "12/31/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                End If
            Case 5  'Custom
                ' Returned in place of the clause, so callers receive this message text rather
                ' than searchCriteria.
                Return "Custom Layouts not supported"
        End Select

        'new valid layouts: Company, Office, Department, Class
        Select Case u.OverrideBlank(OneColumnPer, 0, "")
            ' OneColumnPer codes 1 to 4 map to Company, Office, Class and Department; any other
            ' value, blank included, clears it so no oneColumnPer pair is written.
            Case 1
                OneColumnPer = "Company"
            Case 2
                OneColumnPer = "Office"
            Case 3
                OneColumnPer = "Class"
            Case 4
                OneColumnPer = "Department"
            Case Else
                OneColumnPer = ""
        End Select

        ' useBalanceDate only changes the name under which AsOfDate is sent, balanceDate or
        ' asOfDate; both pass through u.getSQLDate.
        If useBalanceDate Then
            If AsOfDate.Length > 0 Then result += "balanceDate=""" & u.getSQLDate(AsOfDate, False) & """, "
        Else
            If AsOfDate.Length > 0 Then result += "asOfDate=""" & u.getSQLDate(AsOfDate, False) & """, "
        End If


        ' Pairs are written in this fixed order, each only when non-empty, and each ends with ", "
        ' so the final separator can be cut afterwards.
        If ComparativeAsOfDate.Length > 0 Then result += "comparativeBalanceDate=""" & u.getSQLDate(ComparativeAsOfDate, False) & """, "
        If GLCompanyKeys.Length > 0 Then result += "gLCompanyKeys=""" & GLCompanyKeys & """, "
        If OfficeKeys.Length > 0 Then result += "officeKeys=""" & OfficeKeys & """, "
        If ClassKeys.Length > 0 Then result += "classKeys=""" & ClassKeys & """, "
        If DepartmentKeys.Length > 0 Then result += "departmentKeys=""" & DepartmentKeys & """, "
        If rangeValue.Length > 0 Then result += "displayMode=""" & rangeValue & """, "
        If OneColumnPer.Length > 0 Then result += "oneColumnPer=""" & OneColumnPer & """, "
        If StartDate.Length > 0 Then result += "startDate=""" & StartDate & """, "
        If EndDate.Length > 0 Then result += "endDate=""" & EndDate & """, "
        If StartDateList.Length > 0 Then result += "startDateList=""" & StartDateList & """, "
        If EndDateList.Length > 0 Then result += "endDateList=""" & EndDateList & """, "
        If BudgetMonth.Length > 0 Then result += "budgetMonth=""" & BudgetMonth & """, "
        If BudgetYear.Length > 0 Then result += "budgetYear=""" & BudgetYear & """, "
        If GLBudgetKey.Length > 0 Then result += "gLBudgetKey=""" & GLBudgetKey & """, "
        If CashBasisLegacy.Length > 0 Then result += "cashBasisLegacy=""" & CashBasisLegacy & """, "

        If result.Length > 0 Then
            ' Cuts the ", " after the last pair and closes the bracket, leaving a trailing comma
            ' after the clause.
            result = result.Substring(0, result.Length - 2)
            result += " ], "
        End If

        Return result

    End Function

    ''' <summary>
    ''' Builds the displayOptions clause in the same bracketed name="value" form, but it ends with "
    ''' ] " and no comma; where OverrideBlank has a second parameter lookup, it names an alternate
    ''' key such as HideZero for HideZeroAccounts.
    ''' </summary>
    Public Function getExcelDisplayOptions(ByVal Parms As ASObject) As String

        Dim result As String = " displayOptions = [ "

        ' Parms from excel
        Dim Basis As String = u.OverrideBlank(Parms("Basis"))
        Dim UseCashBasis As String = u.OverrideBlank(Parms("UseCashBasisAccountType"), u.OverrideBlank(Parms("CashBasis")))
        Dim CashBasisLegacy As String = u.OverrideBlank(Parms("CashBasisLegacy"))
        Dim HideZeroAccounts As String = u.OverrideBlank(Parms("HideZeroAccounts"), u.OverrideBlank(Parms("HideZero")))
        Dim HideSubAccounts As String = u.OverrideBlank(Parms("HideSubAccounts"), u.OverrideBlank(Parms("HideSub")))
        Dim ShowGLAccountNumber As String = u.OverrideBlank(Parms("ShowGLAccountNumber"), u.OverrideBlank(Parms("ShowGLAccountNumber")))
        ' ShowEBITDA is given the literal "0" as its second argument rather than another parameter
        ' name.
        Dim ShowEBITDA As String = u.OverrideBlank(Parms("ShowEBITDA"), "0")
        Dim pctCalc As String = u.OverrideBlank(Parms("PctCalc"))
        Dim Range As String = u.OverrideBlank(Parms("Range"))


        If Basis.Length > 0 Then result += "basis=""" & Basis & """, "
        If UseCashBasis.Length > 0 Then result += "useCashBasis=""" & UseCashBasis & """, "
        If CashBasisLegacy.Length > 0 Then result += "cashBasisLegacy=""" & CashBasisLegacy & """, "
        If HideZeroAccounts.Length > 0 Then result += "hideZeroAccounts=""" & HideZeroAccounts & """, "
        If HideSubAccounts.Length > 0 Then result += "hideSubAccounts=""" & HideSubAccounts & """, "
        If ShowGLAccountNumber.Length > 0 Then result += "showGLAccountNumber=""" & ShowGLAccountNumber & """, "
        If ShowEBITDA.Length > 0 Then result += "showEBITDA=""" & ShowEBITDA & """, "
        If pctCalc.Length > 0 Then result += "pctCalc=""" & pctCalc & """, "

        ' Drops the ", " after the last option before the closing bracket is added.
        If result.Length > 0 Then result = result.Substring(0, result.Length - 2)
        result += " ] "
        Return result
    End Function

#End Region

#Region "Projects - Gantt"

    ''' <summary>
    ''' Returns timeline-segment tasks for a comma-separated list of project keys, joined through a
    ''' temp table rather than an inline list.
    ''' </summary>
    Public Function getProjectTimelines(ByVal projectKeys As String) As DataTable

        'Once we have the tasks loaded, pull in the "timeline" level items for those tasks within our project
        'we will add these to the grid via javascript
        Dim parms As String = "-1" & If(u.OverrideBlank(projectKeys).Length > 0, "," & u.OverrideBlank(projectKeys), "")

        'create temp keys table for query
        d.AutoCloseConnection = False
        ' The key list always starts with -1, so blank projectKeys still yields one row; a # temp
        ' table lives only for its SQL Server session, so AutoCloseConnection stays False from
        ' creation through the final query and is restored afterwards.
        Dim ts As String = "CREATE TABLE #TmpProjKeys (ProjectKey int not null)"
        d.ExecNonQuery(CommandType.Text, ts, True)
        Dim arKeys As Array = parms.Split(",")
        For Each p In arKeys
            ' CLng turns each key into a number before it is written into the insert text; a
            ' non-numeric entry raises a conversion exception.
            ts = "insert into #TmpProjKeys (ProjectKey) values (" & CLng(p) & ")"
            d.ExecNonQuery(CommandType.Text, ts, True)
        Next

        'Query for all timelines
        ts = "Select 2 as TaskType, t.ProjectKey, t.TaskKey, t.TaskID, t.TaskName, t.PlanStart, t.PlanComplete, t.PlanDuration, t.PercComp, ISNULL(t.TimelineSegmentDisplayName, ts.DisplayName) as DisplayName, ISNULL(t.TimelineSegmentDisplayName, ts.SegmentName) as SegmentName, ts.SegmentColor AS TaskColor, t.ProjectOrder, ts.Description as SegmentDescription from tTask t (nolock) inner join tTimelineSegment ts (nolock) ON t.TimelineSegmentKey = ts.TimelineSegmentKey inner join #TmpProjKeys tmp (nolock) ON t.ProjectKey = tmp.ProjectKey Order By t.ProjectKey, t.PlanStart, t.ProjectOrder"
        ' Each row is tagged TaskType 2 and takes its display and segment names from the task's
        ' TimelineSegmentDisplayName when set, else from the segment; rows come back ordered by
        ' project, planned start and project order.
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, ts)
        d.AutoCloseConnection = True

        Return dt

    End Function

#End Region

#Region "vPayment Process"

    ''' <summary>
    ''' Requests a vCard auth token: UserID and Password travel as message parameters, and
    ''' vPaymentPost also uses UserID as the card pool ID inside the timestamp field.
    ''' </summary>
    Public Function vPaymentGetAuthToken(ByVal userID As String, ByVal pw As String, ByVal userKey As Long, Optional ByVal localHost As Boolean = False) As String

        Dim params As New Hashtable
        params.Add("UserID", userID)
        ' These credentials travel inside the encrypted query string; the log row stores it
        ' without the password.
        params.Add("Password", pw)

        Return vPaymentPost(vPaymentMethod.VCard_GetAuthToken, "", params, userKey, localHost).authToken

    End Function

    ''' <summary>
    ''' Passes authToken into the cardPoolID slot of the main overload with an empty senderID; for
    ''' CreateCard that slot is written out as AuthToken.
    ''' </summary>
    Public Function vPaymentPost(ByVal method As vPaymentMethod, ByVal authToken As String, ByVal parms As Hashtable, ByVal userKey As Long, Optional ByVal localHost As Boolean = False) As vPaymentResponse
        Return vPaymentPost(method, authToken, "", parms, userKey, localHost)
    End Function

    ''' <summary>
    ''' The message is built as pipe-separated key=value pairs: vc methods (GetAuthToken,
    ''' CreateCard) send service and m, plus AuthToken for CreateCard and isTest when localHost;
    ''' other methods send m, CardPoolID and SenderID.
    ''' </summary>
    Public Function vPaymentPost(ByVal method As vPaymentMethod, ByVal cardPoolID As String, ByVal senderID As String, ByVal parms As Hashtable, ByVal userKey As Long, Optional ByVal localHost As Boolean = False) As vPaymentResponse
        Try

            Dim s As String = ""
            Dim m As String = ""
            Dim service As String = ""
            Select Case method
                Case vPaymentMethod.PreAuth
                    m = "PreAuth"
                Case vPaymentMethod.VCard_GetAuthToken
                    m = "GetAuthToken"
                    service = "vc"
                    If parms.Contains("UserID") Then
                        cardPoolID = parms("UserID")
                    End If
                Case vPaymentMethod.VCard_CreateCard
                    m = "CreateCard"
                    service = "vc"
            End Select

            If service = "vc" Then
                'vc methods do not require cardpoolID / senderID
                s &= "service=" & service & "|m=" & m
                'add AuthToken on create card only
                If method = vPaymentMethod.VCard_CreateCard Then
                    s &= "|AuthToken=" & cardPoolID
                End If
                If localHost Then
                    s &= "|isTest=true"
                End If
            Else
                'no service
                s &= "m=" & m & "|CardPoolID=" & cardPoolID & "|SenderID=" & senderID
            End If

            ' The caller's parms follow in Hashtable enumeration order, which is not defined, so
            ' pair order can differ between calls.
            For Each entry As DictionaryEntry In parms
                s &= "|" & entry.Key & "=" & entry.Value
            Next
            Dim nowUTC As Date = Now.ToUniversalTime
            ' The a field is the UTC time as yyyyMMddHHmm built with padZero, then "x" and the
            ' encrypted cardPoolID; e.g. 09:05 UTC ends the time part in 0905; the whole message
            ' is then encrypted again into qs.
            s += "|a=" & nowUTC.Year.ToString & u.padZero(nowUTC.Month) & u.padZero(nowUTC.Day) & u.padZero(nowUTC.Hour) & u.padZero(nowUTC.Minute) & "x" & u.Encrypt(cardPoolID, True, True, False)
            Dim qs As String = u.Encrypt(s, True, True, False)

            ' Server.UrlEncode goes through HttpContext.Current, so this needs an active request;
            ' without one the exception lands in the Catch.
            Dim qsEncoded As String = HttpContext.Current.Server.UrlEncode(qs)

            Dim h As String
            ' localHost switches the endpoint to a local page; for vc methods it also adds
            ' isTest=true to the message.
            If localHost Then
                h = "http://localhost/vPayment/default.aspx"
            Else
                h = "https://vpayment.evrebex.com/default.aspx"
            End If
            h &= "?QS=" & qsEncoded

            'log
            d.RemoveParameters(False)
            ' The request is logged before it is sent, and the output GUID links the later
            ' response update to this same row.
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@Method", m, 0, 0)
            ' When a Password parameter exists, the logged QS is re-encrypted from the message
            ' with the password value blanked; otherwise the sent qs is logged unchanged.
            d.AddParameter("@QS", If(parms.Contains("Password"), u.Encrypt(s.Replace("|Password=" & CStr(parms("Password")), "|Password="), True, True, False), qs), 0, 0)
            d.AddParameter("@VPaymentLogKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
            d.ExecNonQuery("sptVPaymentLogInsert")
            Dim vPaymentLogKey As New Guid(u.OverrideBlank(d.GetParameterValue("@VPaymentLogKey")))

            ' The encrypted query goes out as a GET, and the raw reply text is stored on the same
            ' log row before it is parsed.
            Dim r As String = HTTPService.Send(h, "", HTTPService.HTTPMethod.HTTP_GET, "", "", False, "", "", False, True, True, True, False, "")

            'log
            d.RemoveParameters(False)
            d.AddParameter("@VPaymentLogKey", SqlDbType.UniqueIdentifier, vPaymentLogKey)
            d.AddParameter("@Response", r, 0, 0)
            d.ExecNonQuery("sptVPaymentLogUpdateResponse")

            'return response
            Dim sZer As New GALTEVIO.Framework.Converters.WJsonSerializer()
            ' The reply is parsed as JSON and wrapped; a parse failure, like any failure above, is
            ' caught and returned as an error response rather than thrown.
            Return New vPaymentResponse(sZer.DeserializeObject(r))

        Catch ex As Exception
            Return New vPaymentResponse("Error processing vPayment")
        End Try
    End Function

#End Region

#Region "Reporting"
    ''' <summary>
    ''' Returns a row limit for report API calls, lowered when a report has many columns.
    ''' </summary>
    Public Function getReportApiLimit(ByVal colsCount As Long, Optional ByVal reportLimit As Integer = 100000) As Long

        ' Only the default 100000 is lowered to 10000 for 10 or more columns; an explicitly passed
        ' reportLimit is kept.
        If reportLimit = 100000 And colsCount >= 10 Then 'if were going to set report to 10,000 then we should try to account for the amount of columns
            reportLimit = 10000
        End If

        ' Under 10 columns the limit is split across columns by floating division and rounded back
        ' to Long, e.g. 3 columns with no ReportLimit setting give 100000 / 3 = 33333.33, returned
        ' as 33333; the ReportLimit app setting is passed first, with reportLimit as the fallback.
        If colsCount < 10 Then
            Return (u.OverrideBlank(u.GetAppSetting("ReportLimit"), CLng(reportLimit), "") / colsCount)
        Else
            Return u.OverrideBlank(u.GetAppSetting("ReportLimit"), CLng(reportLimit), "")
        End If

    End Function
#End Region

End Class
