' Fills a print media buy calendar report from its bound fields and report settings. At report
' start it loads the logo, writes the worksheet, project and report date ranges, picks the cost
' captions from the cost base, and shows only the month columns listed in ReportColumns. It also
' turns on market grouping when GroupByMarket is true. Month controls are found by name inside a
' given section, so the control names must stay in step with the keys in ReportColumns. The
' publication header saves each row into prevFields so the publication footer can read the tax
' label, and both footers add cost and tax totals into their displayed totals.
Imports System.Data.SqlClient
Imports GrapeCity.ActiveReports.Aggregates
Imports GALTEVIO.Reports
Imports jalredor

Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyCalendar
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' The month labels and text boxes below are found by their control name, a base name followed
    ''' by the column key, so renaming one hides its column.
    ''' </summary>
    Private WithEvents lblMonth6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMonth13 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblCirculation As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents txtCirculation As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblTotalCost As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblFrequency As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtFrequency As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblCost As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblIns As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents PublicationFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Line4 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents lblPublicationTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTaxes As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMediaAndTaxes As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtCostSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationIns As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPublicationMonth13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTaxSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMarket As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonthPubDates13 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' Runs once before data is printed; prevFields must exist before PublicationHeader_Format
    ''' first calls SaveRow.
    ''' </summary>
    Private Sub rptMediaPrintBuyCalendar_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        'load report logo
        setLogo(Image1, "")
        'populate labels
        SetLabels()
        'set the PreviousRowData
        prevFields = New Framework.PrevReportFields()

        ' Without this the market header keeps its designed settings; when set, a new market group
        ' starts whenever MediaMarketKey changes.
        If GroupByMarket = True Then
            MarketHeader.DataField = "MediaMarketKey"
            MarketHeader.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Reads Fields at report start, so the date captions come from whatever row the fields hold at
    ''' that moment.
    ''' </summary>
    Private Sub SetLabels()
        Dim strWorksheetDates As String = ""
        Dim strProjectDates As String = ""
        Dim strReportDates As String = ""

        strWorksheetDates = m.FormatDate(m.OverrideBlank(Fields.Item("WorksheetStartDate").Value), culture, m.DateType.DateTimeShort)
        ' The end date is appended only when it is non-blank, so a worksheet with only a start
        ' date shows a single date with no " to ".
        If m.OverrideBlank(Fields.Item("WorksheetEndDate").Value).Length > 0 Then
            strWorksheetDates += " to " & m.FormatDate(m.OverrideBlank(Fields.Item("WorksheetEndDate").Value), culture, m.DateType.DateTimeShort)
        End If
        txtWorksheetDates.Value = strWorksheetDates

        strProjectDates = m.FormatDate(m.OverrideBlank(Fields.Item("ProjectStartDate").Value), culture, m.DateType.DateTimeShort)
        If m.OverrideBlank(Fields.Item("ProjectEndDate").Value).Length > 0 Then
            strProjectDates += " to " & m.FormatDate(m.OverrideBlank(Fields.Item("ProjectEndDate").Value), culture, m.DateType.DateTimeShort)
        End If
        txtProjectDates.Value = strProjectDates

        ' Unlike the worksheet and project dates, the report range always shows both ends, even if
        ' one of them is empty.
        strReportDates = m.FormatDate(ReportStartDate, culture, m.DateType.DateTimeShort) & " to " & m.FormatDate(ReportEndDate, culture, m.DateType.DateTimeShort)
        txtReportDates.Value = strReportDates

        txtRptType.Text = ReportType

        ' Any cost base other than gross or net falls to the client captions.
        Select Case CostBase
            Case WJMediaPrintCostBases.gross
                lblTotalCost.Text = localize("|36003|Gross Cost:|")
                lblCost.Text = localize("|36004|Gross|")
            Case WJMediaPrintCostBases.net
                lblTotalCost.Text = localize("|36005|Net Cost:|")
                lblCost.Text = localize("|36006|Net|")
            Case Else ' WJMediaPrintCostBases.client
                lblTotalCost.Text = localize("|36007|Total Client Cost|")
                lblCost.Text = localize("|36008|Client Cost|")
        End Select
        Dim monthindex As Short
        ' Each entry is a DictionaryEntry whose Key is the column number and whose Value text
        ' starts with a month number followed by a dash. For example, Key 3 with a Value starting
        ' "7-" shows lblMonth3 as Jul and makes txtPublicationMonth3 and txtMonthTotal3 visible.
        For Each publications In ReportColumns
            Dim newPair As DictionaryEntry = CType(publications, DictionaryEntry)
            'same as above the section that this is set to will not be in scope so you will have to find the section and then the textbox with it 
            Dim lbl As GrapeCity.ActiveReports.SectionReportModel.Label = GetMonthControl(CShort(newPair.Key), "lblMonth", PublicationHeader)
            lbl.Visible = True
            ' IIf evaluates both arguments, so the Substring calls run even on the non-numeric
            ' path. A Value with no dash gives IndexOf of -1 and Substring throws. A non-numeric
            ' prefix gives 0, which GetMonthAbv turns into an empty caption.
            monthindex = IIf(IsNumeric(newPair.Value.ToString.Substring(0, newPair.Value.ToString.IndexOf("-"))), newPair.Value.ToString.Substring(0, newPair.Value.ToString.IndexOf("-")), 0)
            lbl.Text = GetMonthAbv(monthindex)
            ' The month text boxes live in the publication footer and the month totals in the
            ' report footer, so each is searched for in its own section.
            Dim txtbox As GrapeCity.ActiveReports.SectionReportModel.TextBox = GetMonthControl(CShort(newPair.Key), "txtPublicationMonth", PublicationFooter)
            txtbox.Visible = True
            Dim txtTotalbox As GrapeCity.ActiveReports.SectionReportModel.TextBox = GetMonthControl(CShort(newPair.Key), "txtMonthTotal", ReportFooter)
            txtTotalbox.Visible = True
        Next
    End Sub
    ''' <summary>
    ''' Maps 1 to 12 to localized three-letter month captions. Any other value, including the 0 that
    ''' SetLabels uses for an unreadable month, returns an empty string.
    ''' </summary>
    Private Function GetMonthAbv(MonthIndex As Short) As String
        Dim result As String = ""
        Select Case MonthIndex
            Case 1
                result = localize("|36009|Jan|")
            Case 2
                result = localize("|36010|Feb|")
            Case 3
                result = localize("|36011|Mar|")
            Case 4
                result = localize("|36012|Apr|")
            Case 5
                result = localize("|36013|May|")
            Case 6
                result = localize("|36014|Jun|")
            Case 7
                result = localize("|36015|Jul|")
            Case 8
                result = localize("|36016|Aug|")
            Case 9
                result = localize("|36017|Sep|")
            Case 10
                result = localize("|36018|Oct|")
            Case 11
                result = localize("|36019|Nov|")
            Case 12
                result = localize("|36020|Dec|")
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Does a linear search of the given section's controls for an exact name match on BaseName
    ''' plus the key's text, such as "txtMonthTotal" and 12 giving "txtMonthTotal12". The first
    ''' match wins. When nothing matches, the caller gets a new, unnamed ARControl instead of
    ''' Nothing.
    ''' </summary>
    Private Function GetMonthControl(MonthKey As Short, BaseName As String, Section As GrapeCity.ActiveReports.SectionReportModel.Section) As GrapeCity.ActiveReports.SectionReportModel.ARControl
        Dim control As New GrapeCity.ActiveReports.SectionReportModel.ARControl
        'the section property is not set when assigning these controls in this report
        For Each ctrl As GrapeCity.ActiveReports.SectionReportModel.ARControl In Section.Controls
            If ctrl.Name = BaseName + MonthKey.ToString Then
                control = ctrl
                Exit For
            End If
        Next
        Return control
    End Function

    ''' <summary>
    ''' Saves the row that starts each publication group, so the footer can still read that group's
    ''' values after the data has moved on.
    ''' </summary>
    Private Sub PublicationHeader_Format(sender As Object, e As EventArgs) Handles PublicationHeader.Format
        prevFields.SaveRow(Fields)
    End Sub

    ''' <summary>
    ''' BeforePrint runs after the footer's summary fields are computed, so the cost and tax
    ''' subtotals already hold their group values here.
    ''' </summary>
    Private Sub PublicationFooter_BeforePrint(sender As Object, e As EventArgs) Handles PublicationFooter.BeforePrint

        ' Blank subtotals count as 0, so for example a cost subtotal of 100 and a blank tax
        ' subtotal print 100.
        txtSubtotal.Value = m.OverrideBlank(txtCostSubtotal.Value, 0R, "", 2) + m.OverrideBlank(txtTaxSubtotal.Value, 0R, "", 2)
        ' The tax caption is built from the saved header row, giving "Taxes", then the row's
        ' SalesTaxLabel (if any), then a colon.
        lblTaxes.Text = localize("|36021|Taxes|") & m.OverrideBlank(prevFields("SalesTaxLabel")) & ":"

    End Sub
    ''' <summary>
    ''' Runs once at the end of the report, after the grand total summary fields are filled.
    ''' </summary>
    Private Sub ReportFooter_BeforePrint(sender As Object, e As EventArgs) Handles ReportFooter.BeforePrint

        ' Adds the cost and tax grand totals in the same way as the publication subtotal, with
        ' blanks counting as 0.
        txtGrandTotal.Value = m.OverrideBlank(txtCostGrandTotal.Value, 0R, "", 2) + m.OverrideBlank(txtTaxesGrandTotal.Value, 0R, "", 2)

    End Sub

End Class
End Namespace
