' Builds the legacy project budget summary report from request parameters. It reads the grouping,
' filter and page-break options and configures up to two group levels on the report layout. It
' also builds a DataView row-filter string alongside a list of readable filter conditions shown on
' the report. It calls spRptProjectBudgetSummary with company, end date and user, then filters,
' sorts and binds the returned rows client-side. Rendering happens only when no errors were
' recorded.
Imports GALTEVIO.Framework
Imports fi = GALTEVIO.Framework.FrameworkInterop
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
    Public Class LegacyProjectBudgetSummary
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region " Run Report "

        Public Overrides Function run(ByVal request As ASObject) As ASObject
            loadLanguage("{'S_35221':{'text':'End Date: ','DE':'Enddatum: ','stringKey':35221,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_35222':{'text':'Division = ','DE':'Division = ','stringKey':35222,'ES':'División ? ','FR':'Division '},'S_35223':{'text':'Product = ','DE':'Produkt = ','stringKey':35223,'ES':'Producto ? ','FR':'Produit '},'S_35224':{'text':'Advance Billings Included','DE':'Vorababrechnungen inbegriffen','stringKey':35224,'ES':'Facturaciones anticipadas incluidas','FR':'Facturations anticipées incluses'},'S_35220':{'text':'Filter Criteria: ','DE':'Filterkriterien: ','stringKey':35220,'ES':'Criterios de filtro: ','FR':'Critères de filtre : '}}")
            ' When initReport returns False, the response is returned as it stands, before any
            ' parameters are read or any query runs.
            If Not initReport(request) Then Return response

            reportName = "LegacyProjectBudgetSummary"
            rpt = New rptProjectBudgetSummary
            Dim groupBy As String
            groupBy = ""
            Dim whereClause As String = ""
            Dim clientCompanyKeyList As String = ""
            Dim groupByText As String = ""
            Dim ctr As Integer

            Dim currUser As DBSession = New DBSession
            currUser.Load("user", userKey, False)

            ' Blank group-by and advance-billing options fall back to 0. A group level is used
            ' only when GroupByField returns a non-empty field name for its key.
            Dim GroupBy1Key As Integer = u.OverrideBlank(parms("GroupBy1"), 0, "")
            Dim GroupBy2Key As Integer = u.OverrideBlank(parms("GroupBy2"), 0, "")
            Dim AdvBill As Short = u.OverrideBlank(parms("IncludeAdvBill"), 0, "")

            ctr = 0

            '-- Structure the group by commands
            If Len(GroupByField(GroupBy1Key)) > 0 Then
                ' Each field name is stored with a trailing ", " so that ProjectNumber can be
                ' appended later as the final sort key. For example, fields A and B produce the
                ' sort "A, B, ProjectNumber".
                groupBy = GroupByField(GroupBy1Key) & ", "
                rpt.GroupHeader1.DataField = GroupByField(GroupBy1Key)
                rpt.txtHeader1.DataField = GroupByField(GroupBy1Key)
                groupByText = GroupByFieldDisplayName(GroupBy1Key)
                ctr = 0
            Else
                ' An unused level hides both its header and its footer, so no empty group bands
                ' print.
                rpt.GroupHeader1.Visible = False
                rpt.GroupFooter1.Visible = False
            End If
            If Len(GroupByField(GroupBy2Key)) > 0 Then
                groupBy = groupBy & GroupByField(GroupBy2Key) & ", "
                rpt.GroupHeader2.DataField = GroupByField(GroupBy2Key)
                rpt.txtHeader2.DataField = GroupByField(GroupBy2Key)
                ' With both levels set, the text reads "Group By: X, Y" followed by a line break
                ' once it is prefixed at the end of this section.
                If Len(groupByText) > 0 Then groupByText = groupByText & ", "
                groupByText = groupByText & GroupByFieldDisplayName(GroupBy2Key)
                rpt.txtHeader2.Left = ctr
                rpt.txtHeader2.Width = rpt.txtHeader2.Width - ctr
                ctr = ctr + 0.1388888888888889
            Else
                rpt.GroupHeader2.Visible = False
                rpt.GroupFooter2.Visible = False
            End If
            ' The prefix is added only when some level is in use; otherwise the condition added
            ' below is an empty string.
            If Len(groupByText) > 0 Then groupByText = "Group By: " & groupByText & vbCrLf

            '-- WHERE Clause
            addCondition("|35220|Filter Criteria: |", 100)

            Dim sHideZeros = u.OverrideBlank(parms("HideZeros"), 0, "")
            If sHideZeros = 1 Then
                ' Keeps only rows with a non-zero value in at least one unbilled column.
                whereClause = " (LaborUnBilled <> 0 or ERUnBilled <> 0 or MCUnBilled <> 0 or VOUnBilled <> 0 or OrdersUnbilled <> 0)"
            Else
                ' A condition that always holds, so every later filter can be appended with " AND
                ' " unconditionally.
                whereClause = "1 = 1"
            End If

            If u.ValueExists(parms("EndDate")) Then
                addCondition("|35221|End Date: |" + u.FormatDate(parms("EndDate"), culture, 0), 100)
            End If

            addCondition(groupByText, 100)

            If u.OverrideBlank(parms("ClientKey"), 0, "") > 0 Then
                ' Child companies of the chosen client are included. For example, client 5 with
                ' children "7,9" gives " AND (ClientKey = 5 OR ClientKey IN ( 7,9) )".
                clientCompanyKeyList = GetChildCompanyKeys(parms("ClientKey"))
                If clientCompanyKeyList.Length > 0 Then
                    whereClause = whereClause & " AND (ClientKey = " & CLng(parms("ClientKey"))
                    whereClause &= " OR ClientKey IN ( " & clientCompanyKeyList & ") "
                    whereClause = whereClause & ")"
                Else
                    whereClause = whereClause & " AND ClientKey = " & CLng(parms("ClientKey"))
                End If
                ' The label comes from the current user's language lookup, loaded above.
                addCondition(currUser.LangS("Client") & " = " & f.GetCompanyName(parms("ClientKey")), 100)
            End If

            If u.OverrideBlank(parms("ClientDivisionKey"), 0, "") > 0 Then
                whereClause = whereClause & " AND ClientDivisionKey = " & CLng(parms("ClientDivisionKey"))
                addCondition("|35222|Division = |" & f.GetClientDivisionName(parms("ClientDivisionKey")), 100)
            End If

            If u.OverrideBlank(parms("ClientProductKey"), 0, "") > 0 Then
                whereClause = whereClause & " AND ClientProductKey = " & CLng(parms("ClientProductKey"))
                addCondition("|35223|Product = |" & f.GetClientProductName(parms("ClientProductKey")), 100)
            End If

            ' The flag is passed to the report only when it equals 1.
            If AdvBill = 1 Then
                addCondition("|35224|Advance Billings Included|", 100)
                rpt.miIncludeAdvBill = AdvBill
            End If

            '-- Set the break after based on user option
            If parms("Break1") = 1 Then
                ' Forces a page break after each first-level group footer.
                rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            End If
            If parms("Break2") = 1 Then
                rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            End If

            'Set up SP parameters, execute and load dataview
            d.AddParameter("@CompanyKey", SqlDbType.Int, u.DBValue(companyKey))
            d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            ' The stored procedure selects by company, date and user only. Every column named in
            ' whereClause or groupBy must exist in its result for the in-memory filter and sort to
            ' work.
            dv = d.ExecuteDataView("spRptProjectBudgetSummary")

            If d.Populated Then
                ' The filter is applied in memory to the returned rows, not in SQL.
                dv.RowFilter = whereClause
                rpt.conditions = conditions
                dv.Sort = groupBy & "ProjectNumber"
                rpt.DataSource = dv
            Else
                ' Recording an error makes errorsExist true, so runReport is skipped below.
                appendError("No Data Found", "row", "", "")
            End If

            '-- Render the report if no errors, otherwise errors will be handled by the base object
            If Not errorsExist Then runReport()
            ' The end time is recorded on both paths, whether or not the report rendered.
            setEndTime()

            Return response

        End Function

#End Region

    End Class

End Namespace
