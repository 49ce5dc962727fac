' Builds the Estimate report from a stored layout and the estimate's line data. run looks up the
' estimate and its project, campaign and client rows to pick custom-field keys, loads the lines,
' and checks the estimate type against the layout's line format. It then rolls lines up into
' summary rows, adds a subtotal group and binds the data. During rendering, Format handlers indent
' and bold text per row and feed the expense and labor subreports, which can pick up Avalara tax
' values. estimateKey, estimateType, lineFormat, taskDetailOption and maxLineLevel are set in run
' and rollupData and read by those handlers, so run's setup must finish before rendering. An
' optional spec sheet report is run separately and its pages are appended before export.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.AppEnumsConstants
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.utility
Imports GALTEVIO.Framework.Enums

Namespace Reports.DesignerReports

''' <summary>
''' Report class driven by the designer base: run prepares data and layout, and the overridden and
''' WithEvents Format handlers adjust each section as the engine renders it.
''' </summary>
Public Class Estimate
  Inherits DesignerReportBase
  ''' <summary>
  ''' Used only to parse tax data already stored for the estimate, in the cached branch of
  ''' applyAvalaraTaxes.
  ''' </summary>
  Private jsonSer As New GALTEVIO.Framework.Converters.WJsonSerializer

  Private estimateKey As Long
  ''' <summary>
  ''' Read from the first row of sptEstimateGetForReportLayout; compared against the BY_* constants
  ''' below.
  ''' </summary>
  Private estimateType As Short
  ''' <summary>
  ''' Read from the first row of the layout data; 1 means by task, and anything else is treated as
  ''' by service when the type is validated.
  ''' </summary>
  Private lineFormat As Short
  ''' <summary>
  ''' Read from the layout data with a default of 2; compared against TOP_LEVEL_TASKS, SUMMARY_TASKS
  ''' and ALL_TASKS in rollupData.
  ''' </summary>
  Private taskDetailOption As Short
  ''' <summary>
  ''' Set to the expense subreport found in the layout, or Nothing when the layout has none, so
  ''' every use first checks for Nothing.
  ''' </summary>
  Private expenseBreakout As GrapeCity.ActiveReports.SectionReportModel.SubReport
  ''' <summary>
  ''' WithEvents so that assigning the found section attaches expenseBreakoutDetail_Format to it.
  ''' </summary>
  Private WithEvents expenseBreakoutDetail As GrapeCity.ActiveReports.SectionReportModel.Section
  ''' <summary>
  ''' Labor subreport from the layout, or Nothing when the layout has none.
  ''' </summary>
  Private laborBreakout As GrapeCity.ActiveReports.SectionReportModel.SubReport
  ''' <summary>
  ''' WithEvents holder for the labor subreport's detail section, assigned in run.
  ''' </summary>
  Private WithEvents laborBreakoutDetail As GrapeCity.ActiveReports.SectionReportModel.Section
  ''' <summary>
  ''' Created by createSubtotalGroup; it breaks the detail rows into groups whenever IndentLevel
  ''' changes.
  ''' </summary>
  Private WithEvents subtotalHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
  ''' <summary>
  ''' Created by createSubtotalGroup; WithEvents lets subtotalFooter_Format decide per group whether
  ''' to show it.
  ''' </summary>
  Private WithEvents subtotalFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter

  ''' <summary>
  ''' Deepest IndentLevel among rows that rollupData keeps processing; subtotal footers appear only
  ''' for groups at this level.
  ''' </summary>
  Private maxLineLevel As Integer = 0

#Region "Enums"
  ''' <summary>
  ''' Values of taskDetailOption.
  ''' </summary>
  Private Const TOP_LEVEL_TASKS As Short = 0
  Private Const SUMMARY_TASKS As Short = 1
  Private Const ALL_TASKS As Short = 2

  ''' <summary>
  ''' Values of estimateType; BY_TASK_ONLY is also compared against a row's TaskType in rollupData.
  ''' </summary>
  Private Const BY_TASK_ONLY As Short = 1
  Private Const BY_TASK_SERVICE As Short = 2
  Private Const BY_TASK_PERSON As Short = 3
  Private Const BY_SERVICE_ONLY As Short = 4
  Private Const BY_SEGMENT_SERVICE As Short = 5
  Private Const BY_PROJECT As Short = 6
  Private Const BY_BILLING_TITLE As Short = 7
  Private Const BY_SEGMENT_TITLE As Short = 8

  ''' <summary>
  ''' Values of lineFormat.
  ''' </summary>
  Private Const LINE_FORMAT_BY_TASK As Short = 1
  Private Const LINE_FORMAT_BY_SERVICE As Short = 2
