' Declares the state of an estimate report built on a shared ActiveReports base class. The state
' is display-option flags with fixed starting values, parallel expense arrays, two public settings
' and the report's sections. Construction runs the designer setup, then passes loadLanguage one
' table of captions. Fields declared with Dim are private to the class, so only the two Public
' fields can be assigned from outside.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptEstimate
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Starts at zero, so until it is assigned the report holds no template key, and the invoice
    ''' label starts as an empty string.
    ''' </summary>
    Dim mlEstimateTemplateKey As Long = 0
    Dim msInvoiceLabel As String = ""

    ''' <summary>
    ''' The display flags are Short values with fixed starting points: display mode, zero amounts
    ''' and zero taxes start at 1, sub-tasks at 2, header border style at 3, and every other flag in
    ''' this block at 0.
    ''' </summary>
    Dim miEstDisplayMode As Short = 1
    Dim miEstShowQuantity As Short = 0
    Dim miEstShowRate As Short = 0
    Dim miEstShowExpQuantity As Short = 0
    Dim miEstShowExpRate As Short = 0
    Dim miEstShowSubTasks As Short = 2
    Dim miEstShowZeroAmounts As Short = 1
    Dim miEstShowZeroTaxes As Short = 1
    Dim miEstShowDetail As Short = 0
    Dim miEstBreakoutExpenses As Short = 0
    Dim miEstShowQuantityText As Short = 0
    Dim miHeaderBorderStyle As Short = 3
    Dim miRepeatHeader As Short = 0
    Dim miShowApproverName As Short = 0
    Dim miKeepFooterTogether As Short = 0
    Dim d As New GALTEVIO.Framework.DAL()
    ''' <summary>
    ''' These two are Integer rather than Short like the flags above; tax display status starts at 0
    ''' and amount on summary at 1.
    ''' </summary>
    Dim miTaxDisplayStatus As Integer = 0
    Dim miShowAmountOnSummary As Integer = 1

	''' <summary>
	''' Estimate type starts at 1 and the expense count at 0.
	''' </summary>
	Dim miEstType As Short = 1
	Dim miNumExpenses As Integer = 0
    ''' <summary>
    ''' In Visual Basic a bound of 6 gives seven slots, indexes 0 through 6, so each of these four
    ''' parallel arrays holds seven entries; a loop from 1 to 6 would leave slot 0 untouched, while
    ''' 0 to 6 covers every slot.
    ''' </summary>
    Dim msExpenseLabel(6) As String
    Dim miExpenseOption(6) As Integer
    ''' <summary>
    ''' Both tax arrays start with every slot at 0.0, the Double default, whereas the label array
    ''' above starts with every slot Nothing rather than an empty string.
    ''' </summary>
    Dim mdExpenseSalesTaxAmount(6) As Double
    Dim mdExpenseSalesTax2Amount(6) As Double
    ''' <summary>
    ''' A Long counter kept apart from the Integer miNumExpenses above; both start at zero.
    ''' </summary>
    Dim mlExpenseCount As Long = 0

    ''' <summary>
    ''' Unlike the Dim fields above, these are Public, so code outside the report can set them after
    ''' construction; the currency ID starts empty and the customization flag starts False.
    ''' </summary>
    Public msForeignCurrencyID As String = ""
    Public mbCustomizationSelnorex As Boolean = False

    ''' <summary>
    ''' WithEvents wires any handler in this class with a matching Handles clause to whatever
    ''' section object is assigned here; while a field is Nothing no handler runs for it, and
    ''' reassigning the field moves the handlers to the new object.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents EstimateHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents EstimateFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    ''' <summary>
    ''' Designer setup runs first so the sections and controls exist before the caption table is
    ''' loaded.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The table is one JSON-style string keyed by control name or by an S_ id matching its
        ' stringKey; filled entries give default text plus DE, ES and FR versions, while empty
        ' braces carry no text at all.
        loadLanguage("{'S_35869':{'text':'Labor and Expenses Total','DE':'Arbeit und Ausgaben insgesamt','stringKey':35869,'ES':'Total de Trabajo y Gastos','FR':'Total des travailleurs et des dépenses'},'txtSalesDescription':{'FR':'Taxe de vente','stringKey':34086,'text':'Sales Tax','ES':'Impuesto sobre las ventas','DE':'Umsatzsteuer'},'txtApprover2':{},'txtGrandTotal6':{},'txtEstimateTotal':{},'txtContGrandTotal1':{},'txtContingency':{},'txtCustom4':{},'txtContingency1':{},'txtContingency3':{},'txtContingency2':{},'txtContingency5':{},'txtContingency4':{},'txtContingency6':{},'lblCustom4':{},'S_35866':{'text':'Campaign Description:','DE':'Beschreibung der Kampagne:','stringKey':35866,'ES':'Descripción de la campaña:','FR':'Description de la campagne :'},'txtApproverDate':{},'txtContingencyO':{},'txtContGrandTotal3':{},'txtSalesTaxSubtotalO':{},'txtOneLineAmount':{},'lblPage2':{},'txtApproverSign':{'stringKey':35873,'DE':'\'\r\n                    Ende Wenn\r\n\r\nMe.txtApproverDate.Value = lokalisieren(','ES':'\'\r\n                    End If\r\n\r\nMe.txtApproverDate.Value á localize(','text':'\'\r\n                    End If\r\n\r\n                    Me.txtApproverDate.Value = localize(','FR':'\'\r\n                    Fin si\r\n\r\nMe.txtApproverDate.Value = localiser('},'txtSalesTax2AmountO':{},'lblCustom10':{},'lblCustom8':{},'lblCustom6':{},'txtSalesTaxSubtotal':{},'txtSalesTaxSubtotal4':{},'lblCustom2':{},'txtClientProjectNumber':{},'txtSalesTax2Amount2':{},'lblPage4':{},'txtExpensesTotalO':{},'txtProjectDescription':{},'txtSalesTax2Amount':{},'txtContGrandTotal5':{},'txtLaborTotalO':{},'S_35867':{'text':'Campaign Name:','DE':'Kampagnenname:','stringKey':35867,'ES':'Nombre de la campaña:','FR':'Nom de la campagne :'},'lblProjectDesc':{'FR':'Description du projet:','stringKey':34088,'text':'Project Description:','ES':'Descripción del proyecto:','DE':'Projektbeschreibung:'},'txtEstimateTotalO':{},'txtCustom9':{},'txtSalesTaxSubtotal6':{},'txtSalesTaxAmount4':{},'txtSalesTaxAmount6':{},'txtEstimateDate':{},'txtGrandTotal1':{},'txtApprover':{},'txtApprover2Sign':{},'txtCustom10':{},'txtEstimateTotal5':{},'txtApprover2Date':{},'txtSalesTaxAmount':{},'txtCustom7':{},'txtGrandTotal':{},'txtGrandTotal3':{},'lblCustom7':{},'txtCustom3':{},'S_34088':{'stringKey':34088,'text':'Project Description:'},'S_35872':{'text':'Total with ','DE':'Insgesamt mit ','stringKey':35872,'ES':'Total con ','FR':'Total avec '},'S_35870':{'text':'Total','DE':'gesamt','stringKey':35870,'ES':'Total','FR':'Total'},'S_35868':{'text':'Campaign Number:','DE':'Kampagnennummer:','stringKey':35868,'ES':'Número de campaña:','FR':'Numéro de campagne :'},'txtSales2Description':{'FR':'SalesTaxDescription (en)','stringKey':34089,'text':'SalesTaxDescription','ES':'SalesTaxDescription','DE':'SalesTaxDescription'},'txtFooterText':{},'txtEstimateTotal2':{},'txtEstimateTotal3':{},'txtEstimateTotal1':{},'txtRevision':{},'lblInvoiceHeading':{'FR':'Estimation','stringKey':34090,'text':'Estimate','ES':'Estimación','DE':'Schätzung'},'txtEstimateTotal4':{},'txtContGrandTotal6':{},'txtGrandTotal5':{},'txtContGrandTotal2':{},'txtHeaderDescription':{},'txtContGrandTotalO':{},'lblCustom5':{},'txtProductName':{},'lblCustom1':{},'txtSalesTaxAmountO':{},'txtProjectShortName':{},'txtCustom5':{},'txtDivisionName':{},'lblContingency':{'FR':'Contingence','stringKey':34087,'text':'Contingency','ES':'Contingencia','DE':'Kontingenz'},'txtDeliveryDate':{},'lblCustom9':{},'txtGrandTotal2':{},'txtSalesTaxSubtotal3':{},'txtCustom8':{},'lblCustom3':{},'txtOneLineDescription':{},'txtCustom1':{},'txtContGrandTotal':{},'txtEstimateName':{},'txtExpensesTotal':{},'txtProjectNumber':{},'txtAddress':{},'txtGrandTotalO':{},'txtSalesTaxAmount5':{},'txtSalesTaxAmount2':{},'txtSalesTaxAmount1':{},'txtSalesTax2Amount3':{},'txtSalesTaxSubtotal2':{},'txtSalesTax2Amount1':{},'txtSalesTax2Amount6':{},'txtSalesTax2Amount4':{},'txtSalesTax2Amount5':{},'txtEstimateTotal6':{},'txtSalesTaxSubtotal1':{},'txtGrandTotal4':{},'txtLaborTotal':{},'txtCustom6':{},'txtContGrandTotal4':{},'txtSalesTaxAmount3':{},'txtCustom2':{},'txtSalesTaxSubtotal5':{},'S_35871':{'text':'Approved on ','DE':'Genehmigt auf ','stringKey':35871,'ES':'Aprobado en ','FR':'Approuvé le '},'txtBillingAddress':{}}")
    End Sub
End Class
End Namespace
