' Builds the AP cash disbursement journal. run loads localized labels, sets up the report from the
' request, and calls spRptAPPaymentJournal with the company, date range, GL company, user and
' credit-card flag. It then narrows the returned view in memory by vendor, class and GL account.
' Each applied selection is also recorded through AddCondition, so the printed conditions describe
' the rows shown. A scheduled run over 5000 rows becomes an error instead of output, and runReport
' is called only when no error was appended.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine
Imports System.Resources

Namespace Reports.StandardReports
Public Class APCashDisbursementJournal
    Inherits StandardReportBase
    ''' <summary>
    ''' Parameters are added to this in run before ExecuteDataView, and its Populated flag
    ''' afterwards decides between binding the view and the No Data Found error.
    ''' </summary>
    Private spParams As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(request As ASObject) As ASObject

' The numbers between pipes in the AddCondition calls below, such as 34908, match the stringKey
' values loaded here, so a new condition needs an entry in both places.
loadLanguage("{'S_34913':{'text':'Company: ','DE':'Unternehmen: ','stringKey':34913,'ES':'Empresa: ','FR':'Société: '},'S_34907':{'text':'From ','DE':'Von ','stringKey':34907,'ES':'De ','FR':'De '},'S_34912':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':34912,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_34911':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':34911,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_34910':{'text':'GL Account: ','DE':'GL-Konto: ','stringKey':34910,'ES':'Cuenta GL: ','FR':'Compte GL: '},'S_34909':{'text':'Class: ','DE':'Klasse: ','stringKey':34909,'ES':'Clase: ','FR':'Classe: '},'S_34908':{'text':'Vendor: ','DE':'Anbieter: ','stringKey':34908,'ES':'Proveedor: ','FR':'Fournisseur: '},'S_34914':{'text':'Include Credit Card Charges','DE':'Kreditkartengebühren einschließen','stringKey':34914,'ES':'Incluir cargos de tarjeta de crédito','FR':'Inclure les frais de carte de crédit'}}")

        'parms:
        '  CompanyKey - Sometimes called Division
        '  StartDate - Eff date
        '  EndDate - 
        '  GLCompanyKey - 
        '  VendorKey 
        '  ClassKey 
        '  GLAccountKey
        '
        If Not initReport(request) Then Return response

        reportName = "APCashDisbursementJournal"
        rpt = New rptAPPayJournal

        Dim mySession As New DBSession
        mySession.Load("user", userKey, False)

        ' A blank GLCompanyKey becomes -1, which the block further down shows as All Companies. A
        ' value of 0 shows as No Company Specified, and any other value is looked up by name; the
        ' procedure receives the same value.
        Dim m_GLCompany As Long = OverrideBlank(parms("GLCompanyKey"), -1, "")
        ' Collects a DataView filter expression from the optional selections; left empty, the view
        ' is not narrowed.
        Dim rowFilter As String = ""

        spParams.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        spParams.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
        spParams.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
        spParams.AddParameter("@GLCompanyKey", SqlDbType.Int, m_GLCompany)
        spParams.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' A blank flag is sent as 0, and only the value 1 adds the Include Credit Card Charges
        ' condition below.
        spParams.AddParameter("@IncludeCreditCardCharges", SqlDbType.Int, OverrideBlank(parms("IncludeCreditCardCharges"), 0, ""))

        ' Vendor, class and GL account are not sent as parameters; they are applied afterwards
        ' through rowFilter.
        dv = spParams.ExecuteDataView("spRptAPPaymentJournal")
        If spParams.Populated Then
            AddCondition("|34907|From |" & FormatDate(parms("StartDate"), Me.culture, 0) & " to " & FormatDate(parms("EndDate"), Me.culture, 0), 100)

            If OverrideBlank(parms("VendorKey"), 0, "") > 0 Then
                AddCondition("|34908|Vendor: |" & GetCompanyName(parms("VendorKey")), 100)
                ' Credit-card rows are matched on BoughtFromKey and all other rows on VendorKey,
                ' so one vendor selection covers both kinds of entry. The outer parentheses keep
                ' the OR grouped when later clauses are ANDed on. For example, VendorKey 42 gives
                ' ((BoughtFromKey = 42 AND Entity = 'CREDITCARD') OR (VendorKey = 42 and Entity <>
                ' 'CREDITCARD')).
                rowFilter = "((BoughtFromKey = " & parms("VendorKey") & " AND Entity = 'CREDITCARD') OR "
                rowFilter = rowFilter & "(VendorKey = " & parms("VendorKey") & " and Entity <> 'CREDITCARD'))"
            End If
            If OverrideBlank(parms("ClassKey"), 0, "") > 0 Then
                AddCondition("|34909|Class: |" & GetClassName(parms("ClassKey")), 100)
                ' AND is added only when an earlier clause exists, so the expression never starts
                ' with AND. With vendor 42 and class 7, the filter ends in AND ClassKey = 7.
                If Len(rowFilter) > 0 Then
                    rowFilter = rowFilter & " AND ClassKey = " & parms("ClassKey")
                Else
                    rowFilter = rowFilter & "ClassKey = " & parms("ClassKey")
                End If
            End If
            If OverrideBlank(parms("GLAccountKey"), 0, "") > 0 Then
                AddCondition("|34910|GL Account: |" & GetAccountName(parms("GLAccountKey")), 100)
                If Len(rowFilter) > 0 Then
                    rowFilter = rowFilter & " AND GLAccountKey = " & parms("GLAccountKey")
                Else
                    rowFilter = rowFilter & "GLAccountKey = " & parms("GLAccountKey")
                End If
            End If

            ' The GL company label is shown only when the session uses GL companies, while the
            ' procedure gets the value either way.
            If mySession.UseGLCompanies Then
                Select Case m_GLCompany
                    Case -1
                        AddCondition("|34911|All Companies|", 100)
                    Case 0
                        AddCondition("|34912|No Company Specified|", 100)
                    Case Else
                        AddCondition("|34913|Company: |" & GetGLCompanyName(m_GLCompany), 100)
                End Select
            End If
            If OverrideBlank(parms("IncludeCreditCardCharges"), 0, "") = 1 Then
                AddCondition("|34914|Include Credit Card Charges|", 100)
            End If


            ' Set after every clause is built; an empty string leaves all returned rows visible.
            dv.RowFilter = rowFilter


            ' A calendarReportKey above zero marks a scheduled run. Its 5000-row limit counts rows
            ' after the filter just applied, and runs without that key are not limited.
            If OverrideNull(Me.calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
            Else
                rpt.conditions = conditions
                rpt.DataSource = dv
                rpt.AutoNbrVisible = True

            End If
        Else
            appendError("No Data Found", "row", "", "")
        End If

        ' Skipped when either the row-limit error or No Data Found was appended.
        If Not errorsExist Then
            runReport()
        End If

        setEndTime()
        Return response

    End Function

End Class
End Namespace