#End Region

  ''' <summary>
  ''' Entry point: prepares the layout and data, renders the estimate, appends any spec sheet pages,
  ''' exports, and returns the response with any errors collected along the way.
  ''' </summary>
  Public Overrides Function run(request As ASObject) As ASObject
    ' When initialization fails, the base response is returned without building anything.
    If initReport(request, OverrideBlank(request("aspxCaller"), False)) = False Then Return response

    ' A comma-style key list; when empty, no spec sheet is run or appended.
    Dim specSheetIdList As String = ""
    specSheetIdList = OverrideBlank(parms("specSheetKeys"), "")

    ' Base file name; the estimate number is appended once the estimate row is found.
    reportName = "Estimate"
    Try
      ' With no key, the lookups below are skipped and the layout query runs with @EstimateKey 0.
      estimateKey = OverrideBlank(parms("estimateKey"), 0L)

      Dim estDr As DataRow, projDr As DataRow, campDr As DataRow, cliDr As DataRow
      Dim projectKey As Long, campaignKey As Long
      ' "-1" is the custom-field key used when there is no related row, or when that row's key is
      ' null or 0.
      Dim projCfKey As String = "-1", campCfKey As String = "-1", clientCFKey As String = "-1"

      ' Each call pairs a formatted-address field name with its seven component columns, for the
      ' estimate's own, the client and the client-default address sets.
      addAddressField("FormattedAddress", "Address1", "Address2", "Address3", "City", "State", "PostalCode", "Country")
      addAddressField("ClientFormattedAddress", "ClientAddress1", "ClientAddress2", "ClientAddress3", "ClientCity", "ClientState", "ClientPostalCode", "ClientCountry")
      addAddressField("ClientDefaultFormattedAddress", "CDAddress1", "CDAddress2", "CDAddress3", "CDCity", "CDState", "CDPostalCode", "CDCountry")

      ' The subreport and section lookups below run only after this call and only when it reported
      ' no errors.
      generateReport("estimate", "layoutKey") '-- use layoutKey if not the standard location for the report_attachments

      If errorsExist = False Then

        ' The multi-expense subreport is preferred; its detail section is the one that gets the
        ' expense Format handler.
        expenseBreakout = getSubReport("expenseBreakoutMulti")
        expenseBreakoutDetail = getSection("MultiExpensesSubDetail")

        ' Falls back to the single expense subreport, and its matching detail section name, when
        ' the layout has no multi version.
        If expenseBreakout Is Nothing = True Then
          expenseBreakout = getSubReport("expenseBreakout")
          expenseBreakoutDetail = getSection("ExpensesSubDetail")
        End If
        ' Either value can be Nothing when the layout omits the labor breakout; the handlers check
        ' before use.
        laborBreakout = getSubReport("laborBreakout")
        laborBreakoutDetail = getSection("LaborSubDetail")

        ' The project, campaign and client lookups happen only for a positive key and a found
        ' estimate row; otherwise all three custom-field keys stay "-1".
        If estimateKey > 0 Then
          estDr = f.GetEstimateRow(estimateKey)
          If Not estDr Is Nothing Then

            'get ProjectKey
            reportName &= "_" & FileSystemSafe(CType(estDr("EstimateNumber").Trim, String), "_").Replace("+", "_")

            ' A null project key becomes 0 and skips the project lookup.
            projectKey = OverrideBlank(estDr("ProjectKey"), 0L)
            If projectKey > 0 = True Then
              projDr = f.GetProjectRow(projectKey)
              If Not projDr Is Nothing Then
                ' Null becomes -1 and "0" becomes "-1"; any other key is kept as text, e.g. 57
                ' becomes "57".
                projCfKey = IIf(OverrideBlank(projDr("CustomFieldKey"), -1L, "").ToString = "0", "-1", OverrideBlank(projDr("CustomFieldKey"), -1L, "").ToString)
              End If
            End If

            'get CampaignKey
            campaignKey = OverrideBlank(estDr("CampaignKey"), 0L)
            If campaignKey > 0 = True Then
              campDr = f.GetCampaignRow(campaignKey)
              If Not campDr Is Nothing Then
                ' Same mapping as the project key: null or 0 gives "-1", otherwise the key as
                ' text.
                campCfKey = IIf(OverrideBlank(campDr("CustomFieldKey"), -1L, "").ToString = "0", "-1", OverrideBlank(campDr("CustomFieldKey"), -1L, "").ToString)
              End If

            End If

            'Get ClientKey
            If OverrideBlank(estDr("ClientKey"), 0L) > 0 Then
              ' Unlike the project and campaign lookups, the client row is used without a Nothing
              ' check.
              cliDr = f.GetCompanyRow(estDr("ClientKey"))
              clientCFKey = IIf(OverrideBlank(cliDr("CustomFieldKey"), -1L, "").ToString = "0", "-1", OverrideBlank(cliDr("CustomFieldKey"), -1L, "").ToString)
            End If

          End If
        End If


        ' Keeps one connection open so the # temp tables created next, which SQL Server scopes to
        ' the session, still exist when sptEstimateGetForReportLayout reads them.
        d.AutoCloseConnection = False

        ' Builds three temp tables of custom-field columns, prefixed CF_, CF_CAMPAIGN_ and
        ' CF_COMPANY_, each filtered by its key, or by "-1" when there is none.
        createCustomFieldTempTable("General", "Project", "CF_", "#cfHeader", "CustomFieldKey", "tProject", projCfKey)
        createCustomFieldTempTable("Campaign", "Campaign", "CF_CAMPAIGN_", "#cfCampaign", "CustomFieldKey", "tCampaign", campCfKey)
        createCustomFieldTempTable("General", "Company", "CF_COMPANY_", "#cfClient", "CustomFieldKey", "tCompany", clientCFKey)
        ' d is shared by every query in the class, so earlier parameters are cleared before each
        ' call.
        d.RemoveParameters()
        d.AddParameter("@EstimateKey", estimateKey, 0)
        dt = d.ExecuteDataTable("sptEstimateGetForReportLayout")
        ' Auto-close is restored once the query that needs the temp tables has run.
        d.AutoCloseConnection = True

        ' d.Populated reflects the query just run; with no rows, an error is recorded and no
        ' report is bound.
        If d.Populated = True Then
          'Pull report definition variables
          With dt.Rows(0)
            ' Every row carries the same settings, so the first row is read; the defaults are type
            ' 1, line format 1 (by task) and option 2 (all tasks).
            estimateType = OverrideNull(.Item("EstType"), 1L)
            lineFormat = OverrideNull(.Item("LineFormat"), 1L)
            taskDetailOption = OverrideNull(.Item("TaskDetailOption"), 2L)
          End With

          'Test for valid Estimate type/Line Format combinations
          If lineFormat = LINE_FORMAT_BY_TASK Then
            ' A by-task layout rejects types 4, 5 and 8; the throw is caught below and becomes the
            ' error message, so nothing renders.
            Select Case estimateType
              Case BY_SERVICE_ONLY, BY_SEGMENT_SERVICE, BY_SEGMENT_TITLE  '-- 4,5,8
                Throw New Exception("This Estimate type requires a Layout with a Line Format set to 'By Service'")
            End Select
          Else
            ' Any other line format rejects types 1 and 3; types 2, 6 and 7 pass with either
            ' format.
            Select Case estimateType
              Case BY_TASK_ONLY, BY_TASK_PERSON '1,3
                Throw New Exception("This Estimate type requires a Layout with a Line Format set to 'By Task'")
            End Select
          End If

          ' rollupData adds the Subtotal* columns that the subtotal footer's hidden labels bind
          ' to, and returns a filtered copy with merged and zero rows removed.
          dt = rollupData(dt)
          createSubtotalGroup()
          ' When every row is filtered out, one row with DisplayOption HIDDEN is added so the
          ' report still renders; detailSection_Format hides the detail section for it.
          If dt.Rows.Count = 0 Then
            Dim noDetailRow As DataRow = dt.NewRow
            noDetailRow.Item("DisplayOption") = DisplayOption.HIDDEN
            dt.Rows.Add(noDetailRow)
          End If

          ' Bound through the default view of the rolled-up copy.
          dv = dt.DefaultView
          rpt.DataSource = dv
        Else
          appendError("No Data Found")
        End If

        '-- Run the Spec Sheet report and attach it behind the Estimate
        Dim specDoc As Object = Nothing
        ' The spec sheet runs as its own report with runReportOnly, so its rendered report object
        ' is taken from the response instead of an export.
        If specSheetIdList.Length > 0 Then
          Dim ss As New GALTEVIO.Reports.StandardReports.ProjectSpecSheet
          Dim ssResp As ASObject
          Dim rosr2 = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
          With rosr2
            .clearParams()
            ' Passes the raw specSheetKeys and projectKey parameters on unchanged.
            .addParam("SpecSheetKey", parms("specSheetKeys"))
            .addParam("ProjectKey", parms("projectKey"))
            rosr2("aspxCaller") = OverrideBlank(request("aspxCaller"), False)
            .addParam("runReportOnly", True)
          End With
          ssResp = ss.run(rosr2)
          ' If the spec sheet reports errors, specDoc stays Nothing and the estimate is produced
          ' without it.
          If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(ssResp) = False Then
            specDoc = ssResp.Item("report")
          End If
        End If

        ' The estimate must be rendered first, because its page collection only exists after
        ' rendering.
        If errorsExist = False Then runOnly(rpt)

        '-- Append the SpecSheet report to the end
        If specSheetIdList.Length > 0 = True Then
          ' Spec sheet pages are added after the estimate's own pages; specDoc is late-bound, so
          ' its Document member is resolved at run time.
          If specDoc IsNot Nothing And errorsExist = False Then
            rpt.Document.Pages.AddRange(specDoc.Document.Pages)
          End If
        End If


        ' Export runs after the append, so the exported file includes the spec sheet pages.
        If errorsExist = False Then exportOnly()


        ' A print event is logged only when logPrinting is exactly 1 and no error was recorded.
        If errorsExist = False And OverrideBlank(parms("logPrinting"), 0L) = 1 Then
          f.LogEvent(userKey, "Estimate", parms("estimateKey"), "Estimate Printed", parms("projectKey"), "Estimate " & OverrideBlank(parms("estimateFullName")).Trim & " was printed by " & userName)
        End If

      End If

    Catch ex As Exception
      ' Restores auto-close when an exception left the connection held open for the temp-table
      ' query.
      If d.AutoCloseConnection = False Then d.AutoCloseConnection = True
      appendError(ex.Message)
    End Try

    ' Builds the returned object, including any errors and warnings added above.
    Return setResponse()

  End Function


  ''' <summary>
  ''' Text boxes bound to Taxable show "*" when the value is 1 and blank otherwise, with a null
  ''' counting as 0; every rich text box has its text reapplied as HTML.
  ''' </summary>
  Protected Overrides Sub formatControl(ByVal section As GrapeCity.ActiveReports.SectionReportModel.Section, ByVal ctl As Object)
    If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
      Select Case ctl.DataField
        Case "Taxable"
          If OverrideNull(ctl.Value, 0L) = 1 Then
            ctl.Text = "*"
          Else
            ctl.Text = ""
          End If
      End Select
    End If

    If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.RichTextBox Then
      ctl.Html = ctl.Text
    End If
  End Sub

  ''' <summary>
  ''' Runs for each detail record: it hides placeholder rows, indents and bolds subject and
  ''' description text by the row's level, and loads the per-row expense and labor subreports.
  ''' </summary>
  Protected Overrides Sub detailSection_Format(ByVal sender As Object, ByVal e As EventArgs)
    Dim subjArr As Array = getSectionFieldsByDataField(sender, "Subject")
    Dim DescArr As Array = getSectionFieldsByDataField(sender, "Description")
    Dim ctl As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Dim detailSection As GrapeCity.ActiveReports.SectionReportModel.Section = getSection("Detail")

    Dim displayOpt As DisplayOption
    ' Without a DisplayOption field the row counts as NO_DETAIL, which hides both subreports
    ' below; a blank value becomes 1.
    If Fields("DisplayOption") Is Nothing Then displayOpt = DisplayOption.NO_DETAIL Else displayOpt = OverrideBlank(Fields("DisplayOption").Value, 1L, "")


    Dim lc As GALTEVIO.Reports.Framework.ReportDesigner.LayoutItem
    Dim indentSize As Single
    Dim boldSub As Boolean
    Dim indentLevel As Integer

    ' Called first so this record's indent and font changes start from a reset state and do not
    ' carry over from the previous record.
    resetControlProperties(detailSection)

    ' Matches the placeholder row added in run when rollupData left no rows.
    If displayOpt = DisplayOption.HIDDEN Then detailSection.Visible = False

    For j As Integer = 0 To subjArr.Length - 1
      ctl = subjArr(j)
      lc = getControlLayoutProperties(ctl.Name)
      ' InStr turns 0.25 into text using the current culture, so the test is true where the
      ' decimal separator is a comma; the stored width is then rewritten with a comma before it is
      ' converted to Single.
      If InStr(0.25, ",") > 0 Then
        indentSize = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2).ToString.Replace(".", ",")
      Else
        indentSize = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2)
      End If
      boldSub = OverrideBlank(lc.configData("BoldSummary"), False, "")
      ' Indent equals level times width; e.g. IndentLevel 2 with IndentWidth 0.25 shifts the
      ' control by 0.5.
      indentLevel = OverrideNull(Fields("IndentLevel").Value, 0L)
      indentControl(ctl, indentLevel * indentSize, lc, False)
      ' With BoldSummary set, the font is bold when the row's Bold is 1 or the layout item is
      ' bold, and regular otherwise.
      If boldSub = True Then
        ctl.Font = getFont(ctl.Font.Name, ctl.Font.Size, OverrideNull(Fields("Bold").Value, 0L) = 1 Or lc.fontBold, ctl.Font.Italic, ctl.Font.Underline)
      End If
    Next

    ' Description controls follow exactly the same indent and bold rules as Subject.
    For j As Integer = 0 To DescArr.Length - 1
      ctl = DescArr(j)
      lc = getControlLayoutProperties(ctl.Name)
      If InStr(0.25, ",") > 0 Then
        indentSize = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2).ToString.Replace(".", ",")
      Else
        indentSize = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2)
      End If
      boldSub = OverrideBlank(lc.configData("BoldSummary"), False, "")
      indentLevel = OverrideNull(Fields("IndentLevel").Value, 0L)
      indentControl(ctl, indentLevel * indentSize, lc, False)
      If boldSub = True Then
        ctl.Font = getFont(ctl.Font.Name, ctl.Font.Size, OverrideNull(Fields("Bold").Value, 0L) = 1 Or lc.fontBold, ctl.Font.Italic, ctl.Font.Underline)
      End If
    Next

    ' The per-row expense subreport is filled only when it sits in the Detail section and the row
    ' has detail; the report-footer placement is handled in reportFooterSection_Format.
    If expenseBreakout Is Nothing = False Then
      If expenseBreakout.Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail And displayOpt <> DisplayOption.NO_DETAIL Then

        d.RemoveParameters()
        d.AddParameter("@EstimateKey", estimateKey, 0)

        ' Project-type estimates pass the row's EntityKey as @ProjectKey; all other types pass it
        ' as @TaskKey.
        If estimateType = BY_PROJECT Then
          d.AddParameter("@ProjectKey", OverrideNull(Fields("EntityKey").Value, 0L), 0)
        Else
          d.AddParameter("@TaskKey", OverrideNull(Fields("EntityKey").Value, 0L), 0)
        End If

        Dim dvExp = d.ExecuteDataView("sptEstimateTaskExpenseGetForReportLayout")
        ' Blanks amounts on top-level sub-item rows before the view is bound.
        RemoveEstimateValues(dvExp)

        If d.Populated = True Then
          expenseBreakout.Visible = True
          Dim expenseBreakoutHeader As GrapeCity.ActiveReports.SectionReportModel.Section = getSection("ExpensesSubHeader")
          If expenseBreakoutHeader Is Nothing = True Then
            expenseBreakoutHeader = getSection("MultiExpensesSubHeader")
          End If
          ' Binds the subreport to the view; the tax overlay below then edits the rows of that
          ' same view in place.
          expenseBreakout.Report.DataSource = dvExp

          ' The tax overlay runs only when the company's AvalaraEnabled preference is nonzero; a
          ' blank preference counts as 0.
          Dim AvalaraEnabled = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
          If AvalaraEnabled <> 0 Then
            applyAvalaraTaxes(estimateKey, "expense", dvExp)
          End If
        Else
          HideControl(expenseBreakout)
        End If
      Else
        HideControl(expenseBreakout)
      End If
    End If

    If laborBreakout Is Nothing = False Then
      ' Same placement and detail test as the expense subreport; the labor query always takes the
      ' row's EntityKey as @EntityKey, whatever the estimate type.
      If laborBreakout.Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail And displayOpt <> DisplayOption.NO_DETAIL Then


        d.RemoveParameters()
        d.AddParameter("@EstimateKey", estimateKey, 0)
        d.AddParameter("@EntityKey", OverrideNull(Fields("EntityKey").Value, 0L), 0)

        ' d.Populated refers to this labor query, so an empty result hides the subreport.
        Dim dvLab As DataView = d.ExecuteDataView("sptEstimateTaskLaborGetForReportLayout")
        If d.Populated = True Then
          laborBreakout.Visible = True
          Dim laborBreakoutHeader As GrapeCity.ActiveReports.SectionReportModel.Section = getSection("LaborSubHeader")
          laborBreakout.Report.DataSource = dvLab


          Dim AvalaraEnabled = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
          If AvalaraEnabled <> 0 Then
            applyAvalaraTaxes(estimateKey, "labor", dvLab)
          End If
        Else
          HideControl(laborBreakout)
        End If
      Else
        HideControl(laborBreakout)
      End If
    End If

  End Sub

  ''' <summary>
  ''' For top-level rows (ParentEntityKey 0) shown as SUB_ITEM_DETAIL, it sets every cost, tax and
  ''' quantity-tier amount to DBNull. When TotalCost was 0, DisplayOption also becomes 0, which
  ''' expenseBreakoutDetail_Format treats as hidden.
  ''' </summary>
  Private Sub RemoveEstimateValues(ByRef EstimateView As DataView)
    For Each drv As DataRowView In EstimateView
      If OverrideBlank(drv("ParentEntityKey"), 0L, "") = 0 And
          drv("DisplayOption") = DisplayOption.SUB_ITEM_DETAIL Then
        ' TotalCost is tested before it is nulled below; the other way round it would always read
        ' as 0.
        If OverrideBlank(drv("TotalCost"), 0L, "") = 0 Then
          drv("DisplayOption") = 0
        End If
        drv("TotalCost") = DBNull.Value
        drv("BillableCost") = DBNull.Value
        drv("BillableCostWithTax") = DBNull.Value
        drv("TaxAmount") = DBNull.Value
        drv("TaxAmount2") = DBNull.Value
        drv("TotalCost2") = DBNull.Value
        drv("BillableCost2") = DBNull.Value
        drv("BillableCostWithTax2") = DBNull.Value
        drv("TaxAmountQty2") = DBNull.Value
        drv("TaxAmount2Qty2") = DBNull.Value
        drv("TotalCost3") = DBNull.Value
        drv("BillableCost3") = DBNull.Value
        drv("TaxAmountQty3") = DBNull.Value
        drv("TaxAmount2Qty3") = DBNull.Value
        drv("BillableCostWithTax3") = DBNull.Value
        drv("TotalCost4") = DBNull.Value
        drv("BillableCost4") = DBNull.Value
        drv("TaxAmountQty4") = DBNull.Value
        drv("TaxAmount2Qty4") = DBNull.Value
        drv("BillableCostWithTax4") = DBNull.Value
        drv("TotalCost5") = DBNull.Value
        drv("BillableCost5") = DBNull.Value
        drv("TaxAmountQty5") = DBNull.Value
        drv("TaxAmount2Qty5") = DBNull.Value
        drv("BillableCostWithTax5") = DBNull.Value
        drv("TotalCost6") = DBNull.Value
        drv("BillableCost6") = DBNull.Value
        drv("TaxAmountQty6") = DBNull.Value
        drv("TaxAmount2Qty6") = DBNull.Value
        drv("BillableCostWithTax6") = DBNull.Value

      End If
    Next
  End Sub

  ''' <summary>
  ''' Fills each bound page-footer text box that is still empty with the current value of its field,
  ''' when that value is not blank.
  ''' </summary>
  Private Sub pageFooter_Format(ByVal sender As Object, ByVal e As EventArgs) Handles pageFooterSection.Format

    For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In sender.Controls
      ' The type name is compared exactly, so only plain TextBox controls with a DataField are
      ' considered.
      If OverrideBlank(ctl.DataField).Length > 0 And ctl.GetType.Name = "TextBox" Then
        Dim textBox As GrapeCity.ActiveReports.SectionReportModel.TextBox = ctl
        If OverrideBlank(textBox.Text).Length = 0 And OverrideBlank(Fields(textBox.DataField).Value).Length > 0 Then
          textBox.Text = Fields(textBox.DataField).Value
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Runs per expense subreport row: it decides visibility, blanks amounts on top-level summary
  ''' rows, then indents and bolds the ItemName text.
  ''' </summary>
  Private Sub expenseBreakoutDetail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles expenseBreakoutDetail.Format
    Dim numberArray As Array = getSectionFieldsByDataField(sender, "ItemName")
    Dim cellContent As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Dim detailSection As GrapeCity.ActiveReports.SectionReportModel.Section = sender

    Dim lc As GALTEVIO.Reports.Framework.ReportDesigner.LayoutItem
    Dim indentSize As Single
    Dim boldSub As Boolean

    ' Child rows are hidden when marked NO_DETAIL or when BillableCostWithTax is 0; top-level rows
    ' are hidden when DisplayOption is 0, as RemoveEstimateValues sets for zero-cost summary rows.
    If (OverrideBlank(expenseBreakout.Report.Fields("ParentEntityKey").Value, 0L, "") > 0 _
            And (expenseBreakout.Report.Fields("DisplayOption").Value = DisplayOption.NO_DETAIL _
         Or OverrideBlank(expenseBreakout.Report.Fields("BillableCostWithTax").Value, 0L, "") = 0)) _
         Or (OverrideBlank(expenseBreakout.Report.Fields("ParentEntityKey").Value, 0L, "") = 0 And OverrideBlank(expenseBreakout.Report.Fields("DisplayOption").Value, 0L, "") = 0) Then
      detailSection.Visible = False
    Else
      ' Set explicitly because the same section object is reused for every row, and an earlier row
      ' may have hidden it.
      detailSection.Visible = True

      'Clear Estimate values on Summary Level Rows
      If OverrideBlank(expenseBreakout.Report.Fields("ParentEntityKey").Value, 0L, "") = 0 And expenseBreakout.Report.Fields("DisplayOption").Value = DisplayOption.SUB_ITEM_DETAIL Then
        For i As Integer = 0 To detailSection.Controls.Count - 1
          If (detailSection.Controls((i)).GetType Is GetType(GrapeCity.ActiveReports.SectionReportModel.TextBox)) Then
            cellContent = CType(detailSection.Controls(i), GrapeCity.ActiveReports.SectionReportModel.TextBox)

            Select Case cellContent.DataField
              Case "TotalCost", "BillableCost", "BillableCostWithTax", "TaxAmount", "TaxAmount2", "TotalCost2", "BillableCost2", "BillableCostWithTax2", "TaxAmountQty2", "TaxAmount2Qty2", "TotalCost3", "BillableCost3", "BillableCostWithTax3", "TaxAmountQty3", "TaxAmount2Qty3", "TotalCost4", "BillableCost4", "BillableCostWithTax4", "TaxAmountQty4", "TaxAmount2Qty4", "TotalCost5", "BillableCost5", "BillableCostWithTax5", "TaxAmountQty5", "TaxAmount2Qty5"

                cellContent.Value = ""

            End Select

          End If

        Next

      End If

      ' Same indent rule as the main detail section (level times IndentWidth), but the bold state
      ' comes only from the row's Bold field.
      For j As Integer = 0 To numberArray.Length - 1
        cellContent = numberArray(j)
        lc = getControlLayoutProperties(cellContent.Name)
        If InStr(0.25, ",") > 0 Then
          indentSize = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2).ToString.Replace(".", ",")
        Else
          indentSize = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2)
        End If
        boldSub = OverrideBlank(lc.configData("BoldSummary"), False, "")
        Dim indentLevel As Integer = OverrideNull(expenseBreakout.Report.Fields("IndentLevel").Value, 0L)
        indentControl(cellContent, indentLevel * indentSize, lc, False)
        If boldSub = True Then
          cellContent.Font = getFont(cellContent.Font.Name, cellContent.Font.Size, OverrideNull(expenseBreakout.Report.Fields("Bold").Value, 0L) = 1, cellContent.Font.Italic, cellContent.Font.Underline)
        End If
      Next
    End If


  End Sub

  ''' <summary>
  ''' Gets the GL company and client from the campaign, or from the project when there is no
  ''' campaign, and returns their addresses as FromAddress and ToAddress. It returns Nothing when
  ''' both keys are 0.
  ''' </summary>
  Private Function getAvalaraAddresses(campaignKey As Integer, projectKey As Integer, Optional estimateAddressKey As Integer = 0) As ASObject
    Dim result As New ASObject
    Dim FromAddress As ASObject
    Dim ToAddress As ASObject
    Dim GLCompanyKey As Long
    Dim ClientKey As Long

    If OverrideBlank(campaignKey, 0L, "") > 0 Then
      Dim camp As ASObject = getASObjectFromDataRow(f.GetCampaignRow(campaignKey))
      GLCompanyKey = OverrideBlank(camp("GLCompanyKey"), 0L, "")
      ClientKey = OverrideBlank(camp("ClientKey"), 0L, "")
    ElseIf OverrideBlank(projectKey, 0L, "") > 0 Then
      Dim proj As ASObject = getASObjectFromDataRow(f.GetProjectRow(projectKey))
      GLCompanyKey = OverrideBlank(proj("GLCompanyKey"), 0L, "")
      ClientKey = OverrideBlank(proj("ClientKey"), 0L, "")
    Else
      Return Nothing
    End If
    ' The from address belongs to the GL company; the to address belongs to the client, narrowed
    ' by the estimate's address key (0 when none).
    FromAddress = f.GetCompanyAddress(GLCompanyKey, companyKey)
    ToAddress = f.GetClientAddress(ClientKey, estimateAddressKey)
    result.Add("FromAddress", FromAddress)
    result.Add("ToAddress", ToAddress)

    Return result
  End Function

  ''' <summary>
  ''' Builds an Avalara request from the estimate's labor and expense rows and creates a sales tax
  ''' transaction for the estimate. A row without a tax code stops the whole request with a warning
  ''' and an error response.
  ''' </summary>
  Private Function getAvalaraTaxes(EstimateKey As Long, FromAddress As ASObject, ToAddress As ASObject, LaborTransactions As DataTable, ExpenseTransactions As DataTable, type As String) As GALTEVIO.Framework.AvaTaxResponse
    Dim req As New ASObject
    Dim GLCompanyKey As Long
    Dim ClientKey As Long
    Dim invoiceHeader As New ASObject
    Dim labor As New ArrayList
    Dim expenses As New ArrayList
    Dim manual As New ArrayList
    Dim estDr = f.GetEstimateRow(EstimateKey)

    ' Campaign wins over project, and project over lead; when none is set, GLCompanyKey and
    ' ClientKey stay 0.
    If OverrideBlank(estDr("CampaignKey"), 0L, "") > 0 Then
      Dim camp As ASObject = getASObjectFromDataRow(f.GetCampaignRow(estDr("CampaignKey")))
      GLCompanyKey = OverrideBlank(camp("GLCompanyKey"), 0L, "")
      ClientKey = OverrideBlank(camp("ClientKey"), 0L, "")
    ElseIf OverrideBlank(estDr("ProjectKey"), 0L, "") > 0 Then
      Dim proj As ASObject = getASObjectFromDataRow(f.GetProjectRow(estDr("ProjectKey")))
      GLCompanyKey = OverrideBlank(proj("GLCompanyKey"), 0L, "")
      ClientKey = OverrideBlank(proj("ClientKey"), 0L, "")
    ElseIf OverrideBlank(estDr("LeadKey"), 0L, "") > 0 Then
      Dim leadASO As ASObject = getASObjectFromDataRow(f.GetLeadRow(estDr("LeadKey")))
      GLCompanyKey = OverrideBlank(leadASO("GLCompanyKey"), 0L, "")
      ClientKey = OverrideBlank(leadASO("ClientKey"), 0L, "")
    End If
    Dim i As Integer
    Dim ClientCompany = getASObjectFromDataRow(f.GetCompanyRow(ClientKey))

    req.Add("data", New ASObject)
    ' The header uses today's date, fixed text for the ClientID and comment, and the client's tax
    ' exemption flag and reason.
    invoiceHeader("InvoiceDate") = Now.Date
    invoiceHeader("ClientID") = "ClientID"
    invoiceHeader("HeaderComment") = "Comment"

    invoiceHeader("AvalaraTaxExempt") = OverrideBlank(ClientCompany("AvalaraTaxExempt"), 0L, "")
    invoiceHeader("AvalaraTaxExemptReason") = OverrideBlank(ClientCompany("AvalaraTaxExemptReason"), "")
    req("data")("invoiceHeader") = invoiceHeader

    Dim lab As ASObject
    Dim exp As ASObject

    Dim code As String
    Dim type2 As String
    Dim tKey As Integer

    ' type selects which row sets are sent: "labor", "expense" or "both".
    If type = "labor" Or type = "both" Then
      For i = 0 To LaborTransactions.Rows.Count - 1
        Dim row As DataRow = LaborTransactions.Rows(i)
        d.RemoveParameters()

        d.AddParameter("@ClientKey", ClientKey)
        d.AddParameter("@CampaignKey", OverrideBlank(estDr("CampaignKey"), 0L, ""))
        d.AddParameter("@ProjectKey", OverrideBlank(estDr("ProjectKey"), 0L, ""))
        ' TaskKey is passed only when the source table has that column.
        If row.Table.Columns.Contains("TaskKey") Then d.AddParameter("@TaskKey", OverrideBlank(row("TaskKey"), 0L, ""))
        d.AddParameter("@Entity", "tService")
        d.AddParameter("@EntityKey", OverrideBlank(row("ServiceKey"), 0L, ""))

        ' Looks up the tax code for the service through the client, campaign, project and task
        ' hierarchy; Level and LevelKey default to tService and the service key, and are sent back
        ' as Ref1 and Ref2.
        Dim datarow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

        code = OverrideBlank(datarow("AvalaraTaxCode"), "")
        type2 = OverrideBlank(datarow("Level"), "tService")
        tKey = OverrideBlank(datarow("LevelKey"), OverrideBlank(row("ServiceKey"), 0L, ""))

        ' A single missing code aborts the request: lines built so far are dropped and hasError is
        ' returned.
        If code = "" Then
          appendWarning("-706")
          Dim err As New ASObject
          err("hasError") = True
          Return New GALTEVIO.Framework.AvaTaxResponse(err)
        End If
        lab = New ASObject
        ' Line keys are 1-based positions among the labor rows.
        lab.Add("Key", i + 1)
        lab.Add("AvalaraTaxCode", code)
        lab.Add("BilledItem", row("ServiceKey"))
        lab.Add("BilledItemName", row("ServiceKey"))
        lab.Add("BilledItemID", row("ServiceKey"))
        lab.Add("BilledHours", row("Hours"))
        lab.Add("BilledAmount", row("Gross"))
        lab.Add("Entity", "tService")
        lab.Add("EntityKey", row("ServiceKey"))
        lab.Add("Ref1", type2)
        lab.Add("Ref2", tKey)
        labor.Add(lab)
      Next

    End If
    If type = "expense" Or type = "both" Then
      For j As Integer = 0 To ExpenseTransactions.Rows.Count - 1
        Dim row As DataRow = ExpenseTransactions.Rows(j)
        d.RemoveParameters()

        d.AddParameter("@ClientKey", ClientKey)
        d.AddParameter("@CampaignKey", OverrideBlank(estDr("CampaignKey"), 0L, ""))
        d.AddParameter("@ProjectKey", OverrideBlank(estDr("ProjectKey"), 0L, ""))
        If row.Table.Columns.Contains("TaskKey") Then d.AddParameter("@TaskKey", OverrideBlank(row("TaskKey"), 0L, ""))
        d.AddParameter("@Entity", "tItem")
        d.AddParameter("@EntityKey", OverrideBlank(row("ItemKey"), 0L, ""))

        Dim datarow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

        code = OverrideBlank(datarow("AvalaraTaxCode"), "")
        type2 = OverrideBlank(datarow("Level"), "tItem")
        tKey = OverrideBlank(datarow("LevelKey"), OverrideBlank(row("ItemKey"), 0L, ""))

        If code = "" Then
          appendWarning("-706")
          Dim err As New ASObject
          err("hasError") = True
          Return New GALTEVIO.Framework.AvaTaxResponse(err)
        End If
        exp = New ASObject
        ' After a completed labor loop, i holds the labor row count, so expense keys continue the
        ' numbering: with 3 labor rows the first expense gets 4. For type "expense" alone, i stays
        ' 0 and the keys start at 1.
        exp.Add("Key", i + j + 1)
        exp.Add("AvalaraTaxCode", code)
        exp.Add("BilledServiceDescription", row("ItemKey"))
        exp.Add("BilledServiceCode", row("ItemKey"))
        exp.Add("Quantity", row("ApprovedQuantity"))
        exp.Add("AmountBilled", row("ApprovedBillableCost"))
        exp.Add("Entity", "tItem")
        exp.Add("EntityKey", row("ItemKey"))
        exp.Add("Ref1", type2)
        exp.Add("Ref2", tKey)
        expenses.Add(exp)
      Next
    End If
    ' The service is called only when at least one line was built; otherwise an empty response is
    ' returned.
    If expenses.Count > 0 Or labor.Count > 0 Then

      req("data")("expenses") = expenses.ToArray
      req("data")("labor") = labor.ToArray
      req("data")("manualLines") = manual.ToArray
      req("data")("fromAddress") = FromAddress
      req("data")("toAddress") = ToAddress

      ' The client is created for the GL company resolved above, and the transaction is recorded
      ' against tEstimate and this estimate's key.
      Dim api As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, GLCompanyKey, True)

      Return api.createSalesTaxTransactionDORLEMEX(req, "tEstimate", estDr("EstimateKey"))
    Else
      Return New GALTEVIO.Framework.AvaTaxResponse(Nothing)
    End If

  End Function

  Protected Overrides Sub reportFooterSection_Format(sender As Object, e As EventArgs)
    If expenseBreakout Is Nothing = False Then
      If expenseBreakout.Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.ReportFooter Then

        d.RemoveParameters()
        d.AddParameter("@EstimateKey", estimateKey, 0)
        d.AddParameter("@TaskKey", -1L)

        Dim dvExp As DataView = d.ExecuteDataView("sptEstimateTaskExpenseGetForReportLayout")
        RemoveEstimateValues(dvExp)

        If d.Populated = True Then
          Dim AvalaraEnabled = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
          If AvalaraEnabled <> 0 Then
            applyAvalaraTaxes(estimateKey, "expense", dvExp)
          End If
          expenseBreakout.Visible = True
          expenseBreakout.Report.DataSource = dvExp
        Else
          expenseBreakout.Visible = False
        End If
      Else
        ' Any placement other than the detail section or report footer hides the subreport here.
        HideControl(expenseBreakout)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Marks rows for removal and merges grouped rows into their summary row, then returns a copy of
  ''' the data filtered to the kept rows. Merged rows add their LaborGross, TotalGross and
  ''' LaborHours to the summary row and pass their Taxable1/Taxable2 "*" flags up to it. The summary
  ''' row also lists every merged EstDetailKey, including its own, in EstDetailKeyArray.
  ''' </summary>
  Private Function rollupData(ByVal estimateData As DataTable) As DataTable
    Dim dv As DataView = estimateData.DefaultView
    Dim allDetailKeys As String = ""
    Dim firstGroupRow As Long = -1
    Dim rollupIndentLevel As Integer = 0
    Dim subtotalSubjHash As New Hashtable
    Dim subtotalIndentLevel As Integer
    Dim currentSubtotalIndentLevel As Integer = 0
    Dim groupChangeArr As Array = getFieldsByDataField("TotalGross")
    Dim lc As GALTEVIO.Reports.Framework.ReportDesigner.LayoutItem
    Dim showZeroRows As Boolean


    ' Zero-total rows are kept if any TotalGross control in the layout has ShowZeroRow set.
    For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In groupChangeArr
      lc = getControlLayoutProperties(ctl.Name)
      showZeroRows = OverrideBlank(lc.configData("ShowZeroRow"), False, "")
      If showZeroRows = True Then Exit For
    Next

    ' Only the first Subject control's IndentWidth is used; it is stored on every row for the
    ' subtotal footer.
    Dim subtotalIndentWidth As Single = 0
    For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In getFieldsByDataField("Subject")
      lc = getControlLayoutProperties(ctl.Name)
      If InStr(0.25, ",") > 0 Then
        subtotalIndentWidth = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2).ToString.Replace(".", ",")
      Else
        subtotalIndentWidth = OverrideBlank(lc.configData("IndentWidth"), 0.0#, "", 2)
      End If
      Exit For
    Next

    Dim totalDetailsRemoved As New Hashtable

    ' Added as string columns; createSubtotalGroup binds hidden footer labels to the indent
    ' columns, and the subject label may bind to SubtotalSubject.
    estimateData.Columns.Add("EstDetailKeyArray", Type.GetType("System.String"))
    estimateData.Columns.Add("SubtotalSubject", Type.GetType("System.String"))
    estimateData.Columns.Add("SubtotalIndentWidth", Type.GetType("System.String"))
    estimateData.Columns.Add("SubtotalIndentLevel", Type.GetType("System.String"))

    ' totalDetailsRemoved collects EstDetailKeys to filter out; the Hashtable keeps each key once.
    For k As Long = 0 To estimateData.Rows.Count - 1
      Dim er As DataRow = estimateData.Rows(CInt(k))
      er("SubtotalIndentWidth") = subtotalIndentWidth

      ' Expense rows shown by the subreport are dropped from the main list: in footer placement,
      ' all except tWorkType; in detail placement, only tItem rows.
      If Not expenseBreakout Is Nothing = True And er("ExpenseItem") = True Then
        If (expenseBreakout.Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.ReportFooter And er("Entity") <> "tWorkType") Or
            (expenseBreakout.Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail And er("Entity") = "tItem") Then
          ' Report/Field Level - Record after region totaled
          If Not totalDetailsRemoved.ContainsKey(CLng(er("EstDetailKey"))) Then
            totalDetailsRemoved.Add(CLng(er("EstDetailKey")), Nothing)
          End If
          Continue For
        End If
      End If

      ' Report/Field Level - Exp Tasks and Item Level Tasks make rows if have Region(linked to Report or Region)
      If Not expenseBreakout Is Nothing = True AndAlso
         (expenseBreakout.Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.ReportFooter And er("Entity") = "tTask" And
          er("EntityKey") = 0 And OverrideBlank(er("KeepRow"), 0L, "") <> 1) Then
        If Not totalDetailsRemoved.ContainsKey(CLng(er("EstDetailKey"))) Then
          totalDetailsRemoved.Add(CLng(er("EstDetailKey")), Nothing)
        End If
        Continue For
      End If

      'Indent Level of record
      subtotalIndentLevel = OverrideBlank(er("IndentLevel"), 0L, "")
      ' Each level remembers the latest subject seen there plus " Subtotal", and a row takes the
      ' entry for the level above. E.g. a level-2 row after a level-1 row "Design" gets "Design
      ' Subtotal".
      er("SubtotalIndentLevel") = subtotalIndentLevel

      'Assign subject
      subtotalSubjHash(subtotalIndentLevel) = OverrideBlank(er("Subject")) & " Subtotal"

      'Assign subject
      If subtotalSubjHash.ContainsKey(subtotalIndentLevel - 1) = True Then
        er("SubtotalSubject") = subtotalSubjHash(subtotalIndentLevel - 1)
      End If

      ' maxLineLevel only grows and is never reset here.
      If OverrideBlank(er("IndentLevel"), 0L, "") > maxLineLevel Then maxLineLevel = OverrideBlank(er("IndentLevel"), 0L, "")

      ' Assign EstDetailKey to higher summary record
      If firstGroupRow < 0 Then
        ' A group starts when the row matches one of four cases. By task or project type with
        ' top-level tasks, at indent 0. By service, or project type with summary tasks, with
        ' DisplayOption 1 or 3. By task with all tasks, with DisplayOption 1 or 3. By task with
        ' summary tasks, with TaskType 1.
        If ((lineFormat = LINE_FORMAT_BY_TASK Or estimateType = 6) And taskDetailOption = TOP_LEVEL_TASKS _
            And OverrideBlank(er("IndentLevel"), 0L, "") = 0) _
              Or ((lineFormat = LINE_FORMAT_BY_SERVICE Or (estimateType = 6 And taskDetailOption = 1)) And (OverrideBlank(er("DisplayOption"), 2L, "") = 3 Or OverrideBlank(er("DisplayOption"), 2L, "") = 1)) _
              Or (lineFormat = LINE_FORMAT_BY_TASK And taskDetailOption = 2 And (OverrideBlank(er("DisplayOption"), 2L, "") = 3 Or OverrideBlank(er("DisplayOption"), 2L, "") = 1)) _
              Or (lineFormat = LINE_FORMAT_BY_TASK And taskDetailOption = 1 And (OverrideBlank(er("TaskType"), 0L, "") = BY_TASK_ONLY)) Then
          firstGroupRow = k
          currentSubtotalIndentLevel = OverrideBlank(er("IndentLevel"), 0L, "")
        End If
      Else
        ' A row at the same or a shallower level ends the current group; with DisplayOption 1 or 3
        ' it starts a new one, otherwise grouping stops until a later row meets the start test.
        If OverrideBlank(er("IndentLevel"), 0L, "") <= currentSubtotalIndentLevel Then
          If OverrideBlank(er("DisplayOption"), 2L, "") = 3 Or OverrideBlank(er("DisplayOption"), 2L, "") = 1 Then
            currentSubtotalIndentLevel = OverrideBlank(er("IndentLevel"), 0L, "")
            firstGroupRow = k
          Else
            firstGroupRow = -1
          End If
        End If
      End If

      ' The group row itself passes here too, so its own EstDetailKey is the first entry in its
      ' key list.
      If firstGroupRow >= 0 Then
        If estimateData.Rows(CInt(firstGroupRow))("EstDetailKeyArray").ToString.Length > 0 Then
          estimateData.Rows(CInt(firstGroupRow))("EstDetailKeyArray") &= ","
        End If
        estimateData.Rows(CInt(firstGroupRow))("EstDetailKeyArray") &= er("EstDetailKey").ToString

        ' E.g. a group row with LaborHours 2 followed by deeper rows with 3 and 5 ends with 10
        ' hours, and both deeper rows are removed.
        If k <> firstGroupRow Then
          If Not totalDetailsRemoved.ContainsKey(CLng(er("EstDetailKey"))) Then
            totalDetailsRemoved.Add(CLng(er("EstDetailKey")), Nothing)
          End If
          estimateData.Rows(CInt(firstGroupRow))("LaborGross") =
              OverrideBlank(estimateData.Rows(CInt(firstGroupRow))("LaborGross"), 0.0, "", 2) +
              OverrideBlank(estimateData.Rows(CInt(k))("LaborGross"), 0.0, "", 2)
          estimateData.Rows(CInt(firstGroupRow))("TotalGross") =
              OverrideBlank(estimateData.Rows(CInt(firstGroupRow))("TotalGross"), 0.0, "", 2) +
              OverrideBlank(estimateData.Rows(CInt(k))("TotalGross"), 0.0, "", 2)
          estimateData.Rows(CInt(firstGroupRow))("LaborHours") =
              OverrideBlank(estimateData.Rows(CInt(firstGroupRow))("LaborHours"), 0.0, "", 2) +
              OverrideBlank(estimateData.Rows(CInt(k))("LaborHours"), 0.0, "", 2)
          If OverrideBlank(estimateData.Rows(CInt(k))("Taxable1")) = "*" Then
            estimateData.Rows(CInt(firstGroupRow))("Taxable1") = "*"
          End If
          If OverrideBlank(estimateData.Rows(CInt(k))("Taxable2")) = "*" Then
            estimateData.Rows(CInt(firstGroupRow))("Taxable2") = "*"
          End If
        End If
      End If
    Next

    '*********************************************************************************
    '**********  Remove 1st call for subtotals if no rows or $  **********************
    '*********************************************************************************
    If showZeroRows = False Then
      ' This pass reads dv.ToTable, which has no filter yet and already holds the rolled-up
      ' totals, so summary rows are judged by their merged amounts.
      Dim row1Data As New Hashtable
      Dim workTypeKeys As New Hashtable
      Dim rowHash1 As New Hashtable
      Dim rowHash2 As Hashtable
      For Each rowDetail As DataRow In dv.ToTable.Rows
        ' Any row whose total is 0 is marked first; rows that turn out to have a positive
        ' rolled-up amount are restored below.
        If OverrideBlank(rowDetail("TotalGross"), 0.0, "", 2) = 0 Then
          If Not totalDetailsRemoved.ContainsKey(CLng(rowDetail("EstDetailKey"))) Then
            totalDetailsRemoved.Add(CLng(rowDetail("EstDetailKey")), Nothing)
          End If
        End If
        ' In task format, workTypeKeys maps each task's EntityKey to its detail row, and rowHash1
        ' collects totals per summary task; child tasks of TaskType 1 are held as nested tables of
        ' task keys.
        If lineFormat = LINE_FORMAT_BY_TASK Then
          If OverrideBlank(rowDetail("Entity")) = "tTask" Then
            workTypeKeys.Add(CLng(rowDetail("EntityKey")), rowDetail("EstDetailKey"))
          End If
          If OverrideBlank(rowDetail("SummaryTaskKey"), 0L, "") > 0 And taskDetailOption <> TOP_LEVEL_TASKS Then 'Level key for lower key
            If rowHash1.ContainsKey(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, "")) Then
              If rowDetail("TaskType") = BY_TASK_ONLY Then
                If Not TypeOf rowHash1(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, "")) Is Hashtable Then
                  rowHash2 = New Hashtable
                  rowHash2.Add(CLng(rowDetail("EntityKey")), Nothing)
                  rowHash1(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, "")) = rowHash2
                Else
                  rowHash2 = rowHash1(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, ""))
                  If Not rowHash2.ContainsKey(CLng(rowDetail("EntityKey"))) Then
                    rowHash2.Add(CLng(rowDetail("EntityKey")), Nothing)
                  End If
                End If
              Else
                If Not TypeOf rowHash1(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, "")) Is Hashtable Then
                  rowHash1(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, "")) += OverrideBlank(rowDetail("TotalGross"), 0.0, "", 2)
                Else
                  rowHash2 = rowHash1(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, ""))
                  rowHash2(CLng(rowDetail("EntityKey"))) += OverrideBlank(rowDetail("TotalGross"), 0.0, "", 2)
                End If
              End If
            Else
              If rowDetail("TaskType") = BY_TASK_ONLY Then
                rowHash2 = New Hashtable
                rowHash2.Add(CLng(rowDetail("EntityKey")), Nothing)
                rowHash1.Add(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, ""), rowHash2)
              Else
                rowHash1.Add(OverrideBlank(rowDetail("SummaryTaskKey"), 0L, ""), OverrideBlank(rowDetail("TotalGross"), 0.0, "", 2))
              End If
            End If

          Else
            ' With top-level tasks only, or without a summary task, each row gets its own entry,
            ' keyed by EntityKey, holding just its own key.
            rowHash2 = New Hashtable
            rowHash2.Add(CLng(rowDetail("EntityKey")), Nothing)
            rowHash1.Add(OverrideBlank(rowDetail("EntityKey"), 0L, ""), rowHash2)
          End If
        Else
          ' In service format, workTypeKeys maps each work type row to its detail key (expense
          ' work types only when no expense subreport exists), and rowHash1 sums TotalGross per
          ' WorkTypeKey.
          If OverrideBlank(rowDetail("Entity")) = "tWorkType" _
                AndAlso (rowDetail("ExpenseItem") = False _
                Or expenseBreakout Is Nothing = True) Then
            workTypeKeys.Add(CLng(rowDetail("EntityKey")), rowDetail("EstDetailKey"))
          End If
          If OverrideBlank(rowDetail("WorkTypeKey"), 0L, "") > 0 Then
            If Not rowHash1.ContainsKey(OverrideBlank(rowDetail("WorkTypeKey"), 0L, "")) Then
              rowHash1.Add(OverrideBlank(rowDetail("WorkTypeKey"), 0L, ""), 0)
            End If
            rowHash1(CLng(rowDetail("WorkTypeKey"))) += OverrideBlank(rowDetail("TotalGross"), 0.0, "", 2)
          End If
        End If
      Next

      ' Nested entries are resolved to an amount with rollupSummaryTaskAmounts; plain entries
      ' already hold their summed amount.
      For Each entry As DictionaryEntry In rowHash1

        If TypeOf entry.Value Is Hashtable Then
          row1Data.Add(CLng(entry.Key), rollupSummaryTaskAmounts(entry.Value, rowHash1))

        Else
          row1Data.Add(CLng(entry.Key), entry.Value)
        End If
      Next

      ' E.g. work type 12 with items of 30 and 0 sums to 30, so work type 12's own row is
      ' un-removed even if its own TotalGross is 0.
      For Each entry As DictionaryEntry In row1Data
        If entry.Value > 0 Then
          If totalDetailsRemoved.ContainsKey(OverrideBlank(workTypeKeys(CLng(entry.Key)), 0L, "")) Then
            totalDetailsRemoved.Remove(OverrideBlank(workTypeKeys(CLng(entry.Key)), 0L, ""))
          End If
        End If
      Next
    End If  'end of $0 catch
    '*********************************************************************************

    If totalDetailsRemoved.Count > 0 Then
      ' A single-row result is never filtered.
      If estimateData.Rows.Count = 1 Then
        totalDetailsRemoved.Clear()
      End If
    End If

    For Each entry As DictionaryEntry In totalDetailsRemoved
      If allDetailKeys.Length > 0 Then allDetailKeys &= ","
      allDetailKeys &= entry.Key.ToString
    Next

    ' Campaign segment and EXPENSES rows pass the filter even when their keys were marked.
    If allDetailKeys.Length > 0 Then allDetailKeys = "EstDetailKey NOT IN (" & allDetailKeys & ") OR Entity IN ('tCampaignSegment', 'EXPENSES')"
    ' An empty filter keeps every row.
    dv.RowFilter = allDetailKeys
    Return dv.ToTable
  End Function

  ''' <summary>
  ''' Turns a nested table of task keys into an amount: each key uses the plain total stored for it
  ''' in AllKeys, and falls back to the entry's own value, or 0 when that is empty. E.g. child tasks
  ''' 21 and 22, with 40 stored for 21 and nothing for 22, give 40.
  ''' </summary>
  Private Function rollupSummaryTaskAmounts(ParentKeys As Hashtable, ByRef AllKeys As Hashtable) As Double
    Dim grossAmt As Double = 0
    For Each entry As DictionaryEntry In ParentKeys
      If TypeOf entry.Value Is Hashtable Then
        grossAmt = rollupSummaryTaskAmounts(entry.Value, AllKeys)
      Else
        If AllKeys.ContainsKey(CLng(entry.Key)) Then
          If TypeOf AllKeys(CLng(entry.Key)) Is Hashtable = False Then
            grossAmt += OverrideBlank(AllKeys(CLng(entry.Key)), 0.0, "", 2)
          Else
            grossAmt += OverrideBlank(entry.Value, 0.0, "", 2)
          End If
        Else
          grossAmt += OverrideBlank(entry.Value, 0.0, "", 2)

        End If
      End If

    Next
    Return grossAmt
  End Function

  ''' <summary>
  ''' Adds a group header and footer pair that breaks on IndentLevel. The footer gets hidden labels
  ''' carrying the level values, plus summed copies of every ShowSubtotal control and a subtotal
  ''' caption under each detail Subject box.
  ''' </summary>
  Private Sub createSubtotalGroup()
    Dim summaryCtlArr As Array = getFieldsByConfigData("ShowSubtotal", True)
    Dim subtotalTextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Dim detailSection As GrapeCity.ActiveReports.SectionReportModel.Section = getSection("Detail")
    Dim subjectTextBoxArr As Array = getSectionFieldsByDataField(detailSection, "Subject")

    Dim levelLabel As New GrapeCity.ActiveReports.SectionReportModel.Label
    Dim indentLabel As New GrapeCity.ActiveReports.SectionReportModel.Label
    Dim indentSizeLabel As New GrapeCity.ActiveReports.SectionReportModel.Label

    Dim lc As GALTEVIO.Reports.Framework.ReportDesigner.LayoutItem
    Dim boldTotal As Boolean = False
    Dim boldSubtotalTask As Boolean = False

    'Create Header and Footer for Subtotals
    de.report.Sections.InsertGroupHF("SubtotalGH", "SubtotalGF")

    'Set Subtotal Header to detail group by indent level
    subtotalHeader = de.report.Sections("SubtotalGH")
    ' The header exists only to define the group; it has zero height and is hidden.
    With subtotalHeader
      .DataField = "IndentLevel"
      .Height = 0.0
      .Visible = False
    End With

    'Add indent labels
    With levelLabel
      .DataField = "IndentLevel"
      .Visible = False
    End With

    With indentLabel
      .DataField = "SubtotalIndentLevel"
      .Visible = False
    End With

    With indentSizeLabel
      .DataField = "SubtotalIndentWidth"
      .Visible = False
    End With

    subtotalFooter = de.report.Sections("SubtotalGF")
    ' The hidden labels let subtotalFooter_Format read the group's level, subtotal indent level
    ' and indent width when it formats the footer.
    With subtotalFooter
      .CanGrow = True
      .BackColor = detailSection.BackColor
      .Controls.Add(levelLabel)
      .Controls.Add(indentSizeLabel)
      .Controls.Add(indentLabel)
    End With

    'Create subtotals
    For Each ctl As GrapeCity.ActiveReports.SectionReportModel.TextBox In summaryCtlArr
      lc = getControlLayoutProperties(ctl.Name)

      'Check summary controls settings for bolding
      boldTotal = IIf(boldTotal, boldTotal, OverrideBlank(lc.configData("BoldSubtotal"), False, ""))
      boldSubtotalTask = IIf(boldSubtotalTask, boldSubtotalTask, OverrideBlank(lc.configData("LabelSubtotal"), False, ""))

      'Create Summary Controls in Footer
      subtotalTextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      With subtotalTextBox
        .Name = ctl.Name & "_subtotal"
        .Alignment = ctl.Alignment
        .BackColor = ctl.BackColor
        .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        .Bounds = ctl.Bounds
        .CanGrow = True
        .CanShrink = ctl.CanShrink
        .DataField = ctl.DataField
        .Font = getFont(ctl.Font.Name, ctl.Font.Size, boldTotal, ctl.Font.Italic, ctl.Font.Underline)
        .ForeColor = ctl.ForeColor
        .Height = ctl.Height
        .Left = ctl.Left
        .Top = 0.0
        .OutputFormat = ctl.OutputFormat
        ' Sums the same field over the rows of each SubtotalGH group, restarting at each group
        ' break.
        .SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Sum
        .SummaryGroup = "SubtotalGH"
        .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        .Padding = ctl.Padding
        ' The tag is how subtotalFooter_Format tells the amount boxes apart from the caption
        ' boxes.
        .Tag = "subtotal"
      End With

      subtotalFooter.Controls.Add(subtotalTextBox)

    Next

    'Create Subtotal Label
    For Each ctl As GrapeCity.ActiveReports.SectionReportModel.TextBox In subjectTextBoxArr
      lc = getControlLayoutProperties(ctl.Name)
      subtotalTextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox
      With subtotalTextBox
        .Name = ctl.Name & "_subtotal"
        .Alignment = ctl.Alignment
        .BackColor = ctl.BackColor
        .Bounds = ctl.Bounds
        .CanGrow = True
        .CanShrink = ctl.CanShrink
        ' With LabelSubtotal set, the caption shows the row's SubtotalSubject (e.g. "Design
        ' Subtotal"); otherwise it shows the fixed word "Subtotal".
        If boldSubtotalTask Then
          .DataField = "SubtotalSubject"
        Else
          .DataField = ""
          .Text = "Subtotal"
        End If

        .Font = getFont(ctl.Font.Name, ctl.Font.Size, boldTotal, ctl.Font.Italic, ctl.Font.Underline)
        .ForeColor = ctl.ForeColor
        .Height = ctl.Height
        .Left = ctl.Left
        .Top = 0.0
        .OutputFormat = ctl.OutputFormat
        .Padding = ctl.Padding
        .Tag = "subtotalSubject"
      End With

      subtotalFooter.Controls.Add(subtotalTextBox)

    Next


  End Sub

  ''' <summary>
  ''' Keeps each subtotal footer hidden unless its group is at the deepest line level and at least
  ''' one summed amount is non-null, and shifts the caption by the group's indent.
  ''' </summary>
  Private Sub subtotalFooter_Format(ByVal sender As Object, ByVal e As EventArgs) Handles subtotalFooter.Format
    Dim labelCtl As GrapeCity.ActiveReports.SectionReportModel.Label
    Dim textBoxCtl As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Dim sectionCtl As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    sectionCtl = CType(sender, GrapeCity.ActiveReports.SectionReportModel.GroupFooter)

    Dim showSection As Boolean = False


    Dim indentLevel As Integer
    Dim indentSize As Single

    ' Hidden first, so every early return below leaves the footer hidden.
    sectionCtl.Visible = False

    'Get indent label values
    For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In sectionCtl.Controls
      If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.Label Then
        labelCtl = CType(ctl, GrapeCity.ActiveReports.SectionReportModel.Label)

        Select Case labelCtl.DataField
          Case "IndentLevel"
            ' E.g. with maxLineLevel 2, a group of level-1 rows shows no subtotal.
            If labelCtl.Value <> maxLineLevel Then
              Return
            End If

          Case "SubtotalIndentLevel"
            indentLevel = CInt(labelCtl.Value)
          Case "SubtotalIndentWidth"
            indentSize = CSng(labelCtl.Value)
        End Select
      End If
    Next

    'Indent Levels
    For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In sectionCtl.Controls
      If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
        textBoxCtl = CType(ctl, GrapeCity.ActiveReports.SectionReportModel.TextBox)
        Select Case textBoxCtl.Tag
          Case "subtotal"
            ' A footer whose summed amounts are all DBNull stays hidden.
            If textBoxCtl.Value IsNot DBNull.Value Then showSection = True
          Case "subtotalSubject"

            ' E.g. SubtotalIndentLevel 2 with width 0.25 moves the caption right by 0.5 and
            ' narrows it by 0.5, so its right edge stays where it was.
            textBoxCtl.Left = originalBounds(textBoxCtl).Left + indentLevel * indentSize
            textBoxCtl.Width = originalBounds(textBoxCtl).Width - indentLevel * indentSize

        End Select
      End If
    Next

    If showSection Then sectionCtl.Visible = True
  End Sub

  ''' <summary>
  ''' Acts only when the estimate's key appears in the session's estimatesCalculatedByAvalara list.
  ''' Stored tax data is reused when present; otherwise the service is asked, the view's rows are
  ''' updated and the totals are saved. Every path returns True.
  ''' </summary>
  Private Function applyAvalaraTaxes(estimateKey As Int32, type As String, dv As DataView) As Boolean

    If OverrideBlank(type, "") = "" Then type = "expense"
    Dim appSess As New GALTEVIO.Framework.AppSession("company", companyKey)
    Dim estimateListString As String
    Dim avaTaxData As ASObject
    Dim estimates As DataSet
    Dim estimate As DataRow
    Dim response As GALTEVIO.Framework.AvaTaxResponse
    Dim fromAddress As ASObject
    Dim toAddress As ASObject
    Dim HasWarning As Boolean
    Dim updateData As ASObject

    estimateListString = OverrideBlank(appSess.getValue("estimatesCalculatedByAvalara", ""))
    ' Keys are matched with commas on both sides, so a list ",12,57," matches 57 but not 5 or 7.
    If estimateListString.Contains("," & estimateKey.ToString & ",") Then
      d.RemoveParameters()
      d.AddParameter("@Entity", "tEstimate")
      d.AddParameter("@EntityKey", estimateKey)

      avaTaxData = getASObjectFromDataRow(d.ExecuteDataRow("sptAvalaraTaxDataGet"))


      ' No stored tax data, so the estimate's details are loaded and a new tax request is built.
      If avaTaxData Is Nothing OrElse avaTaxData.Count = 0 Then

        'Getting sales tax information from Avalara
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@EstimateKey", estimateKey)
        d.AddParameter("@ProjectKey", 0L)
        d.AddParameter("@CampaignKey", 0L)
        d.AddParameter("@LeadKey", 0L)

        ' Tables 6 and 7 of the detail set are passed as the labor and expense rows of the
        ' request.
        estimates = d.ExecuteDataset("sptEstimateGetAllDetails")
        estimate = estimates.Tables(0).Rows(0)
        updateData = New ASObject
        updateData = getASObjectFromDataRow(estimate)



        Dim changedAddresses As ASObject = getAvalaraAddresses(OverrideBlank(updateData("CampaignKey"), 0L, ""), OverrideBlank(updateData("ProjectKey"), 0L, ""), OverrideBlank(updateData("AddressKey"), 0L, ""))

        If changedAddresses IsNot Nothing Then
          fromAddress = changedAddresses("FromAddress")
          toAddress = changedAddresses("ToAddress")
        End If

        HasWarning = False
        ' A missing from or to address adds a warning and skips the request, leaving the rows
        ' unchanged.
        If fromAddress Is Nothing OrElse fromAddress.Count = 0 Then
          appendWarning("-703")
          HasWarning = True
        End If


        If toAddress Is Nothing OrElse toAddress.Count = 0 Then
          appendWarning("-703")
          HasWarning = True
        End If
        If HasWarning = False Then
          response = getAvalaraTaxes(estimateKey, fromAddress, toAddress, estimates.Tables(6), estimates.Tables(7), type)

          ' When the response has no error, its lines are matched back to rows of the bound view.
          If OverrideBlank(response.resp("hasError"), False, "") = False Then
            For Each item In CType(response.resp("lines"), IEnumerable)
              ' The line's itemCode is split on "|", and its second part is the row key; e.g.
              ' "x|42" matches key 42.
              Dim codeArr As Array = item("itemCode").Split("|")
              Dim type2 As String = codeArr(0)
              Dim TK As Integer = codeArr(1)
              For Each rw As DataRow In dv.Table.Rows
                If type = "expense" Then
                  ' An expense row matches on item key, on amount equal to BillableCost and on
                  ' equal quantity, each taken to 2 places. E.g. BillableCost 100 with tax 8.25
                  ' gives BillableCostWithTax 108.25, and the second tax is zeroed.
                  If TK.ToString = rw("ItemKey").ToString And OverrideBlank(item("lineAmount"), 0.0, "", 2) = OverrideBlank(rw("BillableCost"), 0.0, "", 2) And OverrideBlank(item("quantity"), 0.0, "", 2) = OverrideBlank(rw("Quantity"), 0.0, "", 2) Then
                    rw("TaxAmount") = OverrideBlank(item("tax"), 0.0, "", 2)
                    rw("TaxAmount2") = 0.0
                    rw("Taxable2") = ""
                    rw("BillableCostWithTax") = rw("BillableCost") + OverrideBlank(item("tax"), 0.0, "", 2)
                    If OverrideBlank(item("isItemTaxable"), False, "") Then
                      rw("Taxable") = "*"
                    Else
                      rw("Taxable") = ""
                    End If
                  End If
                Else
                  ' Labor rows match on service key, Gross and Hours; only their taxable flags
                  ' change, not their amounts.
                  If TK.ToString = rw("ServiceKey").ToString And OverrideBlank(item("lineAmount"), 0.0, "", 2) = OverrideBlank(rw("Gross"), 0.0, "", 2) And OverrideBlank(item("quantity"), 0.0, "", 2) = OverrideBlank(rw("Hours"), 0.0, "", 2) Then
                    rw("Taxable2") = ""
                    If OverrideBlank(item("isItemTaxable"), False, "") Then
                      rw("Taxable1") = "*"
                    Else
                      rw("Taxable1") = ""
                    End If

                  End If
                End If
              Next

            Next
            'update tax data to tEstimate.SalesTaxAmount

            d.RemoveParameters()
            ' Saves the response's total tax on the estimate, then writes the tax data for
            ' tEstimate.
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, OverrideBlank(response.resp("totalTax"), 0.0, "", 2))
            d.ExecNonQuery("sptEstimateUpdateTaxAvalara")

            d.RemoveParameters()
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tEstimate")
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, estimateKey)
            d.AddParameter("@TaxData", SqlDbType.Text, Len(OverrideBlank(avaTaxData, "")), OverrideBlank(avaTaxData, ""))
            d.ExecNonQuery("sptAvalaraTaxDataUpdate")

          End If
        End If
      Else

        ' Stored tax data is parsed and applied with the same matching rules as a fresh response,
        ' without calling the service.
        Dim avaTaxRec As ASObject = jsonSer.DeserializeObject(avaTaxData("TaxData"))
        For Each item In CType(avaTaxRec("lines"), IEnumerable)
          Dim codeArr As Array = item("itemCode").Split("|")
          Dim type2 As String = codeArr(0)
          Dim TK As Integer = codeArr(1)
          For Each rw As DataRow In dv.Table.Rows
            If type = "expense" Then
              If TK.ToString = rw("ItemKey").ToString And OverrideBlank(item("lineAmount"), 0.0, "", 2) = OverrideBlank(rw("BillableCost"), 0.0, "", 2) And OverrideBlank(item("quantity"), 0.0, "", 2) = OverrideBlank(rw("Quantity"), 0.0, "", 2) Then
                rw("TaxAmount") = OverrideBlank(item("tax"), 0.0, "", 2)
                rw("TaxAmount2") = 0.0
                rw("Taxable2") = ""
                rw("BillableCostWithTax") = rw("BillableCost") + OverrideBlank(item("tax"), 0.0, "", 2)
                If OverrideBlank(item("isItemTaxable"), False, "") Then
                  rw("Taxable") = "*"
                Else
                  rw("Taxable") = ""
                End If
              End If
            Else
              If TK.ToString = rw("ServiceKey").ToString And OverrideBlank(item("lineAmount"), 0.0, "", 2) = OverrideBlank(rw("Gross"), 0.0, "", 2) And OverrideBlank(item("quantity"), 0.0, "", 2) = OverrideBlank(rw("Hours"), 0.0, "", 2) Then

                rw("Taxable2") = ""
                If OverrideBlank(item("isItemTaxable"), False, "") Then
                  rw("Taxable1") = "*"
                Else
                  rw("Taxable1") = ""
                End If

              End If
            End If
          Next
        Next
      End If
    End If

    Return True

  End Function

End Class
End Namespace
