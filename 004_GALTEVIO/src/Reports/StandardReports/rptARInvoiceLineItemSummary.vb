' Defines an ActiveReports section report that lists invoice line items, with translated labels
' and title. The constructor builds the controls and then passes a table of per-control
' translations keyed by control name. ReportStart runs once before any rows and sets the page
' layout with a localized title. Each Detail.Format copies the trimmed invoice and project numbers
' from the current record into their text boxes.
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports
Namespace Reports.StandardReports
Public Class rptARInvoiceLineItemSummary

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Entries with a stringKey carry English text plus FR, ES and DE versions, while empty
        ' entries leave that control's text untouched; this must follow InitializeComponent so the
        ' named controls exist.
        loadLanguage("{'Field53':{},'txtTotalCostGF2':{},'txtTotalCostGF1':{},'Field42':{},'Field2':{'FR':'Date','stringKey':33687,'text':'Date','ES':'Fecha','DE':'Datum'},'txtUnbilledExpensesGT':{},'txtGF2TotalHours':{},'txtProjectNumber':{},'txtUnbilledExpensesCostGF2':{},'Field9':{'FR':'Ligne totale','stringKey':33688,'text':'Line Total','ES':'Total de la línea','DE':'Linie Insgesamt'},'Field15':{'FR':'Dépenses MU','stringKey':33689,'text':'Expense MU','ES':'Gasto MU','DE':'Aufwand MU'},'txtUnbilledExpensesCostGF1':{},'txtUnbilledExpensesGF1':{},'txtDetail':{},'txtUnbilledExpenses':{},'txtTotalCostGT':{},'txtUnbilledExpensesCostGT':{},'txtInvoiceNumber':{},'S_35828':{'text':'Invoice Line Item Summary','DE':'Zusammenfassung der Rechnungsposition','stringKey':35828,'ES':'Resumen de partidas individuales de factura','FR':'Résumé de l’article de ligne de facture'},'Field56':{'FR':'Facture #','stringKey':33690,'text':'Invoice #','ES':'Factura #','DE':'Rechnung #'},'txtHeader1':{},'txtLineSubject':{},'txtUnbilledExpensesCost':{},'txtUnbilledExpensesGF2':{},'Field10':{'FR':'Dépenses et Net','stringKey':33691,'text':'Expense @ Net','ES':'Gastos : Neto','DE':'Aufwand s Netto'},'Field12':{'FR':'Travail - Gross','stringKey':33692,'text':'Labor @ Gross','ES':'Trabajo- Bruto','DE':'Arbeit - Brutto'},'txtHeader2':{},'txtActualHours':{},'txtTotalCost':{},'Field55':{'FR':'Grands Totaux','stringKey':33693,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'Field61':{'FR':'Objet','stringKey':33694,'text':'Subject','ES':'Asunto','DE':'Betreff'},'Field60':{'FR':'Projet #','stringKey':33695,'text':'Project #','ES':'Proyecto #','DE':'Projekt #'}}")
    End Sub

    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Value must be non-null because ToString is called on it directly; Trim turns a padded
        ' value such as " 1001 " into "1001".
        txtInvoiceNumber.Text = Fields("InvoiceNumber").Value.ToString.Trim
        txtProjectNumber.Text = Fields("ProjectNumber").Value.ToString.Trim
    End Sub

    Private Sub rptARInvoiceLineItemSummary_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        With Me
            ' The localize key 35828 and its English text match the S_35828 entry loaded in the
            ' constructor.
            .setLayout(Me, localize("|35828|Invoice Line Item Summary|"), 1, "", 1, Nothing, "")
        End With
    End Sub

End Class
End Namespace
