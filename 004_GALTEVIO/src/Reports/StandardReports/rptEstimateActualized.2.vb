' Declares the state of an ActiveReports section report: display options with their starting
' values, fixed-size expense arrays, a data-access object and the report's section fields. It then
' builds the report in its constructor by creating the layout and handing a translation map to
' loadLanguage. The two constructor calls run in a fixed order, layout first, so the controls
' named in the map already exist when it is applied. Every option field keeps the default given
' here until other code of the class assigns it.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Drawing.Printing
Imports GALTEVIO.Framework.Security.Permissions
Imports GALTEVIO.Framework.ReportSelection
Imports GALTEVIO.Framework
Imports GALTEVIO.BusinessLayer
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptEstimateActualized
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Private mlEstimateTemplateKey As Long = 0
    Private msInvoiceLabel As String = ""
    ''' <summary>
    ''' Display options are stored as Short or Integer codes rather than Boolean, so defaults are
    ''' not limited to 0 and 1. Sub-tasks start at 2 and the header border style at 3, and the
    ''' meaning of each code is fixed only by the code that reads it.
    ''' </summary>
    Private miEstDisplayMode As Short = 1
    Private miEstShowQuantity As Short = 0
    Private miEstShowRate As Short = 0
    Private miEstShowExpQuantity As Short = 0
    Private miEstShowExpRate As Short = 0
    Private miEstShowSubTasks As Short = 2
    Private miEstShowZeroAmounts As Short = 1
    Private miEstShowZeroTaxes As Short = 1
    Private miEstShowDetail As Short = 0
    Private miEstBreakoutExpenses As Short = 0
    Private miEstShowQuantityText As Short = 0
    Private miHeaderBorderStyle As Short = 3
    Private miRepeatHeader As Short = 0
    Private miShowApproverName As Short = 0
    Private miShowClientProjectNumber As Short = 1
    Private miKeepFooterTogether As Short = 0
    Private d As New GALTEVIO.Framework.DAL
    Private miTaxDisplayStatus As Integer = 0
    Private miShowAmountOnSummary As Integer = 1
    Private miEstType As Short = 1
    Private miNumExpenses As Integer = 0
    ''' <summary>
    ''' The four expense arrays share the upper bound 6. A VB array declared with bound 6 has seven
    ''' elements, indices 0 through 6, so an index of 7 or more raises an IndexOutOfRangeException.
    ''' </summary>
    Private msExpenseLabel(6) As String
    Private miExpenseOption(6) As Integer
    Private mdExpenseSalesTaxAmount(6) As Double
    Private mdExpenseSalesTax2Amount(6) As Double
    Private mlExpenseCount As Long = 0
    ''' <summary>
    ''' This is the only field here declared Public, so a caller can set it directly before the
    ''' report runs. All the other options can be changed only from inside the class.
    ''' </summary>
    Public msForeignCurrencyID As String = ""
    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive this section's events once a section
    ''' object is assigned. Each section field starts as Nothing, so no handler fires until that
    ''' assignment happens.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents EstimateHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents EstimateFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    ''' <summary>
    ''' InitializeComponent must come first because it creates the sections and controls. The
    ''' language map passed next refers to those controls by name.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The map is keyed by control name, plus S_ entries keyed by string number. Each entry may
        ' carry a default text, a stringKey, and FR, ES and DE translations. Many entries, such as
        ' txtCustom1, are empty braces and supply no text. S_34093 repeats the stringKey and text
        ' of lblProjectDesc without translations.
        loadLanguage("{'txtSalesDescription':{'FR':'Taxe de vente','stringKey':34091,'text':'Sales Tax','ES':'Impuesto sobre las ventas','DE':'Umsatzsteuer'},'txtApprover2':{},'txtGrandTotal6':{},'txtEstimateTotal':{},'txtContGrandTotal1':{},'txtContingency':{},'txtCustom4':{},'txtContingency1':{},'txtContingency3':{},'txtContingency2':{},'txtContingency5':{},'txtContingency4':{},'txtContingency6':{},'lblCustom4':{},'txtApproverDate':{},'txtContingencyO':{},'txtContGrandTotal3':{},'txtSalesTaxSubtotalO':{},'txtOneLineAmount':{},'lblPage2':{},'txtApproverSign':{},'txtSalesTax2AmountO':{},'lblCustom10':{},'lblCustom8':{},'lblCustom6':{},'txtSalesTaxSubtotal':{},'txtSalesTaxSubtotal4':{},'lblCustom2':{},'txtClientProjectNumber':{},'txtSalesTax2Amount2':{},'lblPage4':{},'txtExpensesTotalO':{},'txtProjectDescription':{},'txtSalesTax2Amount':{},'txtContGrandTotal5':{},'txtLaborTotalO':{},'lblProjectDesc':{'FR':'Description du projet:','stringKey':34093,'text':'Project Description:','ES':'Descripción del proyecto:','DE':'Projektbeschreibung:'},'txtEstimateTotalO':{},'txtCustom9':{},'txtSalesTaxSubtotal6':{},'txtSalesTaxAmount4':{},'txtSalesTaxAmount6':{},'txtEstimateDate':{},'txtGrandTotal1':{},'txtApprover':{},'txtApprover2Sign':{},'txtCustom10':{},'txtEstimateTotal5':{},'txtApprover2Date':{},'txtSalesTaxAmount':{},'txtCustom7':{},'txtGrandTotal':{},'txtGrandTotal3':{},'lblCustom7':{},'txtCustom3':{},'txtSales2Description':{'FR':'SalesTaxDescription (en)','stringKey':34094,'text':'SalesTaxDescription','ES':'SalesTaxDescription','DE':'SalesTaxDescription'},'txtFooterText':{},'S_35874':{'text':'Labor and Expenses Total','DE':'Arbeit und Ausgaben insgesamt','stringKey':35874,'ES':'Total de Trabajo y Gastos','FR':'Total des travailleurs et des dépenses'},'S_35875':{'text':'Total','DE':'gesamt','stringKey':35875,'ES':'Total','FR':'Total'},'txtEstimateTotal2':{},'txtEstimateTotal3':{},'S_35876':{'text':'Total with ','DE':'Insgesamt mit ','stringKey':35876,'ES':'Total con ','FR':'Total avec '},'txtEstimateTotal1':{},'txtRevision':{},'lblInvoiceHeading':{'FR':'Estimation','stringKey':34095,'text':'Estimate','ES':'Estimación','DE':'Schätzung'},'txtEstimateTotal4':{},'txtContGrandTotal6':{},'txtGrandTotal5':{},'txtContGrandTotal2':{},'txtHeaderDescription':{},'txtContGrandTotalO':{},'lblCustom5':{},'txtProductName':{},'lblCustom1':{},'txtSalesTaxAmountO':{},'txtProjectShortName':{},'txtCustom5':{},'txtDivisionName':{},'lblContingency':{'FR':'Contingence','stringKey':34092,'text':'Contingency','ES':'Contingencia','DE':'Kontingenz'},'txtDeliveryDate':{},'lblCustom9':{},'txtGrandTotal2':{},'txtSalesTaxSubtotal3':{},'txtCustom8':{},'lblCustom3':{},'txtOneLineDescription':{},'txtCustom1':{},'txtContGrandTotal':{},'txtEstimateName':{},'txtExpensesTotal':{},'txtProjectNumber':{},'txtAddress':{},'txtGrandTotalO':{},'txtSalesTaxAmount5':{},'txtSalesTaxAmount2':{},'txtSalesTaxAmount1':{},'txtSalesTax2Amount3':{},'txtSalesTaxSubtotal2':{},'txtSalesTax2Amount1':{},'txtSalesTax2Amount6':{},'txtSalesTax2Amount4':{},'txtSalesTax2Amount5':{},'txtEstimateTotal6':{},'txtSalesTaxSubtotal1':{},'txtGrandTotal4':{},'txtLaborTotal':{},'txtCustom6':{},'txtContGrandTotal4':{},'txtSalesTaxAmount3':{},'txtCustom2':{},'txtSalesTaxSubtotal5':{},'S_34093':{'stringKey':34093,'text':'Project Description:'},'txtBillingAddress':{}}")
    End Sub
End Class
End Namespace
