' Defines two reports. ProjectHourlyRealization registers translated labels and validates the two
' grouping levels. It then lays out group headers and indentation, fetches rows from a stored
' procedure using the request filters, and sorts them. Last, it builds the localized condition
' lines, sets page breaks and the rate method, and runs the report. ProjectListing fills a
' timeline table from the client's options and sets Gantt properties on the report before handing
' off to its base definition; it also stores the base's detail-section offset on the report.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class ProjectHourlyRealization
	Inherits StandardReportBase

	Public Overrides Function run(ByVal request As ASObject) As ASObject

		' Each key here, such as S_35379, pairs with an addCondition string below that embeds the
		' same number between pipes, such as "|35379|Office = |", so those lines can be shown in
		' the user's language.
		loadLanguage("{'S_35390':{'text':'Calculate Rate From Labor Income Accounts','DE':'Berechnen des Satzes aus Arbeitseinkommenskonten','stringKey':35390,'ES':'Calcular la tasa a partir de las cuentas de ingresos laborales','FR':'Calculer le taux des comptes de revenu de travail'},'S_35381':{'text':'Product = ','DE':'Produkt = ','stringKey':35381,'ES':'Producto ? ','FR':'Produit '},'S_35380':{'text':'Division = ','DE':'Division = ','stringKey':35380,'ES':'División ? ','FR':'Division '},'S_35383':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35383,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35382':{'text':'Status = ','DE':'Status = ','stringKey':35382,'ES':'Estado ? ','FR':'Statut '},'S_35385':{'text':'Status = All Projects','DE':'Status = Alle Projekte','stringKey':35385,'ES':'Estado: todos los proyectos','FR':'Statut - Tous les projets'},'S_35379':{'text':'Office = ','DE':'Büro = ','stringKey':35379,'ES':'Oficina ? ','FR':'Bureau '},'S_35387':{'text':'Dates earlier than ','DE':'Termine vor ','stringKey':35387,'ES':'Fechas anteriores a ','FR':'Dates antérieures à '},'S_35386':{'text':'Dates later than ','DE':'Termine später als ','stringKey':35386,'ES':'Fechas posteriores a ','FR':'Dates plus tard que '},'S_35389':{'text':'Calculate Rate From Total Billed','DE':'Berechnen der Rate aus der Gesamtabrechnung','stringKey':35389,'ES':'Calcular la tarifa a partir del total facturado','FR':'Calculer le taux de facturation totale'},'S_35388':{'text':'Calculate Rate From Labor Billed','DE':'Berechnung der Rate aus der Arbeitsrechnung','stringKey':35388,'ES':'Calcular la tasa de mano de obra facturada','FR':'Calculer le taux de travail facturé'},'S_35384':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35384,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'}}")

		' If initialization fails, the response is returned as initReport left it, before any
		' query runs.
		If initReport(request) = False Then
			Return response
		End If

		reportName = "ProjectHourlyRealization"
		rpt = New rptProjectRealization

		Dim userSession As New DBSession
		userSession.Load("user", userKey, False)
		If userSession.HasCustomization("ProjectHourlyRealizationReport") Then rpt.customizationMode = 1

		Dim SQL As String
		Dim order As String = ""
		Dim where As String = ""

		' A blank grouping becomes 0, which means there is no grouping at that level.
		Dim group1 As Integer = u.OverrideBlank(parms("GroupBy1"), 0, "")
		Dim group2 As Integer = u.OverrideBlank(parms("GroupBy2"), 0, "")

		'can't have the same grouping at both layers
		If group1 > 0 And group2 > 0 Then
			If group1 = group2 Then
				appendError("You can not have the same grouping at several levels", "row", "", "")
				Return response
			End If
		End If

		SQL = "SELECT "

		' With both levels set, the level-2 header is shifted 0.2 and narrowed 0.25, and the
		' detail is shifted 0.4. With only level 1 set, the detail is shifted 0.2. An unused level
		' has its header and footer hidden.
		If Len(GroupByField(group1)) > 0 Then
			order = GroupByField(group1) & ", "
			rpt.GroupHeader1.DataField = GroupByField(group1)
			rpt.txtHeader1.DataField = GroupByField(group1)
			If group2 > 0 Then
				rpt.txtHeader2.Left = 0.2
				rpt.txtHeader2.Width = rpt.txtHeader2.Width - 0.25
				rpt.txtDetail.Left = 0.4
				rpt.txtDetail.Width = rpt.txtDetail.Width - 0.4
			Else
				rpt.txtDetail.Left = 0.2
				rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
			End If
		Else
			rpt.GroupHeader1.Visible = False
			rpt.GroupFooter1.Visible = False
		End If

		If Len(GroupByField(group2)) > 0 Then
			order = order & GroupByField(group2) & ", "
			rpt.GroupHeader2.DataField = GroupByField(group2)
			rpt.txtHeader2.DataField = GroupByField(group2)
			' The detail is indented here only when level 1 is absent; otherwise the level-1 block
			' has already shifted and narrowed it, and doing it again would indent twice.
			If Len(GroupByField(group1)) = 0 Then
				rpt.txtDetail.Left = 0.2
				rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
			End If
		Else
			rpt.GroupHeader2.Visible = False
			rpt.GroupFooter2.Visible = False
		End If

		' ProjectNumber is always the last sort key. With both groupings set, the sort is
		' "<field1>, <field2>, ProjectNumber"; with neither, it is just "ProjectNumber".
		order = order & "ProjectNumber"

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		' A blank filter is sent as -1. A blank status is sent as -3, the value that the
		' conditions below label All Projects.
		d.AddParameter("@ClientKey", SqlDbType.Int, u.OverrideBlank(parms("ClientKey"), -1, ""))
		d.AddParameter("@OfficeKey", SqlDbType.Int, u.OverrideBlank(parms("OfficeKey"), -1, ""))
		d.AddParameter("@ProjectStatusKey", SqlDbType.Int, u.OverrideBlank(parms("ProjectStatusKey"), -3, ""))
		d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.OverrideBlank(parms("ClientDivisionKey"), -1, ""))
		d.AddParameter("@ClientProductKey", SqlDbType.Int, u.OverrideBlank(parms("ClientProductKey"), -1, ""))
		d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(parms("StartDate")))
		d.AddParameter("@EndDate", SqlDbType.SmallDateTime, u.DBValue(parms("EndDate")))
		d.AddParameter("@UserKey", SqlDbType.Int, userKey)
		dv = d.ExecuteDataView("spRptProjectHourlyRealization")

		If d.Populated = False Then
			appendError("No Data Found", "row", "", "")
			Return response
		End If

		' The sort must match the grouping fields so that the group headers bound above break on
		' contiguous rows.
		dv.Sort = order

		' Blank keys become 0 here, so the -1 values sent to the procedure add no condition line.
		If u.OverrideBlank(parms("ClientKey"), 0, "") > 0 Then
			addCondition(userSession.LangS("Client") & " = " & f.GetCompanyName(parms("ClientKey")), 100)
		End If
		If u.OverrideBlank(parms("OfficeKey"), 0, "") > 0 Then
			If where.Length > 0 Then where = where & " AND "
			where = where & "OfficeKey = " & parms("OfficeKey")
			addCondition("|35379|Office = |" & f.GetOfficeName(parms("OfficeKey")), 100)
		End If
		If u.OverrideBlank(parms("ClientDivisionKey"), 0, "") > 0 Then
			If where.Length > 0 Then where = where & " AND "
			where = where & "ClientDivisionKey = " & parms("ClientDivisionKey")
			addCondition("|35380|Division = |" & f.GetClientDivisionName(parms("ClientDivisionKey")), 100)
		End If
		If u.OverrideBlank(parms("ClientProductKey"), 0, "") > 0 Then
			If where.Length > 0 Then where = where & " AND "
			where = where & "ClientProductKey = " & parms("ClientProductKey")
			addCondition("|35381|Product = |" & f.GetClientProductName(parms("ClientProductKey")), 100)
		End If
		' A positive status names one status, -2 means all inactive, -1 all active and -3 all
		' projects. A non-numeric (blank) value is also labelled All Projects. A numeric 0 or any
		' other negative adds no status line.
		If IsNumeric(parms("ProjectStatusKey")) Then
			If parms("ProjectStatusKey") > 0 Then
				If where.Length > 0 Then where = where & " AND "
				where = where & "ProjectStatusKey = " & parms("ProjectStatusKey")
				addCondition("|35382|Status = |" & f.GetStatusName(parms("ProjectStatusKey")), 100)
			Else
				If parms("ProjectStatusKey") = -2 Then
					If where.Length > 0 Then where = where & " AND "
					where = where & "Active = 0"
					addCondition("|35383|Status = All Inactive|", 100)
				ElseIf parms("ProjectStatusKey") = -1 Then
					If where.Length > 0 Then where = where & " AND "
					where = where & "Active = 1"
					addCondition("|35384|Status = All Active|", 100)
				ElseIf parms("ProjectStatusKey") = -3 Then
					addCondition("|35385|Status = All Projects|", 100)
				End If
			End If
		Else
			where = where & " and Active = 1"
			addCondition("|35385|Status = All Projects|", 100)
		End If

		If u.ValueExists(parms("StartDate")) Then addCondition("|35386|Dates later than |" & u.FormatDate(parms("StartDate"), culture, 0), 100)
		If u.ValueExists(parms("EndDate")) Then addCondition("|35387|Dates earlier than |" & u.FormatDate(parms("EndDate"), culture, 0), 100)

		' A blank RateCalcMethod counts as 1. Only 1, 2 and 3 add a condition line, but any value
		' is still passed to the report below.
		If u.OverrideBlank(parms("RateCalcMethod"), 1, "") = 1 Then addCondition("|35388|Calculate Rate From Labor Billed|", 100)
		If u.OverrideBlank(parms("RateCalcMethod"), 1, "") = 2 Then addCondition("|35389|Calculate Rate From Total Billed|", 100)
		If u.OverrideBlank(parms("RateCalcMethod"), 1, "") = 3 Then addCondition("|35390|Calculate Rate From Labor Income Accounts|", 100)

		If dv.Count = 0 Then
			appendError("No Data Found", "row", "", "")
			Return response
		Else
			' A break flag of 1 starts a new page after each footer of that grouping level.
			If parms("Break1") = 1 Then rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			If parms("Break2") = 1 Then rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After

			rpt.RateCalcMethod = u.OverrideBlank(parms("RateCalcMethod"), 1, "")
			rpt.txtCompanyName.Text = userSession.Session("LoggedCompanyName")

			If d.Populated Then
				' Only scheduled runs, those with a calendarReportKey above 0, are limited to 5000
				' rows; interactive runs bind the data whatever its size.
				If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
				Else
					rpt.conditions = conditions
					rpt.DataSource = dv
				End If
			Else
				appendError("No Data Found", "row", "", "")
			End If

			' The report is rendered only if no error has been recorded, and the end time is
			' stamped either way.
			If errorsExist = False Then runReport()

			setEndTime()

			Return response

		End If

	End Function


