' Declares the line, shape, label and text-box controls of a report section as WithEvents fields,
' and handles ReportStart to prepare the report before any section is formatted. The handler first
' calls setLogo on Image1 and SetLabels, then reads GroupByMarket. When that flag is True, it
' binds MarketHeader to MediaMarketKey and makes the header visible. Image1, SetLabels,
' GroupByMarket and MarketHeader are class members that this file uses but does not declare.
' Because grouping is fixed in ReportStart, GroupByMarket has to be set before the report runs for
' it to have any effect.
Imports GALTEVIO.Framework


Namespace Reports.StandardReports
    Partial Public Class rptMediaPrintBuyBlock
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' The controls are declared WithEvents so that methods in this partial class can attach to
        ''' their events with Handles clauses.
        ''' </summary>
        Private WithEvents Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line4 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line16 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line17 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents txtMarket As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Line6 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineBorder1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineBorder2 As GrapeCity.ActiveReports.SectionReportModel.Line
        ''' <summary>
        ''' Despite the lbl prefix, lblClientInvoices and lblVendorInvoices are TextBox controls.
        ''' Label1 through Label4 and lblTaxes, by contrast, are Label controls, so code that casts
        ''' or searches by control type must treat the two groups differently.
        ''' </summary>
        Private WithEvents lblClientInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblVendorInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Shape3 is the only Shape declared among these fields; every other control here is a
        ''' Line, TextBox or Label.
        ''' </summary>
        Private WithEvents Shape3 As GrapeCity.ActiveReports.SectionReportModel.Shape
        ''' <summary>
        ''' The Ins text boxes come as six numbered fields followed by one unsuffixed
        ''' txtInsGrandTotal. Every numbered set in this file runs from 1 to 6, so the sets line up
        ''' column for column.
        ''' </summary>
        Private WithEvents txtInsMonthGrandTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthGrandTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthGrandTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthGrandTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthGrandTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthGrandTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsGrandTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' The cost set reverses the Ins order: the unsuffixed txtCostGrandTotal is declared before
        ''' its six numbered fields, so declaration order is not a reliable guide to which box holds
        ''' the overall figure.
        ''' </summary>
        Private WithEvents txtCostGrandTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthGrandTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthGrandTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthGrandTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthGrandTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthGrandTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthGrandTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Line8 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
        ''' <summary>
        ''' The six lineGrandTotalSep lines match the six numbered columns of the total text boxes,
        ''' one separator per column index.
        ''' </summary>
        Private WithEvents lineGrandTotalSep1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineGrandTotalSep2 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineGrandTotalSep3 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineGrandTotalSep4 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineGrandTotalSep5 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineGrandTotalSep6 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line20 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line21 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line22 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line23 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line24 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lblTaxes As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtSalesTaxTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' txtTaxPubTotal1 to 6 follow txtSalesTaxTotal and lblTaxes, and use the same 1-to-6
        ''' numbering as the other sets.
        ''' </summary>
        Private WithEvents txtTaxPubTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxPubTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxPubTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxPubTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxPubTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxPubTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' From here on, each block is one generically named Label (Label2, Label3, Label4), then
        ''' six numbered text boxes, then one generically named TextBox (TextBox13, TextBox20,
        ''' TextBox27).
        ''' </summary>
        Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtTaxGrandTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxGrandTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxGrandTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxGrandTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxGrandTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTaxGrandTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
        ''' <summary>
        ''' Because the numbered sets run in parallel, changing the number of columns means adding
        ''' or removing a field in every set, including the separator lines.
        ''' </summary>
        Private WithEvents txtPubSubTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPubSubTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPubSubTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPubSubTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPubSubTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPubSubTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtGrandTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox

        ''' <summary>
        ''' Handles Me.ReportStart attaches this method to the report's own event, so no AddHandler
        ''' call is needed. The sender and e arguments are not read.
        ''' </summary>
        Private Sub rptMediaPrintBuyBlock_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart


            ' The logo and labels are applied in ReportStart, which runs once before any section
            ' is formatted. This means they are in place before the first page renders.
            setLogo(Image1, "")
            ' Both calls sit ahead of the grouping block, so the logo and labels are applied
            ' whether GroupByMarket is True or False.
            Me.SetLabels()

            ' When GroupByMarket is False, neither property is touched, so MarketHeader keeps
            ' whatever binding and visibility it was given in the designer.
            If GroupByMarket Then
                ' The group's DataField must be set here, before the report reads its first
                ' record. Setting it in a later event would not regroup records that have already
                ' been read. A new group starts each time MediaMarketKey differs from the previous
                ' record's value. If the data is not ordered by this key, the same market can
                ' appear under several headers.
                Me.MarketHeader.DataField = "MediaMarketKey"
                ' Binding the header alone does not make it show, so visibility is turned on as
                ' well.
                Me.MarketHeader.Visible = True
            End If

        End Sub

    End Class
End Namespace
