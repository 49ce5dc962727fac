' Produces a billable-hour summary report from the chargeability stored procedure, filtered by
' office, department, user, client, GL company and team, and grouped by up to three chosen fields.
' run first writes the GL company and team key lists into session temp tables, then calls the
' procedure on the same open connection. It then narrows the rows client side with DataView
' filters, configures the report's group sections, and either renders the report or hands the data
' back as a table. getCounts repeats the office and department count queries for the caller, and
' getGoogleString returns a query string built by Functions. myGroupBy maps the numeric grouping
' codes to the column names used for both report grouping and sorting.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
''' <summary>
''' Report class run through the StandardReportBase pipeline: init, add conditions, set
''' rpt.DataSource, then runReport or return the data.
''' </summary>
Public Class ProjectBillableHourSummary
    Inherits Framework.StandardReportBase
    Private General As New GALTEVIO.Framework.Functions
    ''' <summary>
    ''' Shared data access object used for the temp tables, the stored procedure and the count
    ''' queries; run switches its AutoCloseConnection flag off and back on.
    ''' </summary>
    Private db As GALTEVIO.Framework.DAL = d

#Region " public mProjectBillableHourSummary(ByVal Request As ASObject) As ASObject "

    ''' <summary>
    ''' Returns the response from setResponse, carrying either the rendered report, a "dsTable" data
    ''' entry, or errors added by appendError.
    ''' </summary>
    Public Overrides Function run(request As ASObject) As ASObject
       ' Localized labels keyed by string key; the numeric keys in the addCondition strings below,
       ' such as 37348 for Year, refer to entries in this table.
       loadLanguage("{'S_35342':{'stringKey':35342,'FR':'Mois: ','DE':'Monat: ','ES':'Mes: ','text':'Month: '},'S_37350':{'text':'Number Of Months: ','DE':'Anzahl der Monate: ','stringKey':37350,'ES':'Número de meses: ','FR':'Nombre de mois: '},'S_35345':{'stringKey':35345,'FR':'Bureau: ','DE':'Büro: ','ES':'Oficina: ','text':'Office: '},'S_37362':{'text':'Group By = Office','DE':'Gruppieren nach = Büro','stringKey':37362,'ES':'Grupo por = Oficina','FR':'Groupe par = Bureau'},'S_37353':{'text':'Department: ','DE':'Abteilung: ','stringKey':37353,'ES':'Departamento: ','FR':'Département: '},'S_36791':{'text':'Parent Client: ','DE':'Übergeordneter Kunde: ','stringKey':36791,'ES':'Cliente principal: ','FR':'Client parent : '},'S_35349':{'stringKey':35349,'FR':'Produit: ','DE':'Produkt: ','ES':'Producto: ','text':'Product: '},'S_35348':{'stringKey':35348,'FR':'Division: ','DE':'Aufteilung: ','ES':'División: ','text':'Division: '},'S_37349':{'text':'Month: ','DE':'Monat: ','stringKey':37349,'ES':'Mes: ','FR':'Mois: '},'S_37348':{'text':'Year: ','DE':'Jahr: ','stringKey':37348,'ES':'año: ','FR':'Année: '},'S_37359':{'text':'Suppress zero rows','DE':'Unterdrücken von Nullzeilen','stringKey':37359,'ES':'Suprimir filas cero','FR':'Supprimer zéro ligne'},'S_37358':{'text':'Labor Budget: ','DE':'Arbeitsbudget: ','stringKey':37358,'ES':'Presupuesto laboral: ','FR':'Budget du travail: '},'S_37361':{'text':'Group By = Office and Department','DE':'Gruppe nach = Büro und Abteilung','stringKey':37361,'ES':'Grupo Por = Oficina y Departamento','FR':'Groupe par = Bureau et Département'},'S_35341':{'stringKey':35341,'FR':'Année: ','DE':'Jahr: ','ES':'año: ','text':'Year: '},'S_37363':{'text':'Group By = Department','DE':'Gruppe nach = Abteilung','stringKey':37363,'ES':'Grupo por = Departamento','FR':'Groupe par = Département'},'S_35351':{'stringKey':35351,'FR':'Supprimer zéro rangées','DE':'Unterdrücken von Nullzeilen','ES':'Suprimir cero filas','text':'Suppress zero rows'},'S_35350':{'stringKey':35350,'FR':'Budget du travail: ','DE':'Arbeitsbudget: ','ES':'Presupuesto Laboral: ','text':'Labor Budget: '},'S_35353':{'stringKey':35353,'FR':'Groupe par bureau et département','DE':'Gruppe nach = Büro und Abteilung','ES':'Agrupar por oficina y departamento','text':'Group By = Office and Department'},'S_35344':{'stringKey':35344,'FR':'Inclure des projets non facturables','DE':'Nicht fakturierbare Projekte einschließen','ES':'Incluir proyectos no facturables','text':'Include Non Billable Projects'},'S_35347':{'stringKey':35347,'FR':'Client: ','DE':'Kunde: ','ES':'Cliente: ','text':'Client: '},'S_35346':{'stringKey':35346,'FR':'Département: ','DE':'Abteilung: ','ES':'Departamento: ','text':'Department: '},'S_37352':{'text':'Office: ','DE':'Büro: ','stringKey':37352,'ES':'Oficina: ','FR':'Bureau: '},'S_37355':{'text':'Client: ','DE':'Kunde: ','stringKey':37355,'ES':'Cliente: ','FR':'Client: '},'S_37354':{'text':'Parent Client: ','DE':'Übergeordneter Kunde: ','stringKey':37354,'ES':'Cliente principal: ','FR':'Client parent : '},'S_37357':{'text':'Product: ','DE':'Produkt: ','stringKey':37357,'ES':'Producto: ','FR':'Produit: '},'S_37356':{'text':'Division: ','DE':'Aufteilung: ','stringKey':37356,'ES':'División: ','FR':'Division: '},'S_35352':{'stringKey':35352,'FR':'Société GL:','DE':'Firma GL:','ES':'Empresa GL:','text':'GL Company:'},'S_35355':{'stringKey':35355,'FR':'Groupe par \\' Département','DE':'Gruppe nach = Abteilung','ES':'Agrupar por Departamento','text':'Group By = Department'},'S_35343':{'stringKey':35343,'FR':'Nombre de mois: ','DE':'Anzahl der Monate: ','ES':'Número de meses: ','text':'Number Of Months: '},'S_37360':{'text':'GL Company:','DE':'Firma GL:','stringKey':37360,'ES':'Empresa GL:','FR':'Société GL:'},'S_37351':{'text':'Include Non Billable Projects','DE':'Nicht fakturierbare Projekte einschließen','stringKey':37351,'ES':'Incluir proyectos no facturables','FR':'Inclure les projets non facturés'},'S_35354':{'stringKey':35354,'FR':'Groupe par bureau','DE':'Gruppieren nach = Büro','ES':'Agrupar por oficina','text':'Group By = Office'}}")

        ' If initialization fails, the base response is returned as is and none of the queries
        ' run.
        If Not initReport(request, False, False) Then
            Return Me.response
        End If

        Dim dvRpt As DataView
        Dim dtRpt As New DataTable
        Dim dbTeam As New DBSession
        Dim i As Integer

        reportName = "ProjectBillableHourSummary"
        rpt = New rptBillableSummary

        dbTeam.Load("user", userKey, False)

        ' Each key list is a comma-separated string; an empty string means no filter on that
        ' field.
        Dim glCompanies As String = OverrideBlank(parms("GLCompanyKeys"), "")

        Dim departmentKeys As String = OverrideBlank(parms("DepartmentKeys"), "")
        Dim officeKeys As String = OverrideBlank(parms("OfficeKeys"), "")
        Dim userKeys As String = OverrideBlank(parms("UserKeys"), "")
        Dim teams As String = OverrideBlank(parms("TeamKeys"), "")
        Dim googleFinancials As Boolean = parms("GoogleFinancials")

        ' Builds a readable list of office names for the report conditions; a key equal to 0 is
        ' shown as "Is Blank" instead of being looked up. For example, "0,12" becomes "Is Blank,
        ' <name of office 12>".
        Dim oficeNames As String = ""
        If officeKeys.Length > 0 Then
            Dim arKeys() As String = officeKeys.Split(",")
            Dim hasOffices As Boolean = False
            For Each sKey As String In arKeys
                ' The string key is compared with the number 0, so a key such as "0" matches; any
                ' other key goes through Long.Parse.
                If sKey = 0 Then
                    oficeNames &= "Is Blank, "
                Else
                    oficeNames &= General.GetOfficeName(Long.Parse(sKey)) & ", "
                End If
                hasOffices = True
            Next
            ' Removes the trailing ", " added after the last name.
            If hasOffices Then
                oficeNames = oficeNames.Substring(0, oficeNames.Length - 2)
            End If
        End If

        Dim depName As String = ""
        If departmentKeys.Length > 0 Then
            Dim arKeys() As String = departmentKeys.Split(",")
            Dim hasDepartments As Boolean = False
            For Each sKey As String In arKeys
                If sKey = 0 Then
                    depName &= "Is Blank, "
                Else
                    depName &= General.GetDepartmentName(Long.Parse(sKey)) & ", "
                End If
                hasDepartments = True
            Next
            If hasDepartments Then
                depName = depName.Substring(0, depName.Length - 2)
            End If
        End If

        Dim usrNames As String = ""
        If userKeys.Length > 0 Then
            Dim arKeys() As String = userKeys.Split(",")
            Dim hasUsers As Boolean = False
            For Each sKey As String In arKeys
                If sKey = 0 Then
                    usrNames &= "Is Blank, "
                Else
                    usrNames &= General.GetUserName(Long.Parse(sKey)) & ", "
                End If
                hasUsers = True
            Next
            If hasUsers Then
                usrNames = usrNames.Substring(0, usrNames.Length - 2)
            End If
        End If

        ' Keeping the connection open lets the temp tables created next stay in the same database
        ' session until the stored procedure call below; AutoCloseConnection is set back to True
        ' only after that call.
        db.AutoCloseConnection = False
        db.RemoveParameters(False)
        ' The temp table is created even when no GL companies were chosen, so it exists either way
        ' when the procedure runs.
        db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
        If glCompanies <> "" Then
            Dim strArray() As String = glCompanies.Split(",")
            Dim iGLComp As Long
            For i = 0 To strArray.Length - 1
                iGLComp = OverrideBlank(strArray(i), 0L, "")
                ' Only values of -1 or above are inserted; anything lower is skipped.
                If iGLComp >= -1 Then
                    db.RemoveParameters(False)
                    db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & iGLComp.ToString & ")", True)
                End If
            Next
        End If

        db.AutoCloseConnection = False
        db.RemoveParameters(False)
        ' Same pattern as the GL company table: the table always exists, and team keys of -1 or
        ' above are inserted one row at a time.
        db.ExecNonQuery(CommandType.Text, "CREATE TABLE #TeamKeys (TeamKey int NULL)", True)
        If teams <> "" Then
            Dim strArray() As String = teams.Split(",")
            Dim iTeamKey As Long
            For i = 0 To strArray.Length - 1
                iTeamKey = OverrideBlank(strArray(i), 0L, "")
                If iTeamKey >= -1 Then
                    db.RemoveParameters(False)
                    db.ExecNonQuery(CommandType.Text, "INSERT #TeamKeys (TeamKey) VALUES (" & iTeamKey.ToString & ")", True)
                End If
            Next
        End If

        Dim ParentClientKey As Integer = OverrideBlank(parms("ParentClientKey"), 0L, "")
        ' A specific client takes precedence, so the parent client filter is cleared whenever
        ' ClientKey is above zero.
        If OverrideBlank(parms("ClientKey"), 0L, "") > 0 Then ParentClientKey = 0
        Dim MonthInGroup As Short = 0
        Dim StaffInGroup As Short = 0
        Dim Month As Integer
        Dim Year As Integer
        Dim NumberOfMonths As Integer
        ' When YTDLastMonth is 1, the period runs from January through last month instead of using
        ' the Year, Month and NumberOfMonths parameters.
        Dim LastMonth As Short = OverrideBlank(parms("YTDLastMonth"), 0L, "")
        If LastMonth = 1 Then
            ' In January there is no completed month this year, so the whole previous year is
            ' used: for example, Year = last year, Month = 1, NumberOfMonths = 12. In April the
            ' result is this year, Month 1, NumberOfMonths 3.
            If ((Date.Today.Month - 1) = 0) Then
                Dim TheLastYear As Integer = System.Convert.ToInt32(Now.ToString("yyyy"))
                TheLastYear = TheLastYear - 1
                Year = TheLastYear
                Month = 1
                NumberOfMonths = 12
            Else
                Year = System.Convert.ToInt32(Now.ToString("yyyy"))
                Month = 1
                NumberOfMonths = (Date.Today.Month - 1)
            End If
        Else
            Year = parms("Year")
            Month = parms("Month")
            NumberOfMonths = parms("NumberOfMonths")
        End If

        Dim SumBy As Integer = OverrideBlank(parms("SumBy1"), 0L, "")
        Dim GroupBy1 As Integer = OverrideBlank(parms("GroupBy1"), 0L, "")
        Dim GroupBy2 As Integer = OverrideBlank(parms("GroupBy2"), 0L, "")
        Dim GroupBy3 As Integer = OverrideBlank(parms("GroupBy3"), 0L, "")
        ' Grouping code 5 is MonthName and 6 is UserName in myGroupBy; these flags tell the
        ' procedure whether month or staff appears among the groups.
        If GroupBy1 = 5 Or GroupBy2 = 5 Or GroupBy3 = 5 Then MonthInGroup = 1
        If GroupBy1 = 6 Or GroupBy2 = 6 Or GroupBy3 = 6 Then StaffInGroup = 1

        ' Get the data from the database
        db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        ' Parameters are added after the temp-table inserts because each insert clears the
        ' parameter list first.
        db.AddParameter("@ClientKey", SqlDbType.Int, DBValue(parms("ClientKey")))
        db.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(parms("ClientDivisionKey")))
        db.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(parms("ClientProductKey")))
        db.AddParameter("@LaborBudgetKey", SqlDbType.Int, DBValue(parms("LaborBudgetKey")))
        db.AddParameter("@Year", SqlDbType.Int, DBValue(Year))
        db.AddParameter("@Month", SqlDbType.Int, DBValue(Month))
        db.AddParameter("@NumberOfMonths", SqlDbType.Int, DBValue(NumberOfMonths))
        db.AddParameter("@IncludeNonBillable", SqlDbType.TinyInt, OverrideBlank(parms("IncludeNonBillable"), 0L, ""))
        db.AddParameter("@ActiveOnly", SqlDbType.TinyInt, OverrideBlank(parms("ActiveOnly"), 0L, ""))
        db.AddParameter("@ParentClientKey", SqlDbType.Int, DBValue(ParentClientKey))
        db.AddParameter("@IsMonthInGroup", SqlDbType.TinyInt, OverrideBlank(MonthInGroup, 0L, ""))
        db.AddParameter("@SumByMonth", SqlDbType.TinyInt, OverrideBlank(SumBy, 0L, ""))
        db.AddParameter("@IsStaffInGroup", SqlDbType.TinyInt, OverrideBlank(StaffInGroup, 0L, ""))
        db.AddParameter("@ExcludeContractor", SqlDbType.TinyInt, OverrideBlank(parms("ExcludeContractor"), 0L, ""))

        ' The procedure result is held in dvRpt, and later steps filter and copy it.
        dvRpt = db.ExecuteDataView("spRptChargeabilitySummary")
        ' The temp tables are no longer needed, so the connection returns to closing
        ' automatically.
        db.AutoCloseConnection = True

        ' Conditions use the form "|stringKey|label|value"; key 0 is used for labels that are not
        ' in the language table.
        If LastMonth = 1 Then
            addCondition("|0|Last Month Year to Date |", 100)
        Else
            addCondition("|37348|Year: |" & parms("Year"), 100)
            If OverrideBlank(parms("Month"), 0L, "") > 0 Then
                addCondition("|37349|Month: |" & MonthName(parms("Month"), False), 100)
            End If
            If OverrideBlank(parms("NumberOfMonths"), 0L, "") > 0 Then
                addCondition("|37350|Number Of Months: |" & parms("NumberOfMonths"), 100)
            End If
        End If
        If OverrideBlank(parms("IncludeNonBillable"), 0L, "") > 0 Then addCondition("|37351|Include Non Billable Projects|", 100)
        ' add the office/department filter
        Dim filterSql As String = ""
        ' The office, department and user filters are applied to the procedure's rows as a
        ' DataView RowFilter, with each key list placed directly inside an IN clause and the
        ' clauses joined with "and".
        If officeKeys.Length > 0 Then
            If departmentKeys.Length > 0 Then
                filterSql = "OfficeKey IN (" & officeKeys & ") and DepartmentKey IN (" & departmentKeys & ")"
                addCondition("|37352|Office: |" & oficeNames & " Department: " & depName, 100)
            Else
                filterSql = "OfficeKey IN (" & officeKeys & ")"
                addCondition("|37352|Office: |" & oficeNames, 100)
            End If
        ElseIf departmentKeys.Length > 0 Then
            filterSql = "DepartmentKey IN (" & departmentKeys & ")"
            addCondition("|37353|Department: |" & depName, 100)
        End If
        If userKeys.Length > 0 Then
            If filterSql.Length > 0 Then
                filterSql &= " and UserKey in (" & userKeys & ")"
            Else
                filterSql = "UserKey in (" & userKeys & ")"
            End If
            addCondition("|0|Users: |" & usrNames, 100)
        End If
        ' With no office, department or user keys, every returned row is kept.
        If filterSql.Length > 0 Then dvRpt.RowFilter = filterSql
        ' ParentClientKey was already cleared when a ClientKey is set, so at most one of the
        ' Parent Client and Client conditions is built from that value.
        If OverrideBlank(ParentClientKey, 0L, "") > 0 Then addCondition("|37354|Parent Client: |" & General.GetCompanyName(parms("ParentClientKey")), 100)
        If OverrideBlank(parms("ClientKey"), 0L, "") > 0 Then addCondition("|37355|Client: |" & General.GetCompanyName(parms("ClientKey")), 100)
        If OverrideBlank(parms("ClientDivisionKey"), 0L, "") > 0 Then addCondition("|37356|Division: |" & General.GetClientDivisionName(parms("ClientDivisionKey")), 100)
        If OverrideBlank(parms("ClientProductKey"), 0L, "") > 0 Then addCondition("|37357|Product: |" & General.GetClientProductName(parms("ClientProductKey")), 100)
        If OverrideBlank(parms("BudgetName")).Length > 0 Then addCondition("|37358|Labor Budget: |" & OverrideBlank(parms("BudgetName")), 100)
        If OverrideBlank(parms("SuppressZeroRows"), 0L, "") > 0 Then addCondition("|37359|Suppress zero rows|", 100)
        If OverrideBlank(parms("ExcludeContractor"), 0L, "") > 0 Then addCondition("|0|Exclude Contractor|", 100)
        ' Pipe characters in the names are replaced with commas because the pipe separates the
        ' parts of a condition string.
        If OverrideBlank(parms("GLCompanyNames")).Length > 0 Then addCondition("|37360|GL Company:|" & parms("GLCompanyNames").ToString.Replace("|", ","), 100)
        If OverrideBlank(parms("TeamNames")).Length > 0 Then addCondition("|0|Team: |" & parms("TeamNames").ToString.Replace("|", ","), 100)

        ' db.Populated reflects the last query, which here is the procedure call, so an empty
        ' result produces "No Data Found".
        If db.Populated Then
            ' The 5000-row limit applies only when calendarReportKey is set, and it counts rows
            ' after the office, department and user filter.
            If OverrideNull(calendarReportKey, 0L) > 0 And dvRpt.Count > 5000 Then
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
            Else

                ' The count joins each active office to its active users, so it counts user rows
                ' rather than distinct offices: one office with three active users adds 3.
                Dim strOfficeCount As String = "Select count(*) as OfficeCount from tOffice o (nolock) inner join tUser u (nolock) on o.OfficeKey = u.OfficeKey "
                strOfficeCount &= "where o.CompanyKey = " & companyKey
                strOfficeCount &= " and o.Active = 1 and u.Active = 1 "

                Dim rowOffice As DataRow
                Dim dOffCount As Long
                Dim dDeptCount As Long

                ' The office count is read only if the query returned a row; otherwise dOffCount
                ' keeps its default of 0.
                rowOffice = db.ExecuteDataRow(CommandType.Text, strOfficeCount)
                If db.Populated Then
                    dOffCount = OverrideNull(rowOffice("OfficeCount"), 0L)
                End If

                ' Same user-weighted counting as the office query, applied to departments.
                Dim strDepartmentCount As String = "Select count(*) as DepartmentCount from tDepartment d (nolock) inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
                strDepartmentCount &= "where d.CompanyKey = " & companyKey
                strDepartmentCount &= " and d.Active = 1 and u.Active = 1 "

                Dim rowDepartment As DataRow
                rowDepartment = db.ExecuteDataRow(CommandType.Text, strDepartmentCount)

                If db.Populated Then
                    dDeptCount = OverrideNull(rowDepartment("DepartmentCount"), 0L)
                End If

                ' Copying the filtered view into a new table allows a second view with its own
                ' RowFilter, because one DataView holds only one filter.
                dtRpt = dvRpt.ToTable()

                Dim dv As New DataView(dtRpt)
                ' With zero-row suppression, a row stays only if it has planned available hours or
                ' total hours above zero.
                If OverrideBlank(parms("SuppressZeroRows"), 0L, "") > 0 Then
                    dv.RowFilter = "HoursPlanAvailable > 0 OR HoursTotal > 0"
                End If

                ' strGroupBy collects the chosen group columns in order, each followed by ", ",
                ' and becomes the sort key below.
                Dim strGroupBy As String = ""
                If Len(myGroupBy(GroupBy1)) > 0 Then
                    strGroupBy = myGroupBy(GroupBy1) & ", "
                    ' Each grouping level binds its header field and its group section to the same
                    ' column; an empty mapping hides both that level's header and footer sections.
                    rpt.ghGroup1.DataField = myGroupBy(GroupBy1)
                    rpt.txtHeader1.DataField = myGroupBy(GroupBy1)
                    ' The footer DataField is an expression string that prefixes the group value
                    ' with "Subtotal for: ".
                    rpt.txtFooter1.DataField = "=""Subtotal for: ""+" & myGroupBy(GroupBy1)
                    addCondition(myGroupBy(GroupBy1), 100)
                Else
                    rpt.ghGroup1.Visible = False
                    rpt.gfGroup1.Visible = False
                End If

                If Len(myGroupBy(GroupBy2)) > 0 Then
                    strGroupBy &= myGroupBy(GroupBy2) & ", "
                    rpt.ghGroup2.DataField = myGroupBy(GroupBy2)
                    rpt.txtHeader2.DataField = myGroupBy(GroupBy2)
                    rpt.txtFooter2.DataField = "=""Subtotal for: ""+" & myGroupBy(GroupBy2)
                    addCondition(myGroupBy(GroupBy2), 100)
                Else
                    rpt.ghGroup2.Visible = False
                    rpt.gfGroup2.Visible = False
                End If

                If Len(myGroupBy(GroupBy3)) > 0 Then
                    strGroupBy &= myGroupBy(GroupBy3) & ", "
                    rpt.ghGroup3.DataField = myGroupBy(GroupBy3)
                    rpt.txtHeader3.DataField = myGroupBy(GroupBy3)
                    rpt.txtFooter3.DataField = "=""Subtotal for: ""+" & myGroupBy(GroupBy3)
                    addCondition(myGroupBy(GroupBy3), 100)
                Else
                    rpt.ghGroup3.Visible = False
                    rpt.gfGroup3.Visible = False
                End If

                ' SumBy 0 lists a row per person; any other value lists a row per month, and the
                ' column heading changes to match.
                If SumBy = 0 Then
                    rpt.txtName.DataField = "UserName"
                    rpt.Field7.Text = "Person"
                Else
                    rpt.txtName.DataField = "MonthName"
                    rpt.Field7.Text = "Month"
                End If

                ' Group columns named MonthName are sorted by the Month column instead, so months
                ' do not sort alphabetically by name. For example, groups 2 and 5 give the sort
                ' "OfficeName, Month,  UserName".
                strGroupBy = strGroupBy.Replace("MonthName", "Month")
                dv.Sort = strGroupBy & " UserName"
                rpt.conditions = conditions
                rpt.DataSource = dv
            End If
        Else
            appendError("No Data Found", "row", "", "")
        End If

        ' When googleFinancials is set, the DataView is returned to the caller under "dsTable" and
        ' runReport is not called.
        If Not errorsExist Then
            If googleFinancials = True Then
                data.Add("dsTable", rpt.DataSource)
            Else
                runReport()
            End If
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Uses initRequest instead of initReport, then returns a query string from Functions built
    ''' from the user, the "getprojbillablehoursummary" tag, the Criteria parameter and the company.
    ''' </summary>
    Public Function getGoogleString(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim funcs As New Functions

        data.Add("QueryString", funcs.getGoogleBillableHourQueryString(userKey, "getprojbillablehoursummary", parms("Criteria"), companyKey))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs the same user-weighted office and department count queries as run and returns each
    ''' result row, converted to an ASObject, under "officeCount" and "departmentCount".
    ''' </summary>
    Public Function getCounts(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim strOfficeCount As String = "Select count(*) as OfficeCount from tOffice o (nolock) inner join tUser u (nolock) on o.OfficeKey = u.OfficeKey "
        strOfficeCount &= "where o.CompanyKey = " & companyKey
        strOfficeCount &= " and o.Active = 1 and u.Active = 1 "

        Dim rowOffice As DataRow
        Dim asoOffice As ASObject

        rowOffice = db.ExecuteDataRow(CommandType.Text, strOfficeCount)
        ' The converted row object, not a plain number, is what goes into the response.
        asoOffice = getASObjectFromDataRow(rowOffice, False)
        response("officeCount") = asoOffice

        Dim strDepartmentCount As String = "Select count(*) as DepartmentCount from tDepartment d (nolock) inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
        strDepartmentCount &= "where d.CompanyKey = " & companyKey
        strDepartmentCount &= " and d.Active = 1 and u.Active = 1 "

        Dim rowDepartment As DataRow
        Dim asoDepartment As ASObject

        rowDepartment = db.ExecuteDataRow(CommandType.Text, strDepartmentCount)
        asoDepartment = getASObjectFromDataRow(rowDepartment, False)
        response("departmentCount") = asoDepartment

        Return setResponse()
    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Maps a grouping code to the column name or names used for report grouping and sorting. Code
    ''' 1 returns two comma-separated columns, so when it is chosen it adds both to the sort key.
    ''' </summary>
    Private Function myGroupBy(groupByIn As Integer) As String
        Dim returnval As String
        Select Case groupByIn
            Case 1
                returnval = "OfficeName, DepartmentName"
            Case 2
                returnval = "OfficeName"
            Case 3
                returnval = "DepartmentName"
            Case 4
                returnval = "GLCompany"
            Case 5
                returnval = "MonthName"
            Case 6
                returnval = "UserName"
            ' Any unmapped code, including 0 when no group was chosen, returns an empty string,
            ' which run treats as "hide this group level".
            Case Else
                returnval = ""
        End Select

        Return returnval

    End Function

#End Region

End Class
End Namespace