End Class

''' <summary>
''' Gantt-style project listing, whose timeline rows come from data sent by the client rather than
''' from a query.
''' </summary>
Public Class ProjectListing
	Inherits Services

	Private rightOfTextControls As Single

	Protected Overrides Sub createRpt()

		rpt = New rptProjectListing

	End Sub

	''' <summary>
	''' The ProjectKey column must exist before fillDataTable runs, because the fill is keyed on
	''' that column name.
	''' </summary>
	Protected Overrides Sub createRptDef()

		Dim options As ASObject = parms("options")
		Dim xData As New DataTable

		'setup the datatable columns, then fill it with data from the client
		GANTTCore.createDataTable(xData)
		xData.Columns.Add("ProjectKey", GetType(Long))
		GANTTCore.fillDataTable(xData, options("data"), "ProjectKey")

		'run standard properties
		GANTTCore.setRptProperties(dt, rpt, CDate(options("startDate")), CDate(options("endDate")), options("majorScale"), options("minorScale"), u.OverrideBlank(options("indentWidth"), 0.1, "", 2), u.OverrideBlank(options("zoomLevel"), "WEEK"), u.OverrideBlank(options("showWeekend"), 1, ""))
		rpt.timelineData = xData.DefaultView
		' A blank maxItems becomes 0.
		rpt.maxItems = u.OverrideBlank(options("maxItems"), 0, "")

		' The base definition runs last, after the timeline data and properties are already set on
		' the report.
		MyBase.createRptDef()

	End Sub

	Protected Overrides Function setupRptDetailSection() As Decimal
		' The base method's return value is stored on the report and also returned, so the caller
		' and the report work from the same left offset.
		rpt.hardLeft = MyBase.setupRptDetailSection()

		Return rpt.hardLeft

	End Function


End Class
End Namespace
