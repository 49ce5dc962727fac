' Builds the AR invoice backup report. It reads grouping, layout and filter parameters from the
' request, sets up the rptInvoiceBackup section report, runs spRptInvoiceBackup and binds the
' resulting rows. The outer grouping is always by invoice, and up to three optional inner levels
' are chosen by codes 201 to 207, each of which maps to a result column. The same codes set both
' the group section DataFields and the DataView sort string, so the two must stay in step. Filter
' parameters also become condition lines through the string keys registered by loadLanguage.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Process

Namespace Reports.StandardReports
	Public Class ARInvoiceBackup
		Inherits GALTEVIO.Reports.Framework.StandardReportBase
		Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			' The JSON registers translations keyed by "S_" plus a number. The "|number|English
			' text|" strings passed to addCondition below use these same numbers, so any new
			' condition line needs an entry here too.
			loadLanguage("{'S_34987':{'text':'Invoice numbers less than  = ','DE':'Rechnungsnummern kleiner als = ','stringKey':34987,'ES':'Números de factura menores que en el número de ','FR':'Numéros de factures inférieurs à '},'S_34986':{'text':'Invoice numbers greater than  = ','DE':'Rechnungsnummern größer als = ','stringKey':34986,'ES':'Números de factura mayores que en el número de facturas que ','FR':'Nombres de factures supérieurs à '},'S_34985':{'text':'Project Number = ','DE':'Projektnummer = ','stringKey':34985,'ES':'Número de proyecto ? ','FR':'Numéro de projet '},'S_34984':{'text':'Account Manager = ','DE':'Account Manager = ','stringKey':34984,'ES':'Administrador de cuentas ? ','FR':'Gestionnaire de compte '},'S_34989':{'text':'Dates earlier than ','DE':'Termine vor ','stringKey':34989,'ES':'Fechas anteriores a ','FR':'Dates antérieures à '},'S_34988':{'text':'Dates later than ','DE':'Termine später als ','stringKey':34988,'ES':'Fechas posteriores a ','FR':'Dates plus tard que '},'S_34992':{'text':'Show comments','DE':'Kommentare anzeigen','stringKey':34992,'ES':'Mostrar comentarios','FR':'Afficher les commentaires'},'S_34991':{'text':'Include Expenses','DE':'Ausgaben einbeziehen','stringKey':34991,'ES':'Incluir gastos','FR':'Inclure les dépenses'},'S_34990':{'text':'Include Labor','DE':'Inklusive Arbeit','stringKey':34990,'ES':'Incluir mano de obra','FR':'Inclure le travail'}}")

			If Not initReport(request, False, False) Then Return response
			reportName = "ARInvoiceBackup"
			rpt = New rptInvoiceBackup
			Dim Sort As String = ""
			Dim GroupBy1 As Integer
			Dim GroupBy2 As Integer
			Dim GroupBy3 As Integer
			Dim GroupBy1Field As String = ""
			Dim PortraitLayout As Integer
			Dim userSession As New GALTEVIO.Framework.DBSession
			userSession.Load("user", userKey, False)
			' A blank grouping or layout parameter becomes 0, which the checks below treat as the
			' level being off or the layout staying landscape.
			GroupBy1 = Helper.OverrideBlank(parms.Item("GroupBy1"), 0, "")
			GroupBy2 = Helper.OverrideBlank(parms.Item("GroupBy2"), 0, "")
			GroupBy3 = Helper.OverrideBlank(parms.Item("GroupBy3"), 0, "")
			PortraitLayout = Helper.OverrideBlank(parms.Item("PortraitLayout"), 0, "")
			' Duplicate levels are checked only when level one is set. For example, 204,0,204 is
			' rejected, but 0,204,204 passes this check.
			If GroupBy1 > 0 And (GroupBy2 > 0 Or GroupBy3 > 0) Then
				If GroupBy1 = GroupBy2 Or GroupBy1 = GroupBy3 Then
					u.ErrorAdd("You can not have the same grouping at several levels")
					Return response
				ElseIf GroupBy2 = GroupBy3 Then
					u.ErrorAdd("You can not have the same grouping at several levels")
					Return response
				End If
			End If
			rpt.txtDatePrinted.Value = Helper.FormatDate(Now, Me.culture, 0)
			If PortraitLayout = 1 Then
				rpt.PortraitLayout = True
				rpt.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
			End If
			' The outermost group breaks on InvoiceNumber and starts a new page after each invoice
			' footer. Its header shows the manager, client and number, which match the first three
			' sort keys.
			rpt.GroupHeader1.DataField = "InvoiceNumber"
			rpt.txtHeader1.DataField = "AccountManager"
			rpt.txtHeader12.DataField = "ClientName"
			rpt.txtHeader13.DataField = "InvoiceNumber"
			rpt.txtFooter1.DataField = "InvoiceNumber"
			rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			Sort = "AccountManager, ClientName, InvoiceNumber"
			If GroupBy1 > 0 Then
				' Codes 201 to 207 map to result columns. GroupBy1Field is reused for all three
				' levels, so a code outside this range keeps whatever name the variable last held,
				' which is empty at level one.
				Select Case GroupBy1
					Case 201
						GroupBy1Field = "ItemName"
					Case 202
						GroupBy1Field = "PersonItem"
					Case 203
						GroupBy1Field = "LineSubject"
					Case 204
						GroupBy1Field = "TypeName"
					Case 205
						GroupBy1Field = "TaskName"
					Case 206
						GroupBy1Field = "ProjectFullName"
					Case 207
						GroupBy1Field = "CampaignFullName"
				End Select
				rpt.GroupHeader2.DataField = GroupBy1Field
				rpt.txtHeader2.DataField = GroupBy1Field
				rpt.txtFooter2.DataField = GroupBy1Field
				Sort &= ", " & GroupBy1Field
				' exportType defaults to 2 when blank. Type 4 only indents the level two and three
				' headers, by 0.2 per level, and makes them 0.25 narrower. Other types also move
				' the detail line right to sit under the deepest header and narrow it by the same
				' amount. For example, with levels one and three set, the detail line starts at
				' 0.4 and loses 0.4 of width.
				If u.OverrideBlank(parms.Item("exportType"), 2, "") = 4 Then
					If GroupBy2 > 0 Then
						rpt.txtHeader3.Left = 0.2
						rpt.txtHeader3.Width = rpt.txtHeader3.Width - 0.25
						If GroupBy3 > 0 Then
							rpt.txtHeader4.Left = 0.4
							rpt.txtHeader4.Width = rpt.txtHeader4.Width - 0.25
						End If
					End If

				Else
					If GroupBy2 > 0 Then
						rpt.txtHeader3.Left = 0.2
						rpt.txtHeader3.Width = rpt.txtHeader3.Width - 0.25
						If GroupBy3 > 0 Then
							rpt.txtHeader4.Left = 0.4
							rpt.txtHeader4.Width = rpt.txtHeader4.Width - 0.25
							rpt.txtDetail.Left = 0.6
							rpt.txtDetail.Width = rpt.txtDetail.Width - 0.6

						Else
							rpt.txtDetail.Left = 0.4
							rpt.txtDetail.Width = rpt.txtDetail.Width - 0.4
						End If

					Else
						If GroupBy3 > 0 Then
							rpt.txtHeader4.Left = 0.2
							rpt.txtHeader4.Width = rpt.txtHeader4.Width - 0.25
							rpt.txtDetail.Left = 0.4
							rpt.txtDetail.Width = rpt.txtDetail.Width - 0.4
						Else
							rpt.txtDetail.Left = 0.2
							rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
						End If
					End If
				End If
				' Comments start one step to the right of the detail line, so a detail line at 0.6
				' puts comments at 0.8.
				rpt.txtComments.Left = rpt.txtDetail.Left + 0.2
			Else
				' Without level one, its sections are hidden rather than removed, so they print
				' nothing while the later levels still bind to their own sections.
				rpt.GroupHeader2.Visible = False
				rpt.GroupFooter2.Visible = False
			End If
			If GroupBy2 > 0 Then
				Select Case GroupBy2
					Case 201
						GroupBy1Field = "ItemName"
					Case 202
						GroupBy1Field = "PersonItem"
					Case 203
						GroupBy1Field = "LineSubject"
					Case 204
						GroupBy1Field = "TypeName"
					Case 205
						GroupBy1Field = "TaskName"
					Case 206
						GroupBy1Field = "ProjectFullName"
					Case 207
						GroupBy1Field = "CampaignFullName"
				End Select
				rpt.GroupHeader3.DataField = GroupBy1Field
				rpt.txtHeader3.DataField = GroupBy1Field
				rpt.txtFooter3.DataField = GroupBy1Field
				Sort &= ", " & GroupBy1Field
				' Only export type 2 indents the detail line when level two is the first active
				' level. Other types leave it at its designer position.
				If u.OverrideBlank(parms.Item("exportType"), 2, "") = 2 Then
					If GroupBy1 = 0 Then
						rpt.txtDetail.Left = 0.2
						rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
					End If
				End If
			Else
				rpt.GroupHeader3.Visible = False
				rpt.GroupFooter3.Visible = False
			End If
			If GroupBy3 > 0 Then
				Select Case GroupBy3
					Case 201
						GroupBy1Field = "ItemName"
					Case 202
						GroupBy1Field = "PersonItem"
					Case 203
						GroupBy1Field = "LineSubject"
					Case 204
						GroupBy1Field = "TypeName"
					Case 205
						GroupBy1Field = "TaskName"
					Case 206
						GroupBy1Field = "ProjectFullName"
					Case 207
						GroupBy1Field = "CampaignFullName"
				End Select
				rpt.GroupHeader4.DataField = GroupBy1Field
				rpt.txtHeader4.DataField = GroupBy1Field
				rpt.txtFooter4.DataField = GroupBy1Field
				Sort &= ", " & GroupBy1Field
				' Same rule one level down: indent the detail line when levels one and two are off.
				If u.OverrideBlank(parms.Item("exportType"), 2, "") = 2 Then
					If GroupBy1 = 0 And GroupBy2 = 0 Then
						rpt.txtDetail.Left = 0.2
						rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
					End If
				End If
			Else
				rpt.GroupHeader4.Visible = False
				rpt.GroupFooter4.Visible = False
			End If
			' The sort keys follow the group order. For example, GroupBy1=205, GroupBy2=0 and
			' GroupBy3=201 give "AccountManager, ClientName, InvoiceNumber, TaskName, ItemName,
			' TransactionDate".
			Sort &= ", TransactionDate"

			' Each filter that is set adds a condition line at rank 100, carrying its string key
			' and English text. The client line is translated through the session's LangS instead.
			If u.OverrideBlank(parms.Item("ClientKey"), 0, "") > 0 Then addCondition(userSession.LangS("Client") & " = " & f.GetCompanyName(CLng(parms.Item("ClientKey"))), 100)
			If u.OverrideBlank(parms.Item("AccountManagerKey"), 0, "") > 0 Then addCondition("|34984|Account Manager = |" & f.GetUserName(CLng(parms.Item("AccountManagerKey"))), 100)
			If u.OverrideBlank(parms.Item("ProjectKey"), 0, "") > 0 Then addCondition("|34985|Project Number = |" & f.GetProjectNumber(CLng(parms.Item("ProjectKey"))), 100)
			If u.OverrideBlank(parms.Item("StartInvoiceNumber"), "") <> "" Then addCondition("|34986|Invoice numbers greater than  = |" & parms.Item("StartInvoiceNumber"), 100)
			If u.OverrideBlank(parms.Item("EndInvoiceNumber"), "") <> "" Then addCondition("|34987|Invoice numbers less than  = |" & parms.Item("EndInvoiceNumber"), 100)
			If u.ValueExists(parms.Item("StartDate")) Then addCondition("|34988|Dates later than |" & u.FormatDate(parms.Item("StartDate"), Me.culture, 0), 100)
			If u.ValueExists(parms.Item("EndDate")) Then addCondition("|34989|Dates earlier than |" & u.FormatDate(parms.Item("EndDate"), Me.culture, 0), 100)
			' These three lines print only when the flag is explicitly above 0. The query below
			' sends a blank flag as 1, so a blank value still includes labor and expenses but
			' prints no condition line.
			If u.OverrideBlank(parms.Item("IncludeLabor"), 0, "") > 0 Then addCondition("|34990|Include Labor|", 100)
			If u.OverrideBlank(parms.Item("IncludeExpenses"), 0, "") > 0 Then addCondition("|34991|Include Expenses|", 100)
			If u.OverrideBlank(parms.Item("ShowComments"), 0, "") > 0 Then addCondition("|34992|Show comments|", 100)

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, Me.companyKey)
			d.AddParameter("@FromInvoiceNumber", SqlDbType.VarChar, 35, Helper.DBValue(parms.Item("StartInvoiceNumber")), 0, 0)
			d.AddParameter("@ToInvoiceNumber", SqlDbType.VarChar, 35, Helper.DBValue(parms.Item("EndInvoiceNumber")), 0, 0)
			d.AddParameter("@FromInvoiceDate", SqlDbType.SmallDateTime, Helper.DBValue(parms.Item("StartDate")))
			d.AddParameter("@ToInvoiceDate", SqlDbType.SmallDateTime, Helper.DBValue(parms.Item("EndDate")))
			' Blank client, project and manager keys are sent as -1 through DBValue's second
			' argument.
			d.AddParameter("@ClientKey", SqlDbType.Int, Helper.DBValue(parms.Item("ClientKey"), -1))
			d.AddParameter("@ProjectKey", SqlDbType.Int, Helper.DBValue(parms.Item("ProjectKey"), -1))
			d.AddParameter("@AccountManagerKey", SqlDbType.Int, Helper.DBValue(parms.Item("AccountManagerKey"), -1))
			' A blank IncludeLabor or IncludeExpenses is sent as 1, while an explicit 0 is passed
			' through unchanged.
			d.AddParameter("@IncludeLabor", SqlDbType.Int, Helper.OverrideBlank(parms.Item("IncludeLabor"), 1, ""))
			d.AddParameter("@IncludeExpenses", SqlDbType.Int, Helper.OverrideBlank(parms.Item("IncludeExpenses"), 1, ""))
			d.AddParameter("@UserKey", SqlDbType.Int, Me.userKey)
			dv = d.ExecuteDataView("spRptInvoiceBackup")

			' An empty result stops the run with "No Data Found" before any sorting or binding.
			If Not d.Populated Then
				Me.appendError("No Data Found", "row", "", "")
				Return response
			End If
			' Group sections break whenever their DataField value changes, so the rows must be
			' ordered by the same keys in the same order as the groups.
			dv.Sort = Sort
			' A copy is sorted descending so that dv keeps its ascending order. Row 0 of the copy
			' is then the manager, client and invoice of the last invoice group to print, with
			' nulls turned into empty strings.
			Dim rs As DataView = dv.Table.Copy.DefaultView
			rs.Sort = "AccountManager DESC, ClientName DESC, InvoiceNumber DESC"
			rpt.msLastAccountManager = Helper.OverrideNull(rs.Item(0).Item("AccountManager"), "")
			rpt.msLastClientName = Helper.OverrideNull(rs.Item(0).Item("ClientName"), "")
			rpt.msLastInvoiceNumber = Helper.OverrideNull(rs.Item(0).Item("InvoiceNumber"), "")
			rs.Dispose()
			rpt.AutoNbrVisible = userSession.HasCustomization("selnorex")
			rpt.conditions = conditions
			rpt.txtCompanyName.Text = userSession.Session("LoggedCompanyName")
			' When comments are hidden, the detail band shrinks to the detail text box height, so
			' no blank gap is left under each row.
			If u.OverrideBlank(parms.Item("ShowComments"), 0, "") = 0 Then
				rpt.txtComments.Visible = False
				rpt.Detail.Height = rpt.txtDetail.Height
			End If

			' Scheduled runs, where calendarReportKey is above 0, are capped at 5000 rows. Above
			' that cap an error is appended and no DataSource is set; interactive runs have no
			' cap.
			If Helper.OverrideNull(calendarReportKey, 0L) > 0 And dv.Count > 5000 Then
				appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else
				rpt.DataSource = dv
			End If
			' runReport is called only when errorsExist is false, while setEndTime runs in both
			' cases.
			If Not Me.errorsExist Then runReport()
			setEndTime()
			Return Me.response
		End Function
	End Class
End Namespace
