' Builds the general journal report. Page_Load checks access, turns the request inputs into
' parameters for spRptGeneralJournal and keeps the rows in reportData. It then adds readable
' filter conditions and an EntityKey grouping for the base class and markup to render. Company
' name and logo are looked up only when the UseGLCompany preference is 1. getAccountName labels an
' account for a single row.
Imports MELVOTRO.f
Imports MELVOTRO.u

Namespace WJAPP.HTMLToPDFReports
    Public Class fin_GJ
        Inherits WJAPP.Framework.HTMLToPDFReportBase

        Protected i As Long
        Protected reportLogo As String = ""
        ''' <summary>
        ''' Handle returned by addGrouping at the end of Page_Load; it stays Nothing until that call
        ''' runs.
        ''' </summary>
        Protected grpEntityKey As WJAPP.Framework.HTMLToPDFReportBase.Grouping

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            If Not initRequest(True) Then setResponseAccessDenied()

            ' A blank GLCompanyKey becomes -1, which later selects the All Companies condition; 0
            ' is kept separate and means no company.
            Dim glCompanyKey As Long = u.OverrideBlank(io("GLCompanyKey"), -1, "")

            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(io("StartDate")))
            d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(io("EndDate")))
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, glCompanyKey)
            ' The account filter is only sent when a positive key was chosen; otherwise the
            ' parameter is left off entirely.
            If u.OverrideBlank(io("GLAccountKey"), 0, "") > 0 Then d.AddParameter("@GLAccountKey", SqlDbType.Int, u.OverrideBlank(io("GLAccountKey"), 0, ""))
            d.AddParameter("@Entity", u.DBValue(io("Entity")), 0, 0)
            d.AddParameter("@CashBasisMode", SqlDbType.Int, u.OverrideBlank(io("CashBasisMode"), 0, ""))
            d.AddParameter("@IncludeUnposted", SqlDbType.Int, u.OverrideBlank(io("IncludeUnposted"), 0, ""))
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            reportData = d.ExecuteArrayList("spRptGeneralJournal").ToArray


            Me.addCondition("Date Range: " & formatDate(io("StartDate"), DateFormat.ShortFormat) & " to " & formatDate(io("EndDate"), DateFormat.ShortFormat), 100)

            If u.OverrideBlank(io("GLAccountKey"), 0, "") > 0 Then Me.addCondition("Account: " & f.GetAccountName(io("GLAccountKey")), 100)
            If u.OverrideBlank(io("Entity")).Length > 0 Then Me.addCondition("Transaction Type: " & io("Entity"), 100)


            '
            ' A company should only be added to the conditions if Company reporting is turned on.
            '
            If f.GetPreference(companyKey, "UseGLCompany") = 1 Then

                ' Example: a blank GLCompanyKey gives -1 and All Companies; 0 gives No Company
                ' Specified; 7 loads company row 7 for its name and ReportLogo.
                If glCompanyKey <> -1 Then

                    Select Case glCompanyKey

                        Case 0
                            Me.addCondition("No Company Specified", 100)

                        Case Else
                            Dim glCompanyRow As DataRow = f.GetGLCompanyRow(glCompanyKey)
                            Me.addCondition("Company: " & u.OverrideNull(glCompanyRow("GLCompanyName")), 100)
                            reportLogo = u.OverrideNull(glCompanyRow("ReportLogo"))

                    End Select

                Else

                    Me.addCondition("All Companies", 100)

                End If

            End If


            ' Any positive CashBasisMode labels the report as cash basis; blank or 0 labels it
            ' accrual, so exactly one of the two conditions is added.
            If u.OverrideBlank(io("CashBasisMode"), 0, "") > 0 Then
                Me.addCondition("Cash Basis Mode", 100)
            Else
                Me.addCondition("Accrual Basis Mode", 100)
            End If

            If u.OverrideBlank(io("IncludeUnposted"), 0, "") > 0 Then
                Me.addCondition("Include Unposting History", 100)
            End If

            grpEntityKey = addGrouping("EntityKey", "")

        End Sub
        ''' <summary>
        ''' Example: AccountNumber 4000 and AccountName Sales give "4000 - Sales"; blank parts stay
        ''' empty around the separator.
        ''' </summary>
        Protected Function getAccountName(ByVal dataItem As com.TheSilentGroup.Fluorine.ASObject) As String

            Return u.OverrideBlank(dataItem("AccountNumber")) & " - " & u.OverrideBlank(dataItem("AccountName"))


        End Function

    End Class
End Namespace
