' Declares the control fields of a section report that derives from ActiveReportBase: numbered
' text boxes, project group header and footer sections, a subreport, a line, and three seven-field
' sets of total and label text boxes. Every field is declared WithEvents. Any method in the class
' that names one of these fields in a Handles clause is attached to that control's events when the
' field is assigned, and detached when the field is reassigned. Each field is Nothing until it is
' assigned, so code that reads a field must run after the assignment.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Windows.Forms

Namespace Reports.StandardReports
    Partial Public Class rptBillingWorksheet
        Inherits Global.GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' The numbered text boxes mix Private and Protected access. Protected ones can be read by
        ''' classes deriving from this report, and Private ones only inside it. Narrowing a
        ''' Protected field breaks any subclass that uses it.
        ''' </summary>
        Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' These two group sections are Public, so any code that holds the report object can reach
        ''' them directly. Narrowing their access breaks those callers at compile time.
        ''' </summary>
        Public WithEvents ProjectHeaderSummary As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Public WithEvents ProjectFooterSummary As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' TextBox6, TextBox7 and TextBox9 are Protected while their neighbours are Private. Access
        ''' follows no numeric pattern, so check each field before assuming it is visible from a
        ''' subclass.
        ''' </summary>
        Protected WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox35 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox37 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected WithEvents TextBox39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' This block has five value text boxes and two labels. The sets at txtGrandTotal and at
        ''' the suffix 2 repeat the same seven roles under matching names. Renaming any field here
        ''' breaks every Handles clause and reference that uses the current identifier.
        ''' </summary>
        Private WithEvents txtTotalQuanitity As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalBillableCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalAmountBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalUnbilledAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalUnbilledLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' A SubReport control renders a separate report object, assigned to its Report property,
        ''' inside this report's layout. Handlers on this field run as part of the parent report's
        ''' section events.
        ''' </summary>
        Private WithEvents srCosts As GrapeCity.ActiveReports.SectionReportModel.SubReport
        Private WithEvents TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' txtCurrency is Protected, so a derived report can set it, while txtCurrencySummary stays
        ''' Private to this class.
        ''' </summary>
        Protected WithEvents txtCurrency As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCurrencySummary As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Grand-total counterparts of the seven txtTotal fields, with quantity, cost, billable
        ''' cost, amount billed, unbilled amount and two labels.
        ''' </summary>
        Private WithEvents txtGrandTotalQuantity As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotalBillableCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotalAmountBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotalUnbilledAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotalUnbilledLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotalLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Line3 is the only Line control declared here. It is WithEvents like the rest, although a
        ''' Line is usually only drawn.
        ''' </summary>
        Private WithEvents Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
        ''' <summary>
        ''' A second seven-field set that mirrors the txtTotal block one for one. Code that fills
        ''' one set must fill its twin under the suffix 2 names, or the two copies show different
        ''' figures.
        ''' </summary>
        Private WithEvents txtTotalQuanitity2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalCost2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalBillableCost2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalAmountBilled2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalUnbilledAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalLabel2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTotalUnbilledLabel2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    End Class

End Namespace
