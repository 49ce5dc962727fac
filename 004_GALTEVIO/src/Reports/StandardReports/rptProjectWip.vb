' Declares a GrapeCity ActiveReports section report built on ActiveReportBase. It holds nine band
' sections, an OLE DB data source, the labels and text boxes placed in those bands, and ten
' four-slot Double arrays for amounts. The constructor builds the layout with InitializeComponent
' and then passes loadLanguage a map from control names to captions in several languages. Outside
' code works with the report through its public members: the data source, the two group headers
' and two group footers, the two header text boxes, the printed-date box and miIncludeAdvBill.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

    Partial Public Class rptProjectWip
        Inherits ActiveReportBase

        ''' <summary>
        ''' Each array is created with New Double(3), so it holds four elements at indices 0 through
        ''' 3, each starting at 0.0. An index of 4 or more throws IndexOutOfRangeException. These
        ''' are instance fields, so their values stay with this report object, and the constructor
        ''' never resets them.
        ''' </summary>
        Private mcDirectUnbilledExpensesCost() As Double = New Double(3) {}
        Private mcOtherUnbilledExpensesCost() As Double = New Double(3) {}
        Private mcUnbilledExpensesCost() As Double = New Double(3) {}
        Private mcUnbilledExpensesGross() As Double = New Double(3) {}
        ''' <summary>
        ''' Cost and gross are kept in separate arrays for expenses and for totals, so each
        ''' four-slot figure is stored on its own rather than worked out from another array.
        ''' </summary>
        Private mcUnbilledTotalCost() As Double = New Double(3) {}
        Private mcUnbilledTotalGross() As Double = New Double(3) {}
        Private mcTotalBillableAmount() As Double = New Double(3) {}
        ''' <summary>
        ''' mcEstimateL and mcEstimateE carry the same L and E endings as the text boxes
        ''' txtEstimateL and txtEstimateE, which appear once in each set of total controls.
        ''' </summary>
        Private mcEstimateL() As Double = New Double(3) {}
        Private mcEstimateE() As Double = New Double(3) {}
        ''' <summary>
        ''' mcWriteOff is the last of the ten arrays; all ten share the same four-element size, so
        ''' any index valid for one is valid for all.
        ''' </summary>
        Private mcWriteOff() As Double = New Double(3) {}
        ''' <summary>
        ''' It is Public and a Short, so a caller can assign it directly on the instance; until then
        ''' it holds 0.
        ''' </summary>
        Public miIncludeAdvBill As Short
        ''' <summary>
        ''' It starts as Nothing, and nothing in the constructor assigns it.
        ''' </summary>
        Private msInvoiceField As String

        ''' <summary>
        ''' WithEvents on each band lets handlers in this class attach to that band's events with a
        ''' Handles clause; while a band is still Nothing, it has no object and raises no events.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' The two group headers and the two group footers are Public, unlike the other bands, so
        ''' code outside the class can reach them, for instance to set the field a group breaks on.
        ''' </summary>
        Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        ''' <summary>
        ''' Public so a caller can supply the connection and query before the report runs; it stays
        ''' Nothing until something assigns it.
        ''' </summary>
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        ''' <summary>
        ''' Every control starts as Nothing, so reading a property of one before the layout exists
        ''' throws NullReferenceException. Label6, Label18 and Label19 are the only controls
        ''' declared here with no key at all in the language map.
        ''' </summary>
        Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' txtHeader1 and txtHeader2 have empty entries in the language map, so no translated
        ''' caption is given for them; because they are Public, a caller can set their text.
        ''' </summary>
        Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The txt boxes from here down come in four sets told apart by suffix: none, GF2, GF1 and
        ''' GT. Each set repeats the same figures: unbilled expenses, direct and total expense cost,
        ''' total cost and gross, invoices, total amount, estimate, difference, write-off, EstimateE
        ''' and EstimateL.
        ''' </summary>
        Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDirUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateE As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateL As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Hours appear only twice: txtActualHours in the unsuffixed set and txtGF2TotalHours here.
        ''' The GF1 and GT sets have no hours box.
        ''' </summary>
        Private txtGF2TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Field32, Field42, Field43, Field53 and Field54 have empty entries in the language map,
        ''' so they get no translated caption from it.
        ''' </summary>
        Private Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDirUnbilledExpensesCostGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCostGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCostGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGrossGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtInvoicesGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalAmountGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDifferenceGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtWriteOffGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateEGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateLGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field42 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDirUnbilledExpensesCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGrossGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtInvoicesGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalAmountGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDifferenceGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtWriteOffGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateEGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateLGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Unlike most txt boxes, txtPageNumber and txtPageCount carry real map entries: '#' in
        ''' every language for the number, and 'm' or 'M' for the count.
        ''' </summary>
        Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Like Label6, these two labels are missing from the language map.
        ''' </summary>
        Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        ''' <summary>
        ''' Public, with an empty map entry, so any printed date shown here has to be written by
        ''' code that can reach the field.
        ''' </summary>
        Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field53 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field54 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDirUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGrossGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtInvoicesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalAmountGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDifferenceGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtWriteOffGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Field55 carries the 'Grand Totals' caption, and its ES and DE entries repeat the English
        ''' text.
        ''' </summary>
        Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateEGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtEstimateLGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

        ''' <summary>
        ''' InitializeComponent runs first because every control field above starts as Nothing, and
        ''' the names loadLanguage receives refer to those controls.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            ' The argument is a single-quoted object keyed by control name. Each non-empty entry
            ' gives a numeric stringKey, a default 'text', and usually FR, ES and DE variants.
            ' Several controls share a stringKey: Field7, Field10 and Field13 all use 34651, and
            ' Field9 and Field15 both use 34653. In each of these groups only one entry lists the
            ' translations, while the others give just text and stringKey. The key S_36057 does
            ' not name any declared field, and its stringKey is 36057.
            loadLanguage("{'txtPageNumber':{'FR':'#','stringKey':34643,'text':'#','ES':'#','DE':'#'},'txtInvoicesGF1':{},'Field32':{},'txtEstimateLGF1':{},'txtEstimateGF2':{},'TextBox4':{'FR':'Estimation','stringKey':34644,'text':'Estimate','ES':'Estimación','DE':'Schätzung'},'Field55':{'FR':'Grands Totaux','stringKey':34645,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'Field54':{},'Field19':{'FR':'Différence','stringKey':34646,'text':'Difference','ES':'Diferencia','DE':'Unterschied'},'Field18':{'FR':'Total','stringKey':34647,'text':'Total','ES':'Total','DE':'gesamt'},'txtActualHours':{},'Field14':{'FR':'Total non facturé','stringKey':34648,'text':'Unbilled Total','ES':'Total sin facturar','DE':'Unrechnung Insgesamt'},'Field17':{'text':'Total','stringKey':34647},'Field16':{'FR':'Factures','stringKey':34649,'text':'Invoices','ES':'Facturas','DE':'Rechnungen'},'Field11':{'FR':'Dépenses non facturées','stringKey':34650,'text':'Unbilled Expenses','ES':'Gastos no facturados','DE':'Nicht abgerechnete Ausgaben'},'Field10':{'FR':'Brut','stringKey':34651,'text':'Gross','ES':'Bruto','DE':'Brutto'},'Field13':{'text':'Gross','stringKey':34651},'Field12':{'FR':' Coût de dir','stringKey':34652,'text':' Dir Cost','ES':' Dir Cost','DE':' Dir Cost'},'txtTotalCostGF2':{},'txtTotalCostGF1':{},'Field15':{'FR':'Coût','stringKey':34653,'text':'Cost','ES':'Costo','DE':'Kosten'},'txtWriteOffGF2':{},'txtTotalCost':{},'txtDirUnbilledExpensesCost':{},'Field7':{'text':'Gross','stringKey':34651},'TextBox2':{'FR':'Dépenses','stringKey':34654,'text':'Expense','ES':'Gasto','DE':'Kosten'},'txtDifference':{},'Field9':{'text':'Cost','stringKey':34653},'txtUnbilledExpensesGF1':{},'txtInvoicesGT':{},'txtInvoices':{},'txtProjectName':{},'txtTotalGrossGF2':{},'txtTotalGrossGT':{},'txtUnbilledExpensesCostGT':{},'txtTotalAmount':{},'Field53':{},'txtEstimateE':{},'txtEstimateGT':{},'Field42':{},'txtInvoicesGF2':{},'txtUnbilledExpensesGF2':{},'txtDifferenceGT':{},'txtDifferenceGF2':{},'txtEstimateGF1':{},'txtUnbilledExpensesCost':{},'txtEstimateEGT':{},'txtEstimateLGF2':{},'txtTotalGross':{},'txtTotalGrossGF1':{},'txtPageCount':{'FR':'M','stringKey':34655,'text':'m','ES':'M','DE':'M'},'txtGF2TotalHours':{},'txtEstimateEGF2':{},'txtEstimateEGF1':{},'txtTotalAmountGT':{},'txtUnbilledExpenses':{},'txtUnbilledExpensesCostGF1':{},'txtTotalCostGT':{},'txtEstimateL':{},'TextBox3':{'FR':'Travail','stringKey':34656,'text':'Labor','ES':'Trabajo','DE':'Arbeit'},'S_36057':{'text':'Project Work in Progress','DE':'Projektarbeit in Bearbeitung','stringKey':36057,'ES':'Trabajo del proyecto en curso','FR':'Le travail de projet en cours'},'Field20':{'FR':'Radiez-vous','stringKey':34657,'text':'Write Off','ES':'Write Off','DE':'Write Off'},'Field8':{'FR':'Travail non facturé','stringKey':34658,'text':'Unbilled Labor','ES':'Trabajo sin facturar','DE':'Unbilled Labor'},'txtDifferenceGF1':{},'txtWriteOffGF1':{},'txtDatePrinted':{},'txtTotalAmountGF2':{},'txtTotalAmountGF1':{},'TextBox1':{'FR':' Coût Oth','stringKey':34659,'text':' Oth Cost','ES':' Oth Cost','DE':' Oth Cost'},'txtHeader1':{},'txtEstimateLGT':{},'Field2':{'FR':'Projet','stringKey':34660,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtWriteOff':{},'txtDirUnbilledExpensesCostGF1':{},'txtDirUnbilledExpensesCostGF2':{},'txtHeader2':{},'txtWriteOffGT':{},'Field43':{},'txtLaborGross':{},'txtUnbilledExpensesGT':{},'txtDirUnbilledExpensesCostGT':{},'txtUnbilledExpensesCostGF2':{},'txtEstimate':{}}")
        End Sub
    End Class
End Namespace
