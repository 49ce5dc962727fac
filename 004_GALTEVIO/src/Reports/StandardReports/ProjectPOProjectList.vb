' Produces the project purchase-order line report from a single view query, filtered by the
' request parameters. Each filter appends a SQL clause and a matching condition line, whose
' numeric key and English text correspond to entries in the language table loaded at the start of
' run. The rows are ordered and bound to the report, except when a scheduled run returns more than
' 5000 rows; then an error replaces the output.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
    Public Class ProjectPOProjectList
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

        Public Overrides Function run(ByVal request As ASObject) As ASObject
            ' Loads localized text for the condition keys that addCondition uses below, each with
            ' English, German, Spanish and French entries.
            loadLanguage("{'S_35410':{'text':'Only Open PO\'s','DE':'Nur Open PO es','stringKey':35410,'ES':'Sólo Open PO\'s','FR':'Seuls les PO ouverts'},'S_35411':{'text':'Currency = ','DE':'Währung = ','stringKey':35411,'ES':'Moneda ? ','FR':'Monnaie '},'S_35408':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35408,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'},'S_35409':{'text':'Overbilled Lines Only','DE':'Nur überrechnungte Linien','stringKey':35409,'ES':'Solo líneas sobrefacturadas','FR':'Lignes surfacturées seulement'},'S_35406':{'text':'Status = ','DE':'Status = ','stringKey':35406,'ES':'Estado ? ','FR':'Statut '},'S_35407':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35407,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35404':{'text':'Client: ','DE':'Kunde: ','stringKey':35404,'ES':'Cliente: ','FR':'Client: '},'S_35405':{'text':'Account Manager: ','DE':'Account-Manager: ','stringKey':35405,'ES':'Gerente de cuenta: ','FR':'Gestionnaire de compte: '},'S_35403':{'text':'Project: ','DE':'Projekt: ','stringKey':35403,'ES':'Proyecto: ','FR':'Projet: '},'S_35412':{'text':'Home Currency','DE':'Home Währung','stringKey':35412,'ES':'Moneda local','FR':'Monnaie d’accueil'}}")
            If Not initReport(request) Then
                Return response
            End If

            reportName = "ProjectPOProjectList"
            rpt = New rptPOProjectList

            ' When true, rows are limited to GL companies the current user can access.
            Dim glRestricted As Boolean = restrictToGLCompany()

            Dim isMultiCurrency As Boolean = False
            If u.OverrideBlank(parms("MultiCurrency"), 0) = 1 Then isMultiCurrency = True
            Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")

            ' Every query is scoped to the current company, and later filters are appended with
            ' "and".
            Dim sql As String = "Select * from vReport_ProjectPOProjectList Where CompanyKey = " & companyKey
            If u.OverrideBlank(parms("ProjectKey"), 0) > 0 Then
                ' CLng converts the key to a number before it is put into the SQL text.
                sql &= " and LineProjectKey = " & CLng(parms("ProjectKey"))
                addCondition("|35403|Project: |" & f.GetProjectName(parms("ProjectKey")))
            End If

            If u.OverrideBlank(parms("ClientKey"), 0) > 0 Then
                sql &= " and ClientKey = " & CLng(parms("ClientKey"))
                addCondition("|35404|Client: |" & f.GetCompanyName(parms("ClientKey")))
            End If

            If u.OverrideBlank(parms("AccountManager"), 0) > 0 Then
                sql &= " and AccountManager = " & CLng(parms("AccountManager"))
                addCondition("|35405|Account Manager: |" & f.GetUserName(parms("AccountManager")))
            End If

            ' A positive status key filters on that status, -2 selects inactive projects and -1
            ' selects active ones. Any other numeric value adds no status filter. A missing or
            ' non-numeric value defaults to active projects only.
            If IsNumeric(parms("ProjectStatusKey")) Then
                If parms("ProjectStatusKey") > 0 Then
                    sql &= " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
                    addCondition("|35406|Status = |" & f.GetStatusName(parms("ProjectStatusKey")))
                ElseIf parms("ProjectStatusKey") = -2 Then
                    sql &= " and Active = 0"
                    addCondition("|35407|Status = All Inactive|")
                ElseIf parms("ProjectStatusKey") = -1 Then
                    sql &= " and Active = 1"
                    addCondition("|35408|Status = All Active|")
                End If
            Else
                sql &= " and Active = 1"
                addCondition("|35408|Status = All Active|")
            End If

            If u.OverrideBlank(parms("Overbilled"), 0) = 1 Then
                ' A negative open amount marks a line billed beyond its amount.
                sql &= " and OpenAmount < 0"
                addCondition("|35409|Overbilled Lines Only|")
            End If

            If u.OverrideBlank(parms("OpenOnly"), 0) = 1 Then
                sql &= " and LineClosed = 0"
                addCondition("|35410|Only Open PO's|")
            End If

            If glRestricted Then
                sql &= " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
            End If


            ' The currency ID is escaped, and isnull makes an empty ID match rows with a null or
            ' blank CurrencyID. Those rows are shown as the home currency.
            If isMultiCurrency Then
                sql &= " and isnull(CurrencyID, '') = '" & u.SQLEscape(currencyID) & "' "
                If currencyID.Length > 0 Then addCondition("|35411|Currency = |" & currencyID)
                If currencyID.Length = 0 Then addCondition("|35412|Home Currency|")

            End If

            sql &= " Order By ProjectNumber, VendorID, PurchaseOrderNumber, LineNumber"

            dv = d.ExecuteDataView(CommandType.Text, sql)
            If d.Populated Then
                ' Only scheduled runs, which have a calendar report key above 0, are refused above
                ' 5000 rows. Interactive runs bind any count.
                If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.")
                Else
                    rpt.conditions = conditions
                    rpt.DataSource = dv

                End If
            Else
                appendError("No Data Found")
            End If
            ' The report is rendered only when no error was recorded, whether from no data or from
            ' the row limit.
            If Not errorsExist Then runReport()

            setEndTime()
            Return response
        End Function
    End Class
End Namespace
