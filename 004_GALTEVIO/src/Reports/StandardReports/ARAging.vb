' Builds an accounts receivable aging report from the spRptInvoiceAging stored procedure and
' separately searches for the last date an AR account was in balance. On the report path, run or
' getData(request) calls the private getData, which reads the request parameters into fields, runs
' the procedure and builds the condition lines and the sort order. For the detail layout it also
' looks up projects or campaigns per invoice. run then chooses and configures a layout from those
' same fields before rendering. The balance search starts at getDateOfLastBalance and passes
' through several mutually recursive methods. It steps back month by month, then forward day by
' day, comparing NetOpenAmount with TrialBalance; setBalanceDate turns the outcome into the
' results message. rptARAgingSummary is a standalone summary path that reads its settings from the
' user session.
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Web
Imports System.Windows.Forms
Imports System.Drawing.Printing

Namespace Reports.StandardReports
''' <summary>
''' Fields below carry state between calls, so the order of calls matters: run reads the flags and
''' day periods that getData sets, and the balance search methods share the date cursor and result
''' fields.
''' </summary>
Public Class ARAging
	Inherits StandardReportBase

	Dim summaryView As Boolean
	Dim useOffice As Boolean
	Dim useGLCompany As Boolean
	Dim useClass As Boolean
	Dim days1 As Integer
	Dim days2 As Integer
	Dim days3 As Integer
	''' <summary>
	''' Becomes True only when exportType is 4, and is then passed to whichever layout is chosen.
	''' </summary>
	Dim notToWrap As Boolean = False
	Dim glCompanyKey As Long
	''' <summary>
	''' Comma-separated list of company keys from the request, for example "5,0,12"; it feeds both
	''' the #GLCompanyKeys temp table and the company condition line.
	''' </summary>
	Dim glCompanyKeys As String
	Dim hideMultipleProjects As Boolean
	Dim hideProjectName As Boolean
	Dim hideGroupByOffice As Boolean
	''' <summary>
	''' Set by getData when the chosen sort does not start with OfficeName; run then clears the
	''' first group header's DataField so no group breaks on it.
	''' </summary>
	Dim removeGroup1DataField As Boolean
	''' <summary>
	''' Set only for the plain detail view without account manager, project manager or parent
	''' company grouping; run then clears the second group header's DataField.
	''' </summary>
	Dim removeGroup2DataField As Boolean
	Dim multiCurrency As Integer
	Dim homeCurrencyID As String
	Dim currencyID As String
	''' <summary>
	''' Multiplier from the request currency to the home currency; getNetAmountHC treats values of 0
	''' or less as 1.
	''' </summary>
	Dim exchangeRate As Double = 1
	Dim customizationBarbarian As Integer = 0
	''' <summary>
	''' Below 3, the project query returns project, product and division names; at 3 or above it
	''' returns the campaign name instead.
	''' </summary>
	Dim projectCol As Long = 0
	''' <summary>
	''' False on the first pass of the balance search; getInBalanceInitReturn sets it once the
	''' account is found out of balance today and a month-by-month search must begin.
	''' </summary>
	Dim initComplete As Boolean = False
    ''' <summary>
    ''' Earliest transaction date of the account, read on the first pass; the monthly step back
    ''' never goes earlier than this.
    ''' </summary>
    Dim firstTranDate As Date
    ''' <summary>
    ''' Moving cursor of the balance search; it starts as today, then jumps to day 1 of the current
    ''' month and moves back by months and forward by days.
    ''' </summary>
    Dim startTransDate As Date = Date.Today
    ''' <summary>
    ''' Upper bound of the day-by-day walk, one day past the last day checked; once it has a value,
    ''' getBalanceData(False) stops computing it again.
    ''' </summary>
    Dim finalTranMonthDate As Date?
    Dim GLAccountKey As Integer
	Dim endDate As Date
    ''' <summary>
    ''' Stays -1 until some query reports NetOpenAmount equal to TrialBalance; setBalanceDate treats
    ''' -1 as "no in-balance date was found".
    ''' </summary>
    Dim lastBalanceDay As Integer = -1
	Dim lastBalanceDate As Date
	''' <summary>
	''' Message produced by setBalanceDate and returned to the client under the "results" key.
	''' </summary>
	Dim results As String
	''' <summary>
	''' Set by setBalanceDate when the search has produced a message.
	''' </summary>
	Dim finishLoop As Boolean = False
	''' <summary>
	''' Switches getBalanceDataReturn from monthly steps back to daily steps forward after the first
	''' month that is in balance.
	''' </summary>
	Dim useSingleDayIncrement As Boolean
	''' <summary>
	''' Set when the monthly step back reaches firstTranDate, so that an out-of-balance result there
	''' ends the search instead of stepping back again.
	''' </summary>
	Dim isFinalTranMonth As Boolean = False

	''' <summary>
	''' Renders the report: getData runs first so that every field the layout needs is filled. The
	''' layout is then chosen by customizationBarbarian and summaryView, and the data, view mode,
	''' group changes, logo and column header are applied before runReport is called. Errors from
	''' any step are collected through appendError, and runReport is skipped if any exist.
	''' </summary>
	Public Overrides Function run(ByVal request As ASObject) As ASObject
        ' Loads the translated text used by the condition lines; each "|key|text|" condition added
        ' later refers to one of these string keys, such as 34956 for "Aging as of".
        loadLanguage("{'S_34973':{'text':'Currency = ','DE':'Währung = ','stringKey':34973,'ES':'Moneda ? ','FR':'Monnaie '},'S_34972':{'text':'AR Account: ','DE':'AR-Konto: ','stringKey':34972,'ES':'Cuenta AR: ','FR':'Compte AR: '},'S_34971':{'text':'Only Include Invoices older than ','DE':'Nur Rechnungen einschließen, die älter als ','stringKey':34971,'ES':'Incluya solo facturas anteriores a ','FR':'N’incluez que les factures plus anciennes que '},'S_34970':{'text':'Include Sales Taxes on Advance Billings','DE':'Mehrwertsteuern auf Vorausabrechnungen einschließen','stringKey':34970,'ES':'Incluir impuestos sobre las ventas en facturaciones anticipadas','FR':'Inclure les taxes de vente sur les facturations anticipées'},'S_34977':{'text':'Summary View','DE':'Zusammenfassungsansicht','stringKey':34977,'ES':'Vista de resumen','FR':'Vue sommaire'},'S_34976':{'text':'AE View','DE':'AE-Ansicht','stringKey':34976,'ES':'Vista AE','FR':'Vue AE'},'S_34975':{'text':'AE View with Page Breaks','DE':'AE-Ansicht mit Seitenumbrüchen','stringKey':34975,'ES':'Vista AE con saltos de página','FR':'Vue AE avec pauses de page'},'S_34974':{'text':'Home Currency','DE':'Home Währung','stringKey':34974,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_34957':{'text':'Using Posting Date','DE':'Verwenden des Buchungsdatums','stringKey':34957,'ES':'Uso de la fecha de contabilización','FR':'Utilisation de la date d’affichage'},'S_34956':{'text':'Aging as of ','DE':'Altern ab ','stringKey':34956,'ES':'Envejecimiento a partir de ','FR':'Vieillissement à partir de '},'S_34960':{'text':'Parent Client: ','DE':'Übergeordneter Kunde: ','stringKey':34960,'ES':'Cliente padre: ','FR':'Client parent : '},'S_34963':{'text':'Company: ','DE':'Unternehmen: ','stringKey':34963,'ES':'Empresa: ','FR':'Société: '},'S_34962':{'text':'Company Is Blank','DE':'Unternehmen ist leer','stringKey':34962,'ES':'La empresa está en blanco','FR':'Société est vide'},'S_34959':{'text':'Client: ','DE':'Kunde: ','stringKey':34959,'ES':'Cliente: ','FR':'Client: '},'S_34958':{'text':'Using Due Date','DE':'Verwenden des Fälligkeitsdatums','stringKey':34958,'ES':'Uso de la fecha de vencimiento','FR':'Utilisation de la date d’échéance'},'S_34967':{'text':'Include Invoices','DE':'Rechnungen einschließen','stringKey':34967,'ES':'Incluir facturas','FR':'Inclure les factures'},'S_34966':{'text':'Posted Transactions Only','DE':'Nur gebuchte Buchungen','stringKey':34966,'ES':'Solo transacciones registradas','FR':'Transactions affichées uniquement'},'S_34965':{'text':'Include Unposted Transactions','DE':'Nicht gebuchte Buchungen einschließen','stringKey':34965,'ES':'Incluir transacciones no contabilizadas','FR':'Inclure les transactions nonpostées'},'S_34964':{'text':'Class: ','DE':'Klasse: ','stringKey':34964,'ES':'Clase: ','FR':'Classe: '},'S_34961':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':34961,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_34969':{'text':'Include Unapplied Advance Billings','DE':'Nicht angewendete Vorababrechnungen einschließen','stringKey':34969,'ES':'Incluir facturaciones anticipadas no aplicadas','FR':'Inclure les facturations anticipées non appélisantes'},'S_34968':{'text':'Include Unapplied Receipts','DE':'Nicht angewendete Belege einschließen','stringKey':34968,'ES':'Incluir recibos no aplicados','FR':'Inclure les reçus non appliqués'}}")

		If Not (initReport(request)) Then Return response
        Try

            ' Read before getData, because getData's sorting, project lookup and condition lines
            ' all depend on whether the summary view is on.
            summaryView = u.OverrideBlank(parms("SummaryView"), 0)
			customizationBarbarian = u.OverrideBlank(parms("CustomizationBarbarian"), 0)
			' Fills the fields read below (days periods, useOffice, the hide flags, the
			' removeGroup flags, notToWrap) as well as the conditions list, so none of the layout
			' setup can move above this call.
			Dim ds As DataSet = getData()

			reportName = "ARAging"

            ' The customizationBarbarian layouts only receive notToWrap and the data; conditions,
            ' day periods, view modes and group changes below apply only to the standard layouts.
            If customizationBarbarian = 1 Then
                If summaryView Then
                    rpt = New rptARAgingSummaryBarbarian
                Else
                    rpt = New rptARAgingBarbarian
                End If
                rpt.notToWrap = notToWrap
                If ds.Tables.Count > 0 Then
                    ' Scheduled runs, identified by a calendarReportKey above 0, are refused when
                    ' the first table has more than 5000 rows; an on-demand run of any size still
                    ' gets its DataSource.
                    If u.OverrideNull(calendarReportKey, 0) > 0 And ds.Tables(0).Rows.Count > 5000 Then
                        appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
                    Else
                        rpt.DataSource = ds.Tables(0).DefaultView
                    End If
                End If

            Else
                If summaryView Then
                    rpt = New rptARAgingSummary
                Else
                    rpt = New rptARAging
                    ' Only the detail layout takes ProjectCol, matching the project or campaign
                    ' columns getData fetched for the same value.
                    rpt.ProjectCol = u.OverrideBlank(parms("ProjectCol"), 0)
                End If
                rpt.conditions = conditions
                If ds.Tables.Count > 0 Then
                    If u.OverrideNull(calendarReportKey, 0) > 0 And ds.Tables(0).Rows.Count > 5000 Then
                        appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
                    Else
                        rpt.DataSource = ds.Tables(0).DefaultView
                        ' The detail layout needs the second table, the project or campaign names
                        ' per RealInvoiceKey, to fill its project lines.
                        If Not summaryView Then
                            rpt.UseOffice = useOffice
                            rpt.HideMultiProject = hideMultipleProjects
                            rpt.HideProjectName = hideProjectName
                            rpt.GroupByOffice = hideGroupByOffice
                            rpt.dvProjects = ds.Tables(1).DefaultView
                        Else
                            ' The summary layout's client column heading comes straight from the
                            ' ClientLabel parameter.
                            rpt.txtClient.Text = parms("ClientLabel")
                        End If
                    End If

                End If
                ' The lowercase "days1" to "days3" parameters take priority; otherwise the Period
                ' values that getData read, defaulting to 30, 60 and 90, are used.
                rpt.Days1 = u.OverrideBlank(parms("days1"), days1)
                rpt.Days2 = u.OverrideBlank(parms("days2"), days2)
                rpt.Days3 = u.OverrideBlank(parms("days3"), days3)
                rpt.notToWrap = notToWrap

                ' Only one view applies, in the order AE, then PM, then PC. With the matching page
                ' break flag, each second-level group starts a new page, and the first group
                ' footer and report footer are hidden, so no cross-group totals are printed.
                If Not summaryView Then
                    If u.OverrideBlank(parms("AEView"), 0) > 0 Then
                        rpt.AEView = True
                        If u.OverrideBlank(parms("AEViewPageBreak"), 0) > 0 Then
                            rpt.GroupFooter2.NewPage = NewPage.After
                            rpt.GroupFooter1.Visible = False
                            rpt.ReportFooter.Visible = False
                        End If

                    Else
                        If u.OverrideBlank(parms("PMView"), 0) > 0 Then
                            rpt.PMView = True
                            If u.OverrideBlank(parms("PMViewPageBreak"), 0) > 0 Then
                                rpt.GroupFooter2.NewPage = NewPage.After
                                rpt.GroupFooter1.Visible = False
                                rpt.ReportFooter.Visible = False
                            End If
                        Else
                            If u.OverrideBlank(parms("PCView"), 0) > 0 Then
                                rpt.PCView = True
                                If u.OverrideBlank(parms("PCViewPageBreak"), 0) > 0 Then
                                    rpt.GroupFooter2.NewPage = NewPage.After
                                    rpt.GroupFooter1.Visible = False
                                    rpt.ReportFooter.Visible = False
                                End If
                            End If
                        End If
                    End If
                End If

                ' Pairs with the sort chosen in getData: clearing a DataField stops that header
                ' from grouping on a column the sort did not lead with.
                If removeGroup1DataField Then rpt.GroupHeader1.DataField = ""
                If removeGroup2DataField Then rpt.GroupHeader2.DataField = ""

                ' A logo is set only when exactly one company key was chosen and it is not 0; a
                ' list of several companies or the blank company gets no logo.
                If useGLCompany Then
                    glCompanyKeys = u.OverrideBlank(parms("GLCompanyKeys"), "")
                    If glCompanyKeys <> ("") Then
                        Dim acArray() As String = glCompanyKeys.Split(",")
                        If acArray.Length = 1 Then
                            If acArray(0) <> 0 Then
                                Dim dr As DataRow = f.GetGLCompanyRow(acArray(0))
                                If Not IsNothing(dr) Then
                                    rpt.msGLCompanyLogo = u.OverrideNull(dr("ReportLogo"), "")
                                End If
                            End If
                        End If
                    End If
                End If

                ' Compares the runtime type name, so only the two standard layouts get this
                ' header; the customizationBarbarian layouts never reach this line anyway.
                If rpt.GetType().ToString() = "GALTEVIO.Reports.StandardReports.rptARAging" Or rpt.GetType().ToString() = "GALTEVIO.Reports.StandardReports.rptARAgingSummary" Then
                    ' With advance billings included, the amount column shows the unapplied amount
                    ' rather than the open amount.
                    If u.OverrideBlank(parms("AdvBill"), 0) > 0 Then
                        rpt.TextBox4.Text = "Unapplied Amount"
                    Else
                        rpt.TextBox4.Text = "Open Amount"
                    End If
                End If
            End If
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try


        ' Errors from getData or from the layout setup, including the 5000 row limit, suppress
        ' rendering, but the response is still returned with the end time set.
        If Not errorsExist Then runReport()

		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Returns the report data to the caller instead of rendering it: the same private getData
	''' runs, and its tables go into the response as "report" and, outside the summary view,
	''' "projects".
	''' </summary>
	Public Function getData(ByVal request As ASObject) As ASObject
        If Not (initReport(request)) Then Return response

        summaryView = u.OverrideBlank(parms("SummaryView"), 0)
        customizationBarbarian = u.OverrideBlank(parms("CustomizationBarbarian"), 0)
        Dim ds As DataSet = getData()
        If ds.Tables.Count > 0 Then
            addTable(ds.Tables(0), "report")
            If Not summaryView Then addTable(ds.Tables(1), "projects")
		End If

        Return setResponse()
	End Function

	''' <summary>
	''' Reads the request options into fields, runs spRptInvoiceAging, adds the condition lines and
	''' picks a sort order. For the detail layout it also fetches project or campaign names per
	''' invoice. The result is returned as a DataSet with "report" and "projects" tables; if the
	''' procedure returns nothing or an exception occurs, the DataSet is empty and an error is
	''' recorded.
	''' </summary>
	Private Function getData() As DataSet
        Dim ds As New DataSet
        ' Starts as an empty view so that a second table still exists when the summary view skips
        ' the project lookup.
        Dim dvProjects As New DataView(New DataTable)

        Dim session As New GALTEVIO.Framework.DBSession
        session.Load("user", userKey)
        ' With the "rendarex" customization, every sort below uses ClientName where the default
        ' uses ClientID.
        Dim sleepDogCustomization As Boolean = session.HasCustomization("rendarex")

        ' This local, not the field of the same name, receives the home currency total line used
        ' in the conditions.
        Dim results As String = ""
        Try
            useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0)
            useClass = u.OverrideBlank(parms("UseClass"), 0)
            ' Default aging periods are 30, 60 and 90 days; the same values are passed to the
            ' procedure and later used for the report buckets.
            days1 = u.OverrideBlank(parms("Period1"), 30)
            days2 = u.OverrideBlank(parms("Period2"), 60)
            days3 = u.OverrideBlank(parms("Period3"), 90)
            useOffice = u.OverrideBlank(parms("UseOffice"), 0)
            glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1)
			glCompanyKeys = u.OverrideBlank(parms("GLCompanyKeys"), "")
			hideMultipleProjects = u.OverrideBlank(parms("MultipleProjects"), 0)
			hideProjectName = u.OverrideBlank(parms("HideProjectName"), 0)
			hideGroupByOffice = u.OverrideBlank(parms("GroupByOffice"), 0)
			multiCurrency = u.OverrideBlank(parms("MultiCurrency"), 0)
			currencyID = u.OverrideBlank(parms("CurrencyID"), "")
			homeCurrencyID = u.OverrideBlank(parms("HomeCurrencyID"), "")
			' The extra argument 6 is passed alongside the fallback of 1.0 when reading the rate.
			exchangeRate = u.OverrideBlank(parms("ExchangeRate"), 1.0, , 6)
			projectCol = u.OverrideBlank(parms("ProjectCol"), 0)
			If u.OverrideBlank(parms("exportType"), 2) = 4 Then notToWrap = True

			' Kept open so the #GLCompanyKeys temp table, which SQL Server keeps only for the
			' session that created it, is still there when the stored procedure runs on the same
			' connection.
			d.AutoCloseConnection = False

			d.RemoveParameters()
			' Created even when no company list is given, so it exists whenever the procedure
			' runs.
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
			If glCompanyKeys <> ("") Then
				Dim acArray() As String = glCompanyKeys.Split(",")
				Dim iItemCount As Integer = acArray.Length - 1
				For i As Integer = 0 To iItemCount
					Dim iGLCompanyKey As Long = u.OverrideBlank(acArray(i), 0)
					' Negative keys are skipped, but 0 is inserted, so the blank company can be
					' selected; "5,0,12" yields three rows.
					If iGLCompanyKey >= 0 Then
						d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & iGLCompanyKey.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@AsOfDate", SqlDbType.DateTime, u.DBValue(parms("AsOfDate")))
			d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey"), -1))
            d.AddParameter("@ParentClientKey", SqlDbType.Int, u.DBValue(parms("ParentClientKey"), -1))
            ' Without class filtering the procedure receives NULL rather than -1 for the class.
            If useClass Then
                d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(parms("ClassKey"), -1))
            Else
                d.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
            End If
			' The aging is never limited to one project here.
			d.AddParameter("@ProjectKey", SqlDbType.Int, DBNull.Value)
			d.AddParameter("@PostStatus", SqlDbType.TinyInt, u.OverrideBlank(parms("PostStatus"), 0))
			d.AddParameter("@AdvBill", SqlDbType.TinyInt, u.OverrideBlank(parms("AdvBill"), 0))
			d.AddParameter("@Receipts", SqlDbType.TinyInt, u.OverrideBlank(parms("Receipts"), 0))
			d.AddParameter("@AgingDateOption", SqlDbType.TinyInt, u.OverrideBlank(parms("AgingDateOption"), 1))
			d.AddParameter("@OlderThan", SqlDbType.SmallInt, u.DBValue(parms("OlderThan"), 0))
			d.AddParameter("@ARAccountKey", u.DBValue(parms("ARAccountKey"), 0))
			d.AddParameter("@Days1", SqlDbType.SmallInt, CObj(days1))
			d.AddParameter("@Days2", SqlDbType.SmallInt, CObj(days2))
			d.AddParameter("@Days3", SqlDbType.SmallInt, CObj(days3))
			d.AddParameter("@SummaryOnly", summaryView)
			d.AddParameter("@AdvBillSalesTax", SqlDbType.TinyInt, u.OverrideBlank(parms("AdvBillSalesTax"), 1))

			' -2 is sent when a company list was supplied, whose keys are in #GLCompanyKeys; -1 is
			' sent when there is no list or companies are not used.
			If useGLCompany Then
				If glCompanyKeys.Length > 0 Then
					d.AddParameter("@GLCompanyKey", -2)
				Else
					d.AddParameter("@GLCompanyKey", -1)
				End If
			Else
				d.AddParameter("@GLCompanyKey", -1)
			End If
			d.AddParameter("@Invoices", SqlDbType.TinyInt, u.OverrideBlank(parms("Invoices"), 0))
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)
			d.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, u.DBValue(parms("CurrencyID")))
			d.AddParameter("@CustomizationBarbarian", SqlDbType.Int, CObj(customizationBarbarian))
			d.AddParameter("@ClientKeys", SqlDbType.VarChar, 512, u.DBValue(parms("ClientKeys")))
			d.AddParameter("@LiabilityAccountKey", SqlDbType.Int, u.DBValue(parms("LiabilityAccountKey"), -1))

			dv = d.ExecuteDataView("spRptInvoiceAging")
			' Automatic closing is restored once the procedure has run; it is turned off again
			' below for the project temp table.
			d.AutoCloseConnection = True
			If d.Populated Then
                ' The home currency total line is built only when a specific currency was
                ' requested.
                If currencyID.Length > 0 Then
                    Dim dt As DataTable = dv.ToTable.Copy

                    ' Culture 1033 is the fallback when the user's permissions carry none.
                    results = getNetAmountHC(dt, exchangeRate, currencyID, homeCurrencyID, u.OverrideBlank(MyBase.permissions.Culture, 1033))
                End If

                ' Condition strings use "|stringKey|default text|" followed by a value; key 0
                ' means there is no translation entry for that line.
                addCondition("|34956|Aging as of |" & u.FormatDate(parms("AsOfDate"), MyBase.culture, 0), 100)
                If u.OverrideBlank(parms("AgingDateOption"), 1) = 1 Then
                    ' The invoice date option has no string key and starts on a new line via
                    ' vbCrLf.
                    addCondition(vbCrLf & "Using Invoice Date", 100)
                ElseIf u.OverrideBlank(parms("AgingDateOption"), 1) = 2 Then
                    addCondition("|34957|Using Posting Date|", 100)
                Else
                    addCondition("|34958|Using Due Date|", 100)
                End If
                If u.OverrideBlank(parms("ClientKey"), 0) > 0 Then addCondition("|34959|Client: |" & f.GetCompanyName(parms("ClientKey")), 100)
                Dim clientNames As String = ""
                If u.OverrideBlank(parms("ClientKeys"), "").Length > 0 Then
                    Dim clientKeyList As String = u.OverrideBlank(parms("ClientKeys"), "")
                    Dim arrClientKeys() As String = clientKeyList.Split(",")

                    ' Builds "Name1, Name2, " from each key and then removes the final two
                    ' characters, giving "Name1, Name2".
                    For j As Integer = 0 To arrClientKeys.Length - 1
                        clientNames &= f.GetCompanyName(arrClientKeys(j)) & ", "
                    Next
                    clientNames = clientNames.Substring(0, clientNames.Length - 2)

                    addCondition("|0|Clients: |" & clientNames, 100)
                End If

                If u.OverrideBlank(parms("ParentClientKey"), 0) > 0 Then addCondition("|34960|Parent Client: |" & f.GetCompanyName(parms("ParentClientKey")), 100)
                ' A single key of 0 is shown as "Company Is Blank", a single other key as its
                ' name, and several keys as a comma-joined list of names.
                If useGLCompany Then
                    If glCompanyKeys <> ("") Then
                        Dim acArray() As String = glCompanyKeys.Split(",")
                        Dim values As String = ""
                        If acArray.Length = 1 Then
                            If 0 = acArray(0) Then
                                addCondition("|34962|Company Is Blank|", 100)
                            Else
                                addCondition("|34963|Company: |" & f.GetGLCompanyName(acArray(0)), 100)
                            End If
                        ElseIf acArray.Length = 0 Then
                            addCondition("|34961|All Companies|", 100)
                        Else
                            Dim iItemCount As Integer = acArray.Length - 1
                            For k As Integer = 0 To iItemCount
                                values = values & f.GetGLCompanyName(acArray(k)) & ", "
                            Next
                            values = values.Substring(0, values.Length - 2)
                            addCondition("|0|Companies: |" & values, 100)
                        End If
                    End If
                End If
                If u.OverrideBlank(parms("ClassKey"), 0) > 0 Then addCondition("|34964|Class: |" & f.GetClassName(parms("ClassKey")), 100)

                ' PostStatus 0 includes unposted transactions; any other value limits the report
                ' to posted ones.
                If u.OverrideBlank(parms("PostStatus"), 0) = 0 Then
                    addCondition("|34965|Include Unposted Transactions|", 100)
                Else
                    addCondition("|34966|Posted Transactions Only|", 100)
                End If
                If u.OverrideBlank(parms("Invoices"), 1) > 0 Then addCondition("|34967|Include Invoices|", 100)
                If u.OverrideBlank(parms("Receipts"), 0) > 0 Then addCondition("|34968|Include Unapplied Receipts|", 100)
                If u.OverrideBlank(parms("AdvBill"), 0) > 0 Then
                    addCondition("|34969|Include Unapplied Advance Billings|", 100)
                    If u.OverrideBlank(parms("AdvBillSalesTax"), 0) > 0 Then addCondition("|34970|Include Sales Taxes on Advance Billings|", 100)
                End If
                If u.OverrideBlank(parms("OlderThan"), 0) > 0 Then addCondition("|34971|Only Include Invoices older than |" & u.OverrideBlank(parms("OlderThan"), 0) & " days.", 100)
                If u.OverrideBlank(parms("ARAccountKey"), 0) > 0 Then addCondition("|34972|AR Account: |" & f.GetAccountName(u.OverrideBlank(parms("ARAccountKey"), 0)), 100)

                If multiCurrency = 1 Then
                    If u.OverrideBlank(parms("CurrencyID"), "").Length > 0 Then
                        addCondition("|34973|Currency = |" & u.OverrideBlank(parms("CurrencyID"), ""), 100)
                        ' Adds the foreign to home currency total line from getNetAmountHC, shown
                        ' only when it produced text (rate other than 1).
                        If results.Length > 0 Then addCondition(results, 100)
                    Else
                        addCondition("|34974|Home Currency|", 100)
                    End If
                End If

                ' Only the standard detail layout gets view conditions, a grouping sort and the
                ' project lookup; the summary view and customizationBarbarian layouts take the
                ' Else branch or skip it.
                If (Not summaryView) And customizationBarbarian = 0 Then
                    ' The leading sort keys follow the report groups: OfficeName when grouping by
                    ' office, then the manager or parent company column, then the client, and
                    ' finally Days descending so the oldest items come first within a client.
                    If u.OverrideBlank(parms("AEView"), 0) > 0 Then
                        If u.OverrideBlank(parms("AEViewPageBreak"), 0) > 0 Then
                            addCondition("|0|AM View with Page Breaks|", 100)
                        Else
                            addCondition("|0|AM View|", 100)
                        End If
                        ' Office grouping needs both GroupByOffice (default 1) and useOffice; in
                        ' every other case the first group's DataField is removed because the sort
                        ' no longer starts with OfficeName.
                        If u.OverrideBlank(parms("GroupByOffice"), 1) > 0 Then
                            If useOffice Then
                                If sleepDogCustomization Then
                                    dv.Sort = "OfficeName, AccountManagerName, ClientName, Days DESC"
                                Else
                                    dv.Sort = "OfficeName, AccountManagerName, ClientID, Days DESC"
                                End If
                            Else
                                If sleepDogCustomization Then
                                    dv.Sort = "AccountManagerName, ClientName, Days DESC"
                                Else
                                    dv.Sort = "AccountManagerName, ClientID, Days DESC"
                                End If
                                removeGroup1DataField = True
                            End If
                        Else
                            If sleepDogCustomization Then
                                dv.Sort = "AccountManagerName, ClientName, Days DESC"
                            Else
                                dv.Sort = "AccountManagerName, ClientID, Days DESC"
                            End If
                            removeGroup1DataField = True
                        End If
                    Else
                        If u.OverrideBlank(parms("PMView"), 0) > 0 Then
                            If u.OverrideBlank(parms("PMViewPageBreak"), 0) > 0 Then
                                addCondition("|34975|PM View with Page Breaks|", 100)
                            Else
                                addCondition("|34976|PM View|", 100)
                            End If
                            If u.OverrideBlank(parms("GroupByOffice"), 1) > 0 Then
                                If useOffice Then
                                    If sleepDogCustomization Then
                                        dv.Sort = "OfficeName, ProjectManagerName, ClientName, Days DESC"
                                    Else
                                        dv.Sort = "OfficeName, ProjectManagerName, ClientID, Days DESC"
                                    End If
                                Else
                                    If sleepDogCustomization Then
                                        dv.Sort = "ProjectManagerName, ClientName, Days DESC"
                                    Else
                                        dv.Sort = "ProjectManagerName, ClientID, Days DESC"
                                    End If
                                    removeGroup1DataField = True
                                End If
                            Else
                                If sleepDogCustomization Then
                                    dv.Sort = "ProjectManagerName, ClientName, Days DESC"
                                Else
                                    dv.Sort = "ProjectManagerName, ClientID, Days DESC"
                                End If
                                removeGroup1DataField = True
                            End If
                        Else
                            If u.OverrideBlank(parms("PCView"), 0) > 0 Then

                                If u.OverrideBlank(parms("PCViewPageBreak"), 0) > 0 Then
                                    addCondition("|0|Parent Company View with Page Breaks|", 100)
                                Else
                                    addCondition("|0|Parent Company View|", 100)
                                End If
                                If u.OverrideBlank(parms("GroupByOffice"), 1) > 0 Then
                                    If useOffice Then
                                        If sleepDogCustomization Then
                                            dv.Sort = "OfficeName, ParentCompanyName, ClientName, Days DESC"
                                        Else
                                            dv.Sort = "OfficeName, ParentCompanyName, ClientID, Days DESC"
                                        End If
                                    Else
                                        If sleepDogCustomization Then
                                            dv.Sort = "ParentCompanyName, ClientName, Days DESC"
                                        Else
                                            dv.Sort = "ParentCompanyName, ClientID, Days DESC"
                                        End If
                                        removeGroup1DataField = True
                                    End If
                                Else
                                    If sleepDogCustomization Then
                                        dv.Sort = "ParentCompanyName, ClientName, Days DESC"
                                    Else
                                        dv.Sort = "ParentCompanyName, ClientID, Days DESC"
                                    End If
                                    removeGroup1DataField = True
                                End If
                            Else
                                ' The plain view has no second-level grouping column, so the
                                ' second group's DataField is always removed here.
                                If u.OverrideBlank(parms("GroupByOffice"), 1) > 0 Then
                                    removeGroup2DataField = True
                                    If useOffice Then
                                        If sleepDogCustomization Then
                                            dv.Sort = "OfficeName, ClientName, Days DESC"
                                        Else
                                            dv.Sort = "OfficeName, ClientID, Days DESC"
                                        End If
                                    Else
                                        If sleepDogCustomization Then
                                            dv.Sort = "ClientName, Days DESC"
                                        Else
                                            dv.Sort = "ClientID, Days DESC"
                                        End If
                                        removeGroup1DataField = True
                                    End If
                                Else
                                    ' Without the customization, this branch keeps the row order
                                    ' returned by the procedure.
                                    If sleepDogCustomization Then
                                        dv.Sort = "ClientName, Days DESC"
                                    End If
                                    removeGroup1DataField = True
                                    removeGroup2DataField = True
                                End If
                            End If
                        End If
                    End If
                    ' get projects
                    d.AutoCloseConnection = False

                    ' The sorted invoice keys are copied into a temp table so the project query
                    ' can join on them in one statement.
                    Dim sql As String = "CREATE TABLE #ARAging (RealInvoiceKey INT NULL)"
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, sql, True)

                    ' One INSERT per row of the aging view; rows with a null RealInvoiceKey are
                    ' inserted as 0.
                    For Each drv As DataRowView In dv
                        sql = "INSERT #ARAging (RealInvoiceKey) " & " VALUES ("
                        sql = sql & u.OverrideNull(drv("RealInvoiceKey"), 0)
                        sql = sql & ")"
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    Next

					' pull pm, if null, pulls from invoicesummary
					If projectCol < 3 Then
						sql = "SELECT DISTINCT * "
						sql = sql & "FROM  ( "
						sql = sql & "SELECT b.RealInvoiceKey, p.ProjectNumber + ' - ' + p.ProjectName AS ProjectFullName, "
						sql = sql & "cp.ProductName, cd.DivisionName, null as CampaignFullName  "
						sql = sql & "FROM   #ARAging b (NOLOCK) "
						sql = sql & "INNER JOIN tInvoice i (NOLOCK) ON b.RealInvoiceKey = i.InvoiceKey "
						sql = sql & "INNER JOIN tProject p (NOLOCK) ON i.ProjectKey = p.ProjectKey "
                        sql = sql & "LEFT JOIN tClientProduct cp (nolock) ON p.ClientProductKey = cp.ClientProductKey "
                        sql = sql & "LEFT JOIN tClientDivision cd (nolock) ON p.ClientDivisionKey = cd.ClientDivisionKey "
						sql = sql & "UNION "
                        sql = sql & "SELECT b.RealInvoiceKey, p.ProjectNumber + ' - ' + p.ProjectName, "
                        sql = sql & "cp.ProductName, cd.DivisionName, null as CampaignFullName "
						sql = sql & "FROM   #ARAging b (NOLOCK) "
						sql = sql & "INNER JOIN tInvoiceSummary il (NOLOCK) ON b.RealInvoiceKey = il.InvoiceKey "
                        sql = sql & "INNER JOIN tProject p (NOLOCK) ON il.ProjectKey = p.ProjectKey "
                        sql = sql & "LEFT JOIN tClientProduct cp (nolock) ON p.ClientProductKey = cp.ClientProductKey "
                        sql = sql & "LEFT JOIN tClientDivision cd (nolock) ON p.ClientDivisionKey = cd.ClientDivisionKey "
                        sql = sql & ") AS projects"
					Else
						' At ProjectCol 3 or more, only the campaign of the invoice header is
						' returned, with ProjectFullName, ProductName and DivisionName left null
						' so the column set stays the same.
						sql = "SELECT DISTINCT * "
						sql = sql & "FROM  ( "
						sql = sql & "SELECT b.RealInvoiceKey, null AS ProjectFullName, "
                        sql = sql & "null as ProductName, null as DivisionName, ca.CampaignID + isnull(' - ' + ca.CampaignName, '') AS CampaignFullName "
                        sql = sql & "FROM   #ARAging b (NOLOCK) "
                        sql = sql & "INNER JOIN tInvoice i (NOLOCK) ON b.RealInvoiceKey = i.InvoiceKey "
                        sql = sql & "LEFT JOIN tCampaign ca (nolock) ON i.CampaignKey = ca.CampaignKey "
                        sql = sql & ") AS projects"
                    End If

					dvProjects = d.ExecuteDataView(CommandType.Text, sql)
					d.AutoCloseConnection = True
                Else
                    ' The summary view sorts by ClientName only with the "rendarex" customization
                    ' and the standard layouts.
                    If sleepDogCustomization And customizationBarbarian = 0 Then dv.Sort = "ClientName"
                    addCondition("|34977|Summary View|", 100)
                End If

                ' ToTable follows dv.Sort, so the sort chosen above becomes the row order of the
                ' "report" table that the layout groups on.
                ds.Tables.Add(dv.ToTable.Copy)
                ds.Tables(0).TableName = "report"
                ' Always added, so ds.Tables(1) exists even in the summary view, where it is
                ' empty.
                ds.Tables.Add(dvProjects.ToTable.Copy)
                ds.Tables(1).TableName = "projects"
            Else
                ' An empty result is recorded as an error, so run does not render and the DataSet
                ' is returned with no tables.
                appendError("No Data Found", "row")
            End If


        Catch ex As Exception
			appendError(ex.Message, "row")
        End Try

        Return ds
	End Function

	''' <summary>
	''' Sums NetAmount over all rows in the foreign currency, converts the total with the rate and
	''' rounds it to 2 places. For example, 1000.00 at a rate of 1.25 gives 1250.00, producing text
	''' with both totals and both currency IDs. It returns an empty string when there is no
	''' currency, no rows or an effective rate of 1.
	''' </summary>
	Private Function getNetAmountHC(dt As DataTable, exchangeRate As Double, currencyID As String, homeCurrencyID As String, culture As Integer) As String
		If currencyID.Length = 0 Or dt.Rows.Count = 0 Then Return ""
		' A zero or negative rate is replaced by 1, which the next line then treats as "no
		' conversion", so no line is produced.
		If exchangeRate <= 0 Then exchangeRate = 1
		If exchangeRate = 1 Then Return ""
		'### GET TOT AR HC HERE
		Dim TotalFC As Double
		Dim TotalHC As Double
		For Each r In dt.Rows
			TotalFC += u.OverrideBlank(r("NetAmount"), 0.0, , 2)
		Next
		TotalHC = TotalFC * exchangeRate
		TotalHC = u.Round(TotalHC, 2)

		Dim results As String = u.FormatNumber(TotalFC, culture, 2) & " " & currencyID & " = " & u.FormatNumber(TotalHC, culture, 2) & " " & homeCurrencyID

		Return results
	End Function

	''' <summary>
	''' Runs sptGLAccountGetBalanceData for one account, end date and company, and stores the result
	''' in dt. The balance search methods below call it with their own request objects and then read
	''' dt's first row.
	''' </summary>
	Public Function getBalanceData(ByVal request As ASObject) As ASObject
        If Not (initReport(request)) Then Return response

        d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
        d.AddParameter("@AcctType", 11)
        d.AddParameter("@GLAccountKey", u.DBValue(parms("GLAccountKey"), 0))
		d.AddParameter("@EndDate", parms("EndDate"))
		d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), -1))
        dt = d.ExecuteDataTable("sptGLAccountGetBalanceData")

        addTable(dt)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Entry point of the balance search: it runs a first query with the current cursor and then
    ''' lets getInBalanceInitReturn drive the recursive search. By the time it returns,
    ''' setBalanceDate has normally filled the results message, which is sent back to the client.
    ''' </summary>
    Public Function getDateOfLastBalance(ByVal request As ASObject) As ASObject
        If Not (initReport(request)) Then Return response

		If u.ValueExists(parms("EndDate")) Then endDate = parms("EndDate")
		GLAccountKey = u.OverrideBlank(parms("ARAccountKey"), -1)
		glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1)
		' While the search has not started, the EndDate parameter is replaced by startTransDate,
		' which is today unless changed earlier.
		If Not initComplete Then endDate = startTransDate

		Dim rowTemp As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		rowTemp.addParam("GLAccountKey", GLAccountKey)
		rowTemp.addParam("GLCompanyKey", glCompanyKey)
		rowTemp.addParam("EndDate", endDate)
        getBalanceData(rowTemp)

		getInBalanceInitReturn()

		data.Add("results", results)
		Return setResponse()
	End Function

	''' <summary>
	''' Processes the dt row after each stepped query. In monthly mode, a row in balance switches to
	''' daily mode from the current cursor. A row out of balance steps back another month, or ends
	''' the search at the final month. In daily mode, each matching day is recorded and the walk
	''' continues, and the first mismatch ends the search with the previous day as the last balanced
	''' date.
	''' </summary>
	Private Sub getBalanceDataReturn()
		If dt.Rows.Count > 0 Then
			Dim row As DataRow = dt.Rows(0)
			If useSingleDayIncrement = False Then
				' Amounts are compared with 2 decimals; null values count as 0.0 here.
				If u.OverrideNull(row.Item("NetOpenAmount"), 0.0, 2) = u.OverrideNull(row.Item("TrialBalance"), 0.0, 2) Then
					'Trial Balance is closer, so find last day of transactions going back.
					useSingleDayIncrement = True
					' Bounds the daily walk to one month after the balanced month start; because
					' this gives finalTranMonthDate a value, getBalanceData(False) keeps this
					' bound.
					finalTranMonthDate = startTransDate.AddMonths(1)
					lastBalanceDay = u.OverrideNull(row.Item("TranDays"), 0)
					lastBalanceDate = startTransDate
					getBalanceData(False)
				Else
					If isFinalTranMonth = False Then
						'Still increment by month, need to jump back to the month that was in balance.
						getBalanceData(True)
					Else
                        setBalanceDate(False, False)
                    End If
				End If
			Else
				If u.OverrideNull(row.Item("NetOpenAmount"), 0.0, 2) = u.OverrideNull(row.Item("TrialBalance"), 0.0, 2) Then
					'Days still match, keep decreasing by single day till find a mismatch.
					lastBalanceDay = u.OverrideNull(row.Item("TranDays"), 0)
					lastBalanceDate = startTransDate
					getBalanceData(False)
				Else
					' Marks the day before the first mismatching date as the last date the account
					' was in balance.
					lastBalanceDay = CInt(row.Item("TranDays"))
                    lastBalanceDate = startTransDate.AddDays(-1)
                    setBalanceDate(False, False)
                End If


			End If
		End If
    End Sub

    ''' <summary>
    ''' Handles the first query result. While initComplete is False, it records the first
    ''' transaction date and ends at once if the account balances now or has no trial balance and no
    ''' transaction days. Otherwise it moves the cursor to day 1 of the current month and starts the
    ''' search. Once initComplete is True, a balanced row starts the daily walk and an unbalanced
    ''' one steps back a month.
    ''' </summary>
    Private Sub getInBalanceInitReturn()
		If dt.Rows.Count > 0 Then
			Dim row As DataRow = dt.Rows(0)
			If initComplete = False Then
				firstTranDate = u.OverrideNull(row.Item("FirstTran"), Date.MinValue)
				If u.OverrideNull(row.Item("NetOpenAmount"), -1.0, 2) = u.OverrideNull(row.Item("TrialBalance"), -1.0, 2) Then
					lastBalanceDay = u.OverrideNull(row.Item("TranDays"), 0)
					lastBalanceDate = u.OverrideNull(row.Item("LastTran"), Date.MinValue)
                    setBalanceDate(True, False)
                ElseIf (u.OverrideNull(row.Item("TrialBalance"), -1) = -1) And (u.OverrideNull(row.Item("TranDays"), -1) = -1) Then
                    setBalanceDate(False, True)
                Else
					' Subtracting the day of the month and adding 1 gives day 1 of the current
					' month; on the 17th, the cursor moves back 16 days.
					startTransDate = DateTime.Now.AddDays(-DateTime.Now.Day + 1)
					initComplete = True
                    getInBalanceInit()
                    finishLoop = False
                End If
			Else
				If u.OverrideNull(row.Item("NetOpenAmount"), 0.0, 2) = u.OverrideNull(row.Item("TrialBalance"), 0.0, 2) Then
					getBalanceData(False)
				Else
					getBalanceData(True)
				End If
			End If

		End If
    End Sub

    ''' <summary>
    ''' Resets lastBalanceDay to -1 so that, unless a later query balances, setBalanceDate reports
    ''' "never been in balance". It then queries at the cursor and returns to
    ''' getInBalanceInitReturn, now with initComplete True.
    ''' </summary>
    Private Sub getInBalanceInit()
        lastBalanceDay = -1
		Dim rowTemp As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		rowTemp.addParam("GLAccountKey", GLAccountKey)
		rowTemp.addParam("GLCompanyKey", glCompanyKey)
		If initComplete Then rowTemp.addParam("EndDate", startTransDate)
		getBalanceData(rowTemp)

		getInBalanceInitReturn()
    End Sub

    ''' <summary>
    ''' With findMonth, it moves the cursor to day 1 of the previous month and queries, or clamps to
    ''' firstTranDate and marks the final month. Without findMonth, it moves the cursor forward one
    ''' day and queries while the cursor is still before the bound. Each query's result is handled
    ''' by getBalanceDataReturn, which calls back here, so the search proceeds by recursion until
    ''' setBalanceDate runs.
    ''' </summary>
    Private Sub getBalanceData(findMonth As Boolean)
		If findMonth Then
			' A month-7 cursor becomes day 1 of month 6 in the same year; January wraps to day 1
			' of December of the previous year.
			If (startTransDate.Month <> 1) Then
				startTransDate = New Date(startTransDate.Year, startTransDate.AddMonths(-1).Month, 1)
			Else
				startTransDate = New Date(startTransDate.Year - 1, 12, 1)
			End If
			If startTransDate >= firstTranDate Then
                Dim rowTemp As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                rowTemp.addParam("GLAccountKey", GLAccountKey)
				rowTemp.addParam("GLCompanyKey", glCompanyKey)
				rowTemp.addParam("EndDate", startTransDate)
                getBalanceData(rowTemp)
                getBalanceDataReturn()
            Else
				' Stepping earlier than the first transaction is clamped to that date, and this
				' last query is followed by setBalanceDate, so the search ends here.
				If startTransDate < firstTranDate Then startTransDate = firstTranDate
				isFinalTranMonth = True
                Dim rowTemp As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                rowTemp.addParam("GLAccountKey", GLAccountKey)
				rowTemp.addParam("GLCompanyKey", glCompanyKey)
				rowTemp.addParam("EndDate", startTransDate)
                getBalanceData(rowTemp)
                getBalanceDataReturn()
                setBalanceDate(False, False)
            End If
		Else
			' When getBalanceDataReturn has not already set a bound, the bound becomes the last
			' day of the cursor's month: day 1 of the next month minus one day.
			If Not finalTranMonthDate.HasValue Then ' Action has not been stopped yet.

                finalTranMonthDate = startTransDate.AddMonths(1)
				finalTranMonthDate = Date.Parse(CStr(finalTranMonthDate.Value)).AddDays(-1)

            End If

            startTransDate = startTransDate.AddDays(1)
			' The walk continues only while the bound is strictly later than the new cursor; once
			' it is reached, the search ends with the last recorded balanced date.
			If finalTranMonthDate > startTransDate Then
                Dim rowTemp As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                rowTemp.addParam("GLAccountKey", GLAccountKey)
				rowTemp.addParam("GLCompanyKey", glCompanyKey)
				rowTemp.addParam("EndDate", startTransDate)
                getBalanceData(rowTemp)
                getBalanceDataReturn()

            Else
                setBalanceDate(False, False)
            End If
        End If
	End Sub

	''' <summary>
	''' Turns the search state into the results message. A negative lastBalanceDay means no
	''' in-balance row was found, split into "no transactions" and "never been in balance".
	''' Otherwise the message is either "currently in balance" or the last balanced date in short
	''' date form. finishLoop is always set.
	''' </summary>
	Private Sub setBalanceDate(Optional ByVal balanceAtStart As Boolean = False, Optional ByVal noTransactions As Boolean = False)
		If lastBalanceDay < 0 Then
			If noTransactions Then
				results = "This account has no transactions"
			Else
				results = "This account has never been in balance"
			End If
		Else
			If Not balanceAtStart Then
				results = "Last Date of account balance: " & lastBalanceDate.ToShortDateString
			Else
				results = "The account is currently in balance"
			End If
		End If

		finishLoop = True
    End Sub

    ''' <summary>
    ''' Renders the summary layout directly, without getData. Class and company filtering follow the
    ''' user session's UseClasses and UseGLCompanies settings instead of request flags, and a single
    ''' GLCompanyKey is passed instead of a key list. The view from the procedure is bound as is,
    ''' without a copy or a sort.
    ''' </summary>
    Public Function rptARAgingSummary(ByVal request As ASObject) As ASObject
        If Not (initReport(request)) Then Return response
        summaryView = True
        reportName = "ARAging"
		rpt = New rptARAgingSummary
		Dim session As New GALTEVIO.Framework.DBSession
		session.Load("user", userKey)
		' Periods default to 30, 60 and 90 days when the request leaves them blank.
		Dim days As Integer() = New Integer() {30, 60, 90}

		days(0) = u.OverrideBlank(parms("Period1"), 30)
		days(1) = u.OverrideBlank(parms("Period2"), 60)
		days(2) = u.OverrideBlank(parms("Period3"), 90)
		' This local, not the field, receives the exportType 4 check and is what the layout gets
		' below.
		Dim notToWrap As Boolean = False
		If u.OverrideBlank(parms("exportType"), 2) = 4 Then notToWrap = True

        multiCurrency = u.OverrideBlank(parms("MultiCurrency"), False)

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		d.AddParameter("@AsOfDate", SqlDbType.DateTime, u.DBValue(parms("AsOfDate")))
		d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey"), -1))
		d.AddParameter("@ParentClientKey", SqlDbType.Int, u.DBValue(parms("ParentClientKey"), -1))
		If session.UseClasses Then
			d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(parms("ClassKey"), -1))
		Else
			d.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
		End If
		d.AddParameter("@ProjectKey", SqlDbType.Int, DBNull.Value)
		d.AddParameter("@PostStatus", SqlDbType.TinyInt, u.OverrideBlank(parms("PostStatus"), 0))
		d.AddParameter("@AdvBill", SqlDbType.TinyInt, u.OverrideBlank(parms("AdvBill"), 0))
		d.AddParameter("@Receipts", SqlDbType.TinyInt, u.OverrideBlank(parms("Receipts"), 0))
		d.AddParameter("@AgingDateOption", SqlDbType.TinyInt, u.OverrideBlank(parms("AgingDateOption"), 1))
		d.AddParameter("@OlderThan", SqlDbType.SmallInt, u.DBValue(parms("OlderThan"), 0))
		d.AddParameter("@ARAccountKey", u.DBValue(parms("ARAccountKey"), 0))
		d.AddParameter("@Days1", SqlDbType.SmallInt, CObj(days(0)))
		d.AddParameter("@Days2", SqlDbType.SmallInt, CObj(days(1)))
		d.AddParameter("@Days3", SqlDbType.SmallInt, CObj(days(2)))
		' Always True at this point, because the method set summaryView above.
		d.AddParameter("@SummaryOnly", SqlDbType.TinyInt, summaryView)
		If session.UseGLCompanies Then
			d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), -1))
		Else
			d.AddParameter("@GLCompanyKey", -1)
		End If
		d.AddParameter("@Invoices", SqlDbType.TinyInt, u.OverrideBlank(parms("Invoices"), 0))
		d.AddParameter("@AdvBillSalesTax", SqlDbType.TinyInt, u.OverrideBlank(parms("AdvBillSalesTax"), 1))
		d.AddParameter("@UserKey", SqlDbType.Int, userKey)
		d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(parms("CurrencyID")))
		dv = d.ExecuteDataView("spRptInvoiceAging")
		If d.Populated Then

            addCondition("|34956|Aging as of |" & u.FormatDate(parms("AsOfDate"), MyBase.culture, 0), 100)
            If u.OverrideBlank(parms("AgingDateOption"), 1) = 1 Then
                addCondition(vbCrLf & "Using Invoice Date", 100)
            ElseIf u.OverrideBlank(parms("AgingDateOption"), 1) = 2 Then
                addCondition("|34957|Using Posting Date|", 100)
            Else
                addCondition("|34958|Using Due Date|", 100)
            End If
            If u.OverrideBlank(parms("ClientKey"), 0) > 0 Then addCondition("|34959|Client: |" & f.GetCompanyName(parms("ClientKey")), 100)
            If u.OverrideBlank(parms("ParentClientKey"), 0) > 0 Then addCondition("|34960|Parent Client: |" & f.GetCompanyName(parms("ParentClientKey")), 100)
            If session.UseGLCompanies Then
                ' GLCompanyKey 0 shows "Company Is Blank", -1 (also the fallback) shows "All
                ' Companies", and any other key shows that company's name.
                Select Case u.OverrideBlank(parms("GLCompanyKey"), -1)
                    Case 0
                        addCondition("|34962|Company Is Blank|", 100)
                    Case -1
                        addCondition("|34961|All Companies|", 100)
                    Case Else
                        addCondition("|34963|Company: |" & f.GetGLCompanyName(parms("GLCompanyKey")), 100)
                End Select

            End If
            If u.OverrideBlank(parms("ClassKey"), 0) > 0 Then addCondition("|34964|Class: |" & f.GetClassName(parms("ClassKey")), 100)
            If u.OverrideBlank(parms("PostStatus"), 0) = 0 Then
                addCondition("|34965|Include Unposted Transactions|", 100)
            Else
                addCondition("|34966|Posted Transactions Only|", 100)
            End If
            If u.OverrideBlank(parms("Invoices"), 1) > 0 Then addCondition("|34967|Include Invoices|", 100)
            If u.OverrideBlank(parms("Receipts"), 0) > 0 Then addCondition("|34968|Include Unapplied Receipts|", 100)
            If u.OverrideBlank(parms("AdvBill"), 0) > 0 Then
                addCondition("|34969|Include Unapplied Advance Billings|", 100)
                If u.OverrideBlank(parms("AdvBillSalesTax"), 0) > 0 Then addCondition("|34970|Include Sales Taxes on Advance Billings|", 100)
            End If
            If u.OverrideBlank(parms("OlderThan"), 0) > 0 Then addCondition("|34971|Only Include Invoices older than |" & u.OverrideBlank(parms("OlderThan"), 0) & " days.", 100)
            If u.OverrideBlank(parms("ARAccountKey"), 0) > 0 Then addCondition("|34972|AR Account: |" & f.GetAccountName(u.OverrideBlank(parms("ARAccountKey"), 0)), 100)
            ' Unlike getData, the "Summary View" line depends on the SummaryView parameter, even
            ' though this layout is always the summary.
            If u.OverrideBlank(parms("SummaryView"), 0) > 0 Then addCondition("|34977|Summary View|", 100)
            If multiCurrency <> 0 Then
                If u.OverrideBlank(parms("CurrencyID"), "").Length > 0 Then
                    addCondition("|34973|Currency = |" & u.OverrideBlank(parms("CurrencyID"), ""), 100)
                Else
                    addCondition("|34974|Home Currency|", 100)
                End If
            End If

            ' The client column heading comes from the session's language text for "Client", not
            ' from a ClientLabel parameter as in run.
            rpt.txtClient.Text = session.LangS("Client")
			rpt.conditions = conditions
			rpt.DataSource = dv
			rpt.Days1 = days(0)
			rpt.Days2 = days(1)
			rpt.Days3 = days(2)
			rpt.notToWrap = notToWrap
		Else
			appendError("No Data Found", "row")
		End If
		' Rendering happens only when the procedure returned data; "No Data Found" otherwise
		' suppresses it.
		If errorsExist = False Then runReport()
		setEndTime()
		Return response
	End Function
End Class
End Namespace
