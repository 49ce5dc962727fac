' Builds a balance sheet report by sending normalized company, class, date and basis settings to a
' balance sheet report object, then reshaping the returned account rows. In single and comparative
' modes each shown row becomes an ASObject keyed by display order and is also appended as a CSV
' line. In monthly mode it collects one amount per end date for each account into CSV lines,
' padding missing months with zeros. Key lists arrive comma-separated and are converted to
' pipe-separated form before being set and passed on.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    Partial Public Class Reports : Inherits APIBase

#Region "Standard Reports"

#Region "GLReports"

#Region "Balance Sheet"

        ''' <summary>
        ''' GLCompanyKeys is ByRef, so the caller gets back the pipe-separated form after this runs;
        ''' ClassKeys is ByVal and its conversion stays local.
        ''' </summary>
        Private Function GetBalanceSheet(ByVal BalanceDate As String, ByVal GLCompanyString As String, ByRef GLCompanyKeys As String, ByVal ClassString As String, ByVal ClassKeys As String, ByVal ZeroAccounts As String, ByVal SubAccounts As String, ByVal CashBasis As String, ByVal DisplayMode As String, ByVal ShowGLAccountNumber As String, Optional ByVal ComparativeBalanceDate As String = "", Optional StartDateList As String = "", Optional EndDateList As String = "") As ASObject
            Dim response As New ASObject
            Dim balanceSheet As New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet
            Dim params As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim result As ASObject
            Dim data As DataTable
            Dim layer As ASObject
            Dim returnData As String
            ' Begins as the CSV header row, so it is never empty and every data row below gets a
            ' line break before it.
            Dim exportData As String = "AccountNumber, AccountName"
            Dim zero As Boolean = ValidBoolean(ZeroAccounts)
            Dim subacct As Boolean = ValidBoolean(SubAccounts)
            ' The basis flag goes to the report as an Integer rather than a Boolean.
            Dim cash As Integer = ValidBoolean(CashBasis)
            Dim revalueRates(-1) As String
            GLCompanyKeys = GLCompanyKeys.Replace(",", "|")
            SetGLCompanyKeys(GLCompanyString, GLCompanyKeys)
            ClassKeys = ClassKeys.Replace(",", "|")
            SetClassKeys(ClassString, ClassKeys)

            params.clearParams()
            ' An empty balance date falls back to today's date in SQL form; the comparative export
            ' header repeats this fallback.
            params.addParam("BalanceDate", u.OverrideBlank(BalanceDate, u.getSQLDate(DateTime.Today)))
            params.addParam("GLCompanyKeys", GLCompanyKeys)
            params.addParam("ClassKeys", ClassKeys)
            params.addParam("CashBasis", cash)
            params.addParam("RevalueRates", revalueRates)

            Select Case DisplayMode
                Case "Comparative", "SingleRange"
                    ' Comparative columns are added only when a comparison date is given;
                    ' otherwise "Comparative" behaves exactly like "SingleRange", with a single
                    ' Amount column.
                    If DisplayMode = "Comparative" And ComparativeBalanceDate.Length > 0 Then
                        params.addParam("ShowComparative", True)
                        params.addParam("ComparativeBalanceDate", ComparativeBalanceDate)
                        params.addParam("ComparativeRevalueRates", New String() {})
                        exportData += ", " & u.ToLocalDate(u.OverrideBlank(BalanceDate, u.getSQLDate(DateTime.Today))) & ", " & u.ToLocalDate(u.OverrideBlank(ComparativeBalanceDate, DateTime.Today)) & ", Difference"
                    Else
                        exportData += ", Amount"
                    End If

                    result = balanceSheet.getData(params)
                    data = result("data")("table")
                    If subacct Then
                        ' Rows that have a parent are skipped further down when sub-accounts are
                        ' on, so only top-level rows are reported.
                        TotalParent(data, "GLAccountKey", "ParentAccountKey" _
                                    , "Amount")
                        If DisplayMode = "Comparative" And ComparativeBalanceDate.Length > 0 Then
                            ' The comparison and difference columns are passed through the same
                            ' call, so they are treated the same way as the current amount.
                            TotalParent(data, "GLAccountKey", "ParentAccountKey", "CompareAmount")
                            TotalParent(data, "GLAccountKey", "ParentAccountKey", "Difference")
                        End If
                    End If
                    data.DefaultView.Sort = "DisplayOrder asc"
                    ' Setting the view's sort and then calling ToTable gives a copy ordered by
                    ' DisplayOrder, so rows are handled in display order.
                    For Each dr As DataRow In data.DefaultView.ToTable().Rows
                        layer = New ASObject
                        ' When ZeroAccounts is set, a row is hidden only if its current Amount is
                        ' zero, even if its comparison amount is not.
                        If zero And dr.Item("Amount") = 0 Then
                        ElseIf subacct And dr.Item("ParentAccountKey") > 0 Then
                        Else
                            returnData = """" & dr.Item("AccountNumber") & """, """ & dr.Item("AccountName") & """, " & u.OverrideBlank(dr.Item("Amount"), 0, "", 2)

                            layer.Add("AccountNumber", dr.Item("AccountNumber"))
                            If ShowGLAccountNumber = "1" Then
                                layer.Add("AccountName", dr.Item("AccountNumber") + " - " + dr.Item("AccountName"))
                            Else
                                layer.Add("AccountName", dr.Item("AccountName"))
                            End If

                            layer.Add("Amount", u.OverrideBlank(dr.Item("Amount"), 0, "", 2))
                            If DisplayMode = "Comparative" And ComparativeBalanceDate.Length > 0 Then
                                ' The comparison and difference values go into the export without
                                ' the formatting applied to Amount.
                                returnData += ", " & dr.Item("CompareAmount") & ", " & dr.Item("Difference")
                                layer.Add("CompareAmount", dr.Item("CompareAmount"))
                                layer.Add("Difference", dr.Item("Difference"))
                            End If
                            If exportData.Length > 0 Then exportData += vbCrLf
                            exportData += returnData
                            ' DisplayOrder is the key, so it must be unique across the rows that
                            ' are shown.
                            response.Add(dr.Item("DisplayOrder"), layer)
                        End If
                    Next

                Case "Monthly"
                    Dim transHash As New Hashtable
                    Dim totalHash As New Hashtable
                    Dim monthHash As New Hashtable
                    params.addParam("EndDateList", EndDateList)
                    ' Each comma-separated end date adds one export column, and the report returns
                    ' one table per date named Transactions1, Transactions2 and so on.
                    Dim dates() As String = EndDateList.Split(",")
                    For Each date1 As String In dates
                        exportData += ", " & u.ToLocalDate(date1)
                    Next

                    result = balanceSheet.getDataMonthly(params)

                    ' The counter is a Byte, so the date list can hold at most 255 entries.
                    For c As Byte = 1 To EndDateList.Split(",").Length
                        data = result("data")("Transactions" & c.ToString)
                        If subacct Then
                            TotalParent(data, "GLAccountKey", "ParentAccountKey" _
                                    , "Amount")
                        End If

                        For Each dr As DataRow In data.Rows
                            If subacct And dr.Item("ParentAccountKey") > 0 Then
                            Else
                                If Not transHash.Contains(dr.Item("AccountNumber")) Then
                                    transHash.Add(dr.Item("AccountNumber"), """" & dr.Item("AccountNumber") & """, """ & dr.Item("AccountName") & """")
                                    totalHash.Add(dr.Item("AccountNumber"), 0)
                                    ' An account first seen in month c is padded with c-1 zeros,
                                    ' and its last filled month is recorded as c-1, so the gap
                                    ' loop below adds nothing on first sight.
                                    monthHash.Add(dr.Item("AccountNumber"), c - 1)
                                    If c > 1 Then
                                        For a As Byte = 1 To c - 1
                                            transHash(dr.Item("AccountNumber")) &= ", 0"
                                        Next
                                    End If
                                End If
                                ' This fills months the account skipped. Example: last filled
                                ' month 3, now month 5, so one ", 0" is added for month 4 before
                                ' the month 5 amount.
                                For m As Integer = monthHash(dr.Item("AccountNumber")) + 1 To c - 1
                                    transHash(dr.Item("AccountNumber")) &= ", 0"
                                Next
                                transHash(dr.Item("AccountNumber")) &= ", " & u.OverrideBlank(dr.Item("Amount"), 0, "", 2)
                                monthHash(dr.Item("AccountNumber")) = c
                                ' The running total across all months is what the zero-account
                                ' filter checks, so an account whose monthly amounts sum to zero
                                ' is also hidden.
                                totalHash(dr.Item("AccountNumber")) += u.OverrideBlank(dr.Item("Amount"), 0, "", 2)
                            End If
                        Next
                    Next
                    ' Rows come out in Hashtable enumeration order, not sorted by account number
                    ' or display order.
                    Dim de As IDictionaryEnumerator = transHash.GetEnumerator
                    Dim entry As DictionaryEntry
                    While de.MoveNext
                        entry = de.Current
                        If zero And totalHash(entry.Key) = 0 Then
                        Else
                            If exportData.Length > 0 Then exportData += vbCrLf
                            exportData += entry.Value
                            ' This pads trailing months. Example: with five dates and the last
                            ' amount in month 3, two ", 0" values are appended.
                            For m As Integer = monthHash(entry.Key) + 1 To dates.Length
                                exportData += ", 0"
                            Next
                        End If
                    End While

            End Select

            ' In monthly mode the response is returned with no rows added.
            Return response
        End Function

#End Region

#End Region

#End Region

    End Class
End Namespace
