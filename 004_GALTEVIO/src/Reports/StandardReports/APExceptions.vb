' Builds the AP exceptions report. spRptAPExceptions is queried with the company, dates,
' overdue-day count and user. The returned view is then narrowed in memory by invoice amount,
' invoice over PO, overdue days and currency. Each filter clause is paired with an AddCondition
' label so the printed conditions match the rows shown. The 5000-row check for scheduled runs is
' made on the unfiltered view, before rowFilter is applied.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
Public Class APExceptions
    Inherits StandardReportBase
    Private spParams As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(request As ASObject) As ASObject
loadLanguage("{'S_34923':{'text':'Invoices Greater than PO','DE':'Rechnungen größer als PO','stringKey':34923,'ES':'Facturas mayores que PO','FR':'Factures supérieures à PO'},'S_34922':{'text':'Invoices Greater than ','DE':'Rechnungen größer als ','stringKey':34922,'ES':'Facturas mayores que ','FR':'Factures supérieures à '},'S_34921':{'text':'End Date: ','DE':'Enddatum: ','stringKey':34921,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_34920':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':34920,'ES':'Fecha de inicio: ','FR':'Date de début: '},'S_34926':{'text':'Home Currency','DE':'Home Währung','stringKey':34926,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_34925':{'text':'Currency = ','DE':'Währung = ','stringKey':34925,'ES':'Moneda ? ','FR':'Monnaie '},'S_34924':{'text':'Days Overdue ','DE':'Überfällige Tage ','stringKey':34924,'ES':'Días vencidos ','FR':'Jours en retard '}}")
        If Not initReport(request) Then Return response

        Dim mySession As New DBSession
        mySession.Load("user", userKey, False)

        reportName = "APExceptions"
        rpt = New rptAPExceptions

        Dim MultiCurrency As Boolean = False
        If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then MultiCurrency = True
        Dim CurrencyID As String = OverrideBlank(parms("CurrencyID"), "")

        Dim rowFilter As String = ""
        spParams.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        spParams.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
        spParams.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
        ' DaysOverdue goes to the procedure and is also reapplied below as an OverDueDays row
        ' filter.
        spParams.AddParameter("@Days", SqlDbType.Int, DBValue(parms("DaysOverdue")))
        spParams.AddParameter("@UserKey", SqlDbType.Int, userKey)

        dv = spParams.ExecuteDataView("spRptAPExceptions")

        ' Date conditions are added only for nonblank dates, and before the Populated check, so
        ' they are recorded even when no rows return.
        If OverrideBlank(parms("StartDate")).Length > 0 Then
            AddCondition("|34920|Start Date: |" & FormatDate(parms("StartDate"), Me.culture, 0), 100)
        End If
        If OverrideBlank(parms("EndDate")).Length > 0 Then
            AddCondition("|34921|End Date: |" & FormatDate(parms("EndDate"), Me.culture, 0), 100)
        End If
        If spParams.Populated Then
            ' dv.Count here is the full procedure result, because RowFilter is set only further
            ' down.
            If OverrideNull(Me.calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
            Else

                ' For example, InvoiceGreaterThan 500 gives the clause InvoiceAmount > 500.
                If parms("InvoiceGreaterThan") > 0 Then
                    AddCondition("|34922|Invoices Greater than |" & parms("InvoiceGreaterThan"), 100)
                    rowFilter = "InvoiceAmount > " & parms("InvoiceGreaterThan")
                End If
                If parms("InvoiceGreaterThanPO") > 0 Then
                    AddCondition("|34923|Invoices Greater than PO|", 100)
                    If rowFilter.Length > 0 Then
                        ' The IS NOT NULL test leaves out invoices with no PO line amount. With
                        ' 500 and this flag, the filter reads InvoiceAmount > 500 AND
                        ' InvoiceAmount > POLineAmount AND POLineAmount IS NOT NULL.
                        rowFilter = rowFilter & " AND InvoiceAmount > POLineAmount AND POLineAmount IS NOT NULL "

                    Else
                        rowFilter = "InvoiceAmount > POLineAmount AND POLineAmount IS NOT NULL "
                    End If
                End If
                ' The comparison is inclusive: DaysOverdue 30 keeps rows exactly 30 days overdue.
                If parms("DaysOverdue") > 0 Then
                    AddCondition("|34924|Days Overdue |" & parms("DaysOverdue"), 100)
                    If rowFilter.Length > 0 Then
                        rowFilter = rowFilter & " AND OverDueDays >= " & parms("DaysOverdue")
                    Else
                        rowFilter = "OverDueDays >= " & parms("DaysOverdue")
                    End If
                End If
                ' isnull maps a missing CurrencyID to an empty string, so an empty selection keeps
                ' rows with no currency, which the condition labels Home Currency. The value
                ' passes through SQLEscape before it is placed inside the quotes.
                If MultiCurrency Then
                    If rowFilter.Length > 0 Then
                        rowFilter = rowFilter & " and isnull(CurrencyID, '') = '" & SQLEscape(CurrencyID) & "' "
                    Else
                        rowFilter = " isnull(CurrencyID, '') = '" & SQLEscape(CurrencyID) & "' "
                    End If
                    If CurrencyID.Length > 0 Then
                        AddCondition("|34925|Currency = |" & CurrencyID, 100)
                    Else
                        AddCondition("|34926|Home Currency|", 100)
                    End If
                End If

                ' Row numbering is shown only for sessions that have the selnorex customization.
                rpt.AutoNbrVisible = mySession.HasCustomization("selnorex")
                ' Assigned after the last AddCondition, so the report receives every label added
                ' above.
                rpt.conditions = conditions
                ' Applied after the row-count check, so the filter only changes what is printed.
                dv.RowFilter = rowFilter
                rpt.DataSource = dv

            End If
        Else
            appendError("No Data Found", "row", "", "")
        End If

        If Not errorsExist Then
            runReport()
        End If

        setEndTime()
        Return response

    End Function

End Class
End Namespace
