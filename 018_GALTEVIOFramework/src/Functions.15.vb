' Builds spreadsheet formulas of the form =ImportData("...") that call the application's
' googleFinancials.aspx service: one builds financial statement requests and one builds
' billable-dollar report requests. Both functions follow the same path. They return nothing for a
' blank action or a non-positive user, look up the company through a DBSession when none is given,
' and build a base URL from the user's escaped PublicUserToken and APIAccessToken. They then turn
' the ASObject parameters into name=value pairs after Action=. A pair is added only when its value
' is non-empty or above zero, so the service sees just the settings that carry a value.
Imports GALTEVIO.Framework.Functions
Imports System.Data.SqlClient
Imports System.Web
Imports Ionic.Zip
Imports Google
Imports Google.GData
Imports Google.GData.Extensions
Imports Google.GData.Client
Imports Google.GData.Calendar
Imports com.google.contacts
Imports com.TheSilentGroup.Fluorine
Imports System.Collections.Generic

Partial Public Class Functions


#Region "Google"

    '-------------------------------------------------------------------------------------------------------------
    '––––– GOOGLE APPS SCRIPT     
    '-------------------------------------------------------------------------------------------------------------    
    Function getGoogleFinancialsQueryString(ByVal UserKey As Long, _
                                                  ByVal Action As String, _
                                                  ByVal Parms As ASObject, _
                                                Optional ByVal CompanyKey As Long = 0) As String

        ' Returns an empty string instead of a formula when the action is blank or the user key is
        ' zero or negative.
        If u.OverrideBlank(Action).Length = 0 Or UserKey <= 0 Then Return ""

        ' When no company key is passed, it is taken from a DBSession loaded for this user.
        If CompanyKey = 0 Then
            Dim sess As New DBSession
            sess.Load("user", UserKey, False)
            CompanyKey = sess.CompanyKey
        End If

        Dim s As String = ""

        Dim aUser As DataRow = GetUserRow(UserKey)
        Dim PublicUserToken As String = u.OverrideBlank(aUser("PublicUserToken"))
        Dim APIAccessToken As String = u.OverrideBlank(aUser("APIAccessToken"))
        ' Both tokens are escaped because they sit inside the query string. The base already
        ' contains '?', so every later pair is joined with '&'.
        Dim GoogleAppScriptURL = u.AppUrl() & "/Services/googleFinancials.aspx?APIAccessToken=" & Uri.EscapeDataString(APIAccessToken) & "&UserToken=" & Uri.EscapeDataString(PublicUserToken)
        ' Action always leads the parameter string, so the string is never empty by the time it is
        ' joined to the URL.
        Dim ActionQueryString As String = "Action=" & u.OverrideBlank(Action)

        'Parameters
        Dim AsOfDate As String = u.OverrideBlank(Parms("AsOfDate"))
        Dim ComparativeAsOfDate As String = u.OverrideBlank(Parms("ComparativeAsOfDate"))
        ' Key lists arrive pipe-separated, e.g. 3|7|9, and are sent comma-separated as 3,7,9.
        Dim GLCompanyKeys As String = u.OverrideBlank(Parms("GLCompanyKeys")).Replace("|", ",")
        Dim OfficeKeys As String = u.OverrideBlank(Parms("OfficeKeys")).Replace("|", ",")
        Dim ClassKeys As String = u.OverrideBlank(Parms("ClassKeys")).Replace("|", ",")
        Dim DepartmentKeys As String = u.OverrideBlank(Parms("DepartmentKeys")).Replace("|", ",")
        Dim OneColumnPer As String = u.OverrideBlank(Parms("OneColumnPer"))
        Dim StartDate As String = u.OverrideBlank(Parms("StartDate"))
        Dim EndDate As String = u.OverrideBlank(Parms("EndDate"))
        Dim StartDateList As String = u.OverrideBlank(Parms("StartDateList"))
        Dim EndDateList As String = u.OverrideBlank(Parms("EndDateList"))
        ' Each of these three reads the long parameter name and passes the shorter name as
        ' OverrideBlank's fallback, so either spelling ends up in the same query value.
        Dim UseCashBasisAccountType As String = u.OverrideBlank(Parms("UseCashBasisAccountType"), u.OverrideBlank(Parms("CashBasis")))
        Dim CashBasisLegacy As String = u.OverrideBlank(Parms("CashBasisLegacy"))
        Dim HideZeroAccounts As String = u.OverrideBlank(Parms("HideZeroAccounts"), u.OverrideBlank(Parms("HideZero")))
        Dim HideSubAccounts As String = u.OverrideBlank(Parms("HideSubAccounts"), u.OverrideBlank(Parms("HideSub")))
        Dim DisplayMode As String = u.OverrideBlank(Parms("Range"))
        Dim BudgetYear As String = u.OverrideBlank(Parms("BudgetYear"))
        Dim BudgetMonth As String = u.OverrideBlank(Parms("BudgetMonth"))
        Dim GLBudgetKey As String = u.OverrideBlank(Parms("GLBudgetKey"))
        ' These numeric settings go through OverrideBlank with a fallback of month 1, year 1900,
        ' twelve months, or 0 for the two flags. Byte holds only 0 to 255.
        Dim StartingMonthKey As Byte = u.OverrideBlank(Parms("StartingMonthKey"), 1, "")
        Dim Year As Integer = u.OverrideBlank(Parms("Year"), 1900, "")
        Dim MonthCount As Byte = u.OverrideBlank(Parms("MonthCount"), 12, "")
        Dim FullFiscalYear As Byte = u.OverrideBlank(Parms("FullFiscalYear"), 0, "")
        Dim LoadingBudgetYTD As Byte = u.OverrideBlank(Parms("LoadingBudgetYTD"), 0, "")
        Dim Comp1StartDate As String = u.OverrideBlank(Parms("Comp1StartDate"))
        Dim Comp1EndDate As String = u.OverrideBlank(Parms("Comp1EndDate"))
        Dim Comp2StartDate As String = u.OverrideBlank(Parms("Comp2StartDate"))
        Dim Comp2EndDate As String = u.OverrideBlank(Parms("Comp2EndDate"))
        Dim ShowDifference As String = ""
        Dim IncludeYTD As String = ""

        ' Range is a numeric code. Each branch replaces DisplayMode with the name sent to the
        ' service and may overwrite the dates read above. A code outside 1 to 5 leaves the raw
        ' Range text in DisplayMode.
        Select Case u.OverrideBlank(DisplayMode, 0, "")
            Case 1 'Single Range
                DisplayMode = "SingleRange"
                ' Single range takes its dates from SingleStartDate and SingleEndDate, replacing
                ' StartDate and EndDate. It also clears the comparative date, so no
                ' ComparativeBalanceDate is sent.
                StartDate = u.OverrideBlank(Parms("SingleStartDate"))
                EndDate = u.OverrideBlank(Parms("SingleEndDate"))
                IncludeYTD = u.OverrideBlank(Parms("IncludeYTD"), 0, "")
                ComparativeAsOfDate = ""
            Case 2 'Comparative
                DisplayMode = "Comparative"
                ' ShowDifference is only read in comparative mode, so other modes never send it.
                ShowDifference = u.OverrideBlank(Parms("ShowDifference"), 0, "")
            Case 3 'Monthly
                DisplayMode = "Monthly"
                ' A caller-supplied StartDateList is kept as is. Only when it is empty are
                ' MonthCount consecutive months generated, and with MonthCount 0 the loop does not
                ' run and no lists are sent.
                If StartDateList.Length = 0 Then
                    For i As Byte = 1 To MonthCount
                        ' A comma goes before every entry except the first, keeping both lists
                        ' aligned at one entry per month.
                        If StartDateList.Length > 0 Then
                            StartDateList &= ","
                            EndDateList &= ","
                        End If

                        ' Single-digit months are padded, so month 3 of year Y gives Y-03-01. The
                        ' matching end entry uses the day returned by u.LastDayOfMonth for the
                        ' same month and year.
                        StartDateList &= Year.ToString & "-" & IIf(StartingMonthKey.ToString.Length = 1, "0" & StartingMonthKey.ToString, StartingMonthKey.ToString) & "-01"
                        EndDateList &= Year.ToString & "-" & IIf(StartingMonthKey.ToString.Length = 1, "0" & StartingMonthKey.ToString, StartingMonthKey.ToString) & "-" & u.LastDayOfMonth(StartingMonthKey, Year)

                        StartingMonthKey += 1
                        ' After December the month wraps to 1 and the year advances. Starting at
                        ' 11 with three months gives Y-11-01,Y-12-01,(Y+1)-01-01.
                        If StartingMonthKey > 12 Then
                            StartingMonthKey = 1
                            Year += 1
                        End If
                    Next
                End If
            Case 4 'Budget Year
                DisplayMode = "Budget"
                ' BudgetMonth arrives as an English month name, and this table turns it into a
                ' month number. Keys are matched exactly, including case.
                Dim BudgetMonthKeys As New Dictionary(Of String, Integer)
                BudgetMonthKeys.Add("January", 1)
                BudgetMonthKeys.Add("February", 2)
                BudgetMonthKeys.Add("March", 3)
                BudgetMonthKeys.Add("April", 4)
                BudgetMonthKeys.Add("May", 5)
                BudgetMonthKeys.Add("June", 6)
                BudgetMonthKeys.Add("July", 7)
                BudgetMonthKeys.Add("August", 8)
                BudgetMonthKeys.Add("September", 9)
                BudgetMonthKeys.Add("October", 10)
                BudgetMonthKeys.Add("November", 11)
                BudgetMonthKeys.Add("December", 12)
                Dim _BudgetMonth As Integer = 0
                ' TryGetValue leaves 0 when the name is not found, which sends the request down
                ' the whole-year branch below.
                If BudgetMonth IsNot Nothing Then BudgetMonthKeys.TryGetValue(BudgetMonth, _BudgetMonth)
                If u.OverrideBlank(_BudgetMonth.ToString, -1, "") > 0 Then
                    ' Dates are built as M/D/YYYY, and a blank BudgetYear uses the current year.
                    ' DaysInMonth gives the real month length, so February of a leap year ends on
                    ' the 29th.
                    StartDate = _BudgetMonth.ToString & "/1/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                    EndDate = _BudgetMonth.ToString & "/" & System.DateTime.DaysInMonth(u.OverrideBlank(BudgetYear, Now.Year.ToString), _BudgetMonth.ToString) & "/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                Else
                    ' With no recognised month, the range covers the whole budget year from
                    ' January 1 to December 31.
                    StartDate = "1/1/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                    EndDate = "12/31/" & u.OverrideBlank(BudgetYear, Now.Date.Year.ToString)
                End If
            Case 5 'Custom Layouts
                ' Custom layouts return this plain message instead of a formula, so the caller
                ' receives the text in place of =ImportData(...).
                Return "Custom Layouts not supported"
        End Select

        ' OneColumnPer arrives as a code from 1 to 4. Any other value is cleared, so no
        ' OneColumnPer pair is sent.
        Select Case u.OverrideBlank(OneColumnPer, 0, "")
            Case 1 'Company
                OneColumnPer = "Company"
            Case 2 'Office
                OneColumnPer = "Office"
            Case 3 'Class
                OneColumnPer = "Class"
            Case 4 'Department
                OneColumnPer = "Department"
            Case Else
                OneColumnPer = ""
        End Select

        ' Only the two as-of dates go through u.getSQLDate. The comparative one is sent under the
        ' name ComparativeBalanceDate.
        If AsOfDate.Length > 0 Then ActionQueryString &= "&AsOfDate=" & u.getSQLDate(AsOfDate, False)
        If ComparativeAsOfDate.Length > 0 Then ActionQueryString &= "&ComparativeBalanceDate=" & u.getSQLDate(ComparativeAsOfDate, False)
        If GLCompanyKeys.Length > 0 Then ActionQueryString &= "&GLCompanyKeys=" & GLCompanyKeys
        If OfficeKeys.Length > 0 Then ActionQueryString &= "&OfficeKeys=" & OfficeKeys
        If ClassKeys.Length > 0 Then ActionQueryString &= "&ClassKeys=" & ClassKeys
        If DepartmentKeys.Length > 0 Then ActionQueryString &= "&DepartmentKeys=" & DepartmentKeys
        If DisplayMode.Length > 0 Then ActionQueryString &= "&DisplayMode=" & DisplayMode
        If OneColumnPer.Length > 0 Then ActionQueryString &= "&OneColumnPer=" & OneColumnPer
        If StartDate.Length > 0 Then ActionQueryString &= "&StartDate=" & StartDate
        If EndDate.Length > 0 Then ActionQueryString &= "&EndDate=" & EndDate
        If StartDateList.Length > 0 Then ActionQueryString &= "&StartDateList=" & StartDateList
        If EndDateList.Length > 0 Then ActionQueryString &= "&EndDateList=" & EndDateList
        ' BudgetMonth is sent as the month name the caller gave, not as the number derived above.
        If BudgetMonth.Length > 0 Then ActionQueryString &= "&BudgetMonth=" & BudgetMonth
        If BudgetYear.Length > 0 Then ActionQueryString &= "&BudgetYear=" & BudgetYear
        If GLBudgetKey.Length > 0 Then ActionQueryString &= "&GLBudgetKey=" & GLBudgetKey
        ' Cash basis is sent as UseCashBasis, whichever parameter name supplied it.
        If UseCashBasisAccountType.Length > 0 Then ActionQueryString &= "&UseCashBasis=" & UseCashBasisAccountType
        If CashBasisLegacy.Length > 0 Then ActionQueryString &= "&CashBasisLegacy=" & CashBasisLegacy
        If HideZeroAccounts.Length > 0 Then ActionQueryString &= "&HideZeroAccounts=" & HideZeroAccounts
        If HideSubAccounts.Length > 0 Then ActionQueryString &= "&HideSubAccounts=" & HideSubAccounts
        'Comparative
        If Comp1StartDate.Length > 0 Then ActionQueryString &= "&Comp1StartDate=" & Comp1StartDate
        If Comp1EndDate.Length > 0 Then ActionQueryString &= "&Comp1EndDate=" & Comp1EndDate
        If Comp2StartDate.Length > 0 Then ActionQueryString &= "&Comp2StartDate=" & Comp2StartDate
        If Comp2EndDate.Length > 0 Then ActionQueryString &= "&Comp2EndDate=" & Comp2EndDate
        If ShowDifference.Length > 0 Then ActionQueryString &= "&ShowDifference=" & ShowDifference
        If IncludeYTD.Length > 0 Then ActionQueryString &= "&IncludeYTD=" & IncludeYTD

        ' LoadingBudgetYTD is sent only when it is exactly 1 and FullFiscalYear is 0.
        If FullFiscalYear = 0 Then
            If LoadingBudgetYTD = 1 Then ActionQueryString &= "&LoadingBudgetYTD=" & LoadingBudgetYTD
        End If

        ' ActionQueryString always starts with Action=, so this test always passes. The leading
        ' '&' joins it after the UserToken pair already in the URL.
        If ActionQueryString.Length > 0 Then ActionQueryString = "&" & ActionQueryString

        ' Doubled quotes put literal quotes around the URL, giving =ImportData("<base
        ' URL>&Action=...&...") as a single formula string.
        s = "=ImportData(""" & GoogleAppScriptURL & ActionQueryString & """)"

        Return s

    End Function
    ''' <summary>
    ''' Builds the same kind of formula for billable-dollar reports, with the same guard, company
    ''' lookup and token URL as the financials builder. Unlike that builder, it also sends
    ''' CompanyKey and accepts client, team and user filters.
    ''' </summary>
    Function getGoogleBillableDollarQueryString(ByVal UserKey As Long, _
                                                          ByVal Action As String, _
                                                          ByVal Parms As ASObject, _
                                                        Optional ByVal CompanyKey As Long = 0) As String

        If u.OverrideBlank(Action).Length = 0 Or UserKey <= 0 Then Return ""

        If CompanyKey = 0 Then
            Dim sess As New DBSession
            sess.Load("user", UserKey, False)
            CompanyKey = sess.CompanyKey
        End If

        Dim s As String = ""

        Dim aUser As DataRow = GetUserRow(UserKey)
        Dim PublicUserToken As String = u.OverrideBlank(aUser("PublicUserToken"))
        Dim APIAccessToken As String = u.OverrideBlank(aUser("APIAccessToken"))
        Dim GoogleAppScriptURL = u.AppUrl() & "/Services/googleFinancials.aspx?APIAccessToken=" & Uri.EscapeDataString(APIAccessToken) & "&UserToken=" & Uri.EscapeDataString(PublicUserToken)
        Dim ActionQueryString As String = "Action=" & u.OverrideBlank(Action)

        'Parameters
        Dim OfficeKeys As String = u.OverrideBlank(Parms("OfficeKeys")).Replace("|", ",")
        Dim DepartmentKeys As String = u.OverrideBlank(Parms("DepartmentKeys")).Replace("|", ",")
        Dim ParentClientKey As String = u.OverrideBlank(Parms("ParentClientKey"))
        Dim ClientKey As String = u.OverrideBlank(Parms("ClientKey"))
        Dim TeamKeys As String = u.OverrideBlank(Parms("TeamKeys")).Replace("|", ",")
        Dim ClientDivisionKey As String = u.OverrideBlank(Parms("ClientDivisionKey"))
        Dim ClientProductKey As String = u.OverrideBlank(Parms("ClientProductKey"))
        ' StartingYear falls back to 1900, which is above zero, so a StartingYear pair is sent
        ' even when the caller gave none.
        Dim StartingYear As Int16 = u.OverrideBlank(Parms("StartingYear"), 1900, "")
        ' LaborBudgetKey falls back to 0, which keeps the > 0 test below from sending it when
        ' absent.
        Dim LaborBudgetKey As String = u.OverrideBlank(Parms("LaborBudgetKey"), 0, "")
        Dim GLCompanyKeys As String = u.OverrideBlank(Parms("GLCompanyKeys")).Replace("|", ",")
        Dim UserKeys As String = u.OverrideBlank(Parms("UserKeys")).Replace("|", ",")
        Dim SumBy1 As String = u.OverrideBlank(Parms("SumBy1"), 12, "")
        Dim ActiveOnly As Int16 = u.OverrideBlank(Parms("ActiveOnly"), 0, "")
        Dim SuppressZeroRows As Int32 = u.OverrideBlank(Parms("SuppressZeroRows"), 0, "")
        Dim ExcludeContractor As Int16 = u.OverrideBlank(Parms("ExcludeContractor"), 0, "")
        ' CInt makes the month settings Integer, so the > 0 tests below compare numbers.
        Dim StartingMonth As Integer = CInt(u.OverrideBlank(Parms("StartingMonth"), 0, ""))
        Dim NumberOfMonths As Integer = CInt(u.OverrideBlank(Parms("NumberOfMonths"), 0, ""))
        Dim YTDLastMonth As Int16 = u.OverrideBlank(Parms("YTDLastMonth"), 0, "")
        Dim IsStaffInGroup As Int16 = 0

        ' SumBy1 is read again with 0 as the fallback, replacing the earlier read. A missing
        ' SumBy1 therefore sends no SumByMonth pair.
        SumBy1 = u.OverrideBlank(Parms("SumBy1"), 0, "")
        Dim GroupBy1 As Int32 = u.OverrideBlank(Parms("GroupBy1"), 0, "")
        Dim GroupBy2 As Int32 = u.OverrideBlank(Parms("GroupBy2"), 0, "")
        Dim GroupBy3 As Int32 = u.OverrideBlank(Parms("GroupBy3"), 0, "")

        'Add Query Strings
        If CompanyKey > 0 Then ActionQueryString &= "&CompanyKey=" & CompanyKey.ToString
        ' String filters are added when non-empty and numeric ones when above zero, so a 0 flag
        ' and an absent flag produce the same query.
        If ClientKey.Length > 0 Then ActionQueryString &= "&ClientKey=" & ClientKey
        If OfficeKeys.Length > 0 Then ActionQueryString &= "&OfficeKeys=" & OfficeKeys
        If UserKeys.Length > 0 Then ActionQueryString &= "&UserKeys=" & UserKeys
        If DepartmentKeys.Length > 0 Then ActionQueryString &= "&DepartmentKeys=" & DepartmentKeys
        If TeamKeys.Length > 0 Then ActionQueryString &= "&TeamKeys=" & TeamKeys
        If GLCompanyKeys.Length > 0 Then ActionQueryString &= "&GLCompanyKeys=" & GLCompanyKeys
        If ClientDivisionKey.Length > 0 Then ActionQueryString &= "&ClientDivisionKey=" & ClientDivisionKey
        If ClientProductKey.Length > 0 Then ActionQueryString &= "&ClientProductKey=" & ClientProductKey
        ' LaborBudgetKey is a string compared with 0, so Visual Basic converts it to a number for
        ' this test.
        If LaborBudgetKey > 0 Then ActionQueryString &= "&LaborBudgetKey=" & LaborBudgetKey
        If StartingYear > 0 Then ActionQueryString &= "&StartingYear=" & StartingYear
        If StartingMonth > 0 Then ActionQueryString &= "&StartingMonth=" & StartingMonth
        If NumberOfMonths > 0 Then ActionQueryString &= "&NumberOfMonths=" & NumberOfMonths
        If ActiveOnly > 0 Then ActionQueryString &= "&ActiveOnly=" & ActiveOnly
        If ParentClientKey.Length > 0 Then ActionQueryString &= "&ParentClientKey=" & ParentClientKey
        If SuppressZeroRows > 0 Then ActionQueryString &= "&SuppressZeroRows=" & SuppressZeroRows
        If GroupBy1 > 0 Then ActionQueryString &= "&GroupBy1=" & GroupBy1
        If GroupBy2 > 0 Then ActionQueryString &= "&GroupBy2=" & GroupBy2
        If GroupBy3 > 0 Then ActionQueryString &= "&GroupBy3=" & GroupBy3
        ' SumBy1 is sent under the name SumByMonth.
        If SumBy1 > 0 Then ActionQueryString &= "&SumByMonth=" & SumBy1.ToString
        If IsStaffInGroup > 0 Then ActionQueryString &= "&IsStaffInGroup=" & IsStaffInGroup.ToString
        If ExcludeContractor > 0 Then ActionQueryString &= "&ExcludeContractor=" & ExcludeContractor.ToString
        If YTDLastMonth > 0 Then ActionQueryString &= "&YTDLastMonth=" & YTDLastMonth

        ' As in the financials builder, the leading '&' attaches the Action pairs after the
        ' UserToken already in the base URL.
        If ActionQueryString.Length > 0 Then ActionQueryString = "&" & ActionQueryString

        ' The result is a single quoted =ImportData formula, returned as text for the caller to
        ' place in a spreadsheet cell.
        s = "=ImportData(""" & GoogleAppScriptURL & ActionQueryString & """)"

        Return s

    End Function

#End Region

End Class
