' Declares the state of an ActiveReports section report for an estimate. It covers layout
' positions and sizes for the logo, company address, client address and heading label; font names
' and sizes; footer and contingency text; two sets of sales tax settings; money totals; display
' flags; and the designer's report controls. Public fields let calling code set the estimate and
' record keys, detail type, display flags, user-defined labels and gross figures, while Private
' fields can be set only from inside the class. No methods are declared here, so no validation or
' ordering is enforced, and every field keeps its default until something assigns it.
Imports GALTEVIO.Framework
Imports System.Math
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Interfaces.Layout

Namespace Reports.StandardReports
Partial Public Class rptEstimate
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Class Level Declarations"

#Region "Public Level Declarations"


    ''' <summary>
    ''' Public, so code outside the class can set these. An Integer or Long left unset reads as 0.
    ''' </summary>
    Public DetailType As Integer
    ''' <summary>
    ''' DetailType and EstimateKey are plain fields, not properties, so assigning them runs no code
    ''' and accepts any value of the type, including negatives.
    ''' </summary>
    Public EstimateKey As Long

#End Region

#Region "Private Level Declarations"

    ''' <summary>
    ''' Layout positions and sizes are held as Double, so values such as 0.125 or 1.5 keep their
    ''' fractions.
    ''' </summary>
    Private mdLogoTop As Double
    Private mdLogoLeft As Double
    Private mdLogoHeight As Double
    Private mdLogoWidth As Double
    Private mdCompanyAddressTop As Double
    Private mdCompanyAddressLeft As Double
    Private mdCompanyAddressWidth As Double
    ''' <summary>
    ''' Declared Public although it sits in the Private region. A #Region name has no effect on
    ''' access, so code outside the class can change this flag.
    ''' </summary>
    Public miAddPhoneFaxToAddress As Integer
    Private mdClientAddressTop As Double
    Private mdClientAddressLeft As Double
    Private mdClientAddressWidth As Double
    ''' <summary>
    ''' Held as a Long, like the other record keys, so it spans the full 64-bit range.
    ''' </summary>
    Private mlTemplateAddressKey As Long
    ''' <summary>
    ''' The address parts are separate strings. Joining them with &amp; inserts no separator, so any
    ''' comma, space or line break has to be added explicitly.
    ''' </summary>
    Private msAddress1 As String
    Private msAddress2 As String
    Private msAddress3 As String
    Private msCity As String
    Private msState As String
    Private msPostalCode As String
    Private msCountry As String
    ''' <summary>
    ''' An Integer flag, while most of the display flags below are Short, so the two kinds of flag
    ''' accept different ranges.
    ''' </summary>
    Private miCustomLogo As Integer
    Private mdLabelTop As Double
    Private mdLabelLeft As Double
    Private mdLabelWidth As Double
    ''' <summary>
    ''' Typed Single, so font and label sizes can hold fractional point values such as 10.5.
    ''' </summary>
    Private mlInvoiceLabelSize As Single
    Private msFontName As String
    ''' <summary>
    ''' The ml prefix does not match the type. Both sizes are Single, which carries about seven
    ''' significant digits.
    ''' </summary>
    Private mlHeaderFontSize As Single
    Private mlDetailFontSize As Single
    Private msFooterText As String
    Private msContingencyText As String
    ''' <summary>
    ''' These two flags are Boolean, unlike the Short flags around them. Converted to a number, True
    ''' becomes -1, not 1.
    ''' </summary>
    Private miHideApprover As Boolean
    Private mbExcludeExternalApprover As Boolean
    ''' <summary>
    ''' A Short holds -32768 through 32767. Assigning a larger Integer to it throws an overflow
    ''' exception rather than wrapping.
    ''' </summary>
    Private miShowClientProjectNumber As Short
    ''' <summary>
    ''' Kept at class level rather than as locals, so the row and the DAL object persist between
    ''' event handlers. Whatever was last assigned is what a later handler sees.
    ''' </summary>
    Private row As DataRow

    ''' <summary>
    ''' Money is held in Double, which is binary floating point. For example, 0.1 + 0.2 gives
    ''' 0.30000000000000004, not 0.3. Round, which System.Math brings into scope unqualified, is
    ''' needed before comparing sums or testing them for zero.
    ''' </summary>
    Private mdEstimateTotal As Double
    ''' <summary>
    ''' The labor figure and the six numbered task expense buckets each start at 0. Adding a bucket
    ''' that was never set leaves a sum unchanged rather than failing.
    ''' </summary>
    Private mdEstimateTotalLabor As Double
    Private mdEstimateTaskExpense1 As Double
    Private mdEstimateTaskExpense2 As Double
    Private mdEstimateTaskExpense3 As Double
    Private mdEstimateTaskExpense4 As Double
    Private mdEstimateTaskExpense5 As Double
    Private mdEstimateTaskExpense6 As Double
    Private msEstimateDescription As String
    ''' <summary>
    ''' Sales tax is described by four values: an amount, a key, a label and a rate. Rounding with
    ''' the unqualified Round from System.Math defaults to round-half-to-even, so Round(0.125, 2)
    ''' gives 0.12 and Round(0.375, 2) gives 0.38.
    ''' </summary>
    Private mdSalesTaxAmount As Double
    Private mlSalesTaxKey As Long
    Private msTaxableLabel As String
    Private mdTaxRate As Double
    ''' <summary>
    ''' The second tax mirrors the first with its own amount, key, label and rate. Any change to one
    ''' set's shape has a counterpart in the other.
    ''' </summary>
    Private mdSalesTax2Amount As Double
    Private mlSalesTax2Key As Long
    Private msTaxable2Label As String
    Private mdTaxRate2 As Double
    Private mbShowProjectDescription As Boolean
    ''' <summary>
    ''' Declared Short like the other show/hide flags, whereas mbShowProjectDescription just above
    ''' is Boolean.
    ''' </summary>
    Private miSubtotalByBillingItem As Short
    ''' <summary>
    ''' Held apart from mdEstimateTotal, so each keeps its own value and neither changes when the
    ''' other is assigned.
    ''' </summary>
    Private mdContingencyAmount As Double
    ''' <summary>
    ''' These two status codes are Integer fields whose names carry no m prefix. Like the others,
    ''' each reads 0 until assigned.
    ''' </summary>
    Private iInternalStatus As Integer
    Private iExternalStatus As Integer
    ''' <summary>
    ''' String fields start as Nothing. The &amp; operator treats Nothing as an empty string, but
    ''' calling a method such as Trim or Length on an unset label throws.
    ''' </summary>
    Public msLabelUserDefined1 As String
    ''' <summary>
    ''' There are ten user-defined labels, numbered 1 through 10, matching the ten lblCustom and
    ''' txtCustom control pairs declared below.
    ''' </summary>
    Public msLabelUserDefined2 As String
    Public msLabelUserDefined3 As String
    Public msLabelUserDefined4 As String
    Public msLabelUserDefined5 As String
    Public msLabelUserDefined6 As String
    Public msLabelUserDefined7 As String
    Public msLabelUserDefined8 As String
    Public msLabelUserDefined9 As String
    Public msLabelUserDefined10 As String
    ''' <summary>
    ''' These four Public display flags are Short, so any value in the Short range can be assigned,
    ''' not only 0 and 1.
    ''' </summary>
    Public miShowEstimateNumber As Short
    Public miEstShowProduct As Short
    Public miEstShowDivision As Short
    Public miShowLaborExpenseSubtotals As Short
    ''' <summary>
    ''' Public gross figures start at 0 and keep whatever was last added or assigned for as long as
    ''' the instance lives.
    ''' </summary>
    Public mdLaborGross As Double
    ''' <summary>
    ''' Matches mdLaborGross: a Public Double that starts at 0 and can be set from outside the
    ''' class.
    ''' </summary>
    Public mdExpenseGross As Double
    ''' <summary>
    ''' The three hide flags mix Short and Integer, so a value that fits miHidePageNumbers can
    ''' overflow the two Short fields.
    ''' </summary>
    Public miHideCompanyName As Short
    Public miHidePageNumbers As Integer
    Public miHideClientName As Short
    ''' <summary>
    ''' These keys are Public Long fields. Each reads 0 until it is assigned.
    ''' </summary>
    Public mlProjectKey As Long
    ''' <summary>
    ''' Each of these keys is a separate Long, so nothing ties them together or requires one of them
    ''' to be set before another.
    ''' </summary>
    Public mlCampaignKey As Long
    Public mlLeadKey As Long
    Public mlTemplateProjectKey As Long
    ''' <summary>
    ''' A Public Boolean that defaults to False until calling code assigns it.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean
    ''' <summary>
    ''' Declared WithEvents so methods can handle these controls' events with a Handles clause. Each
    ''' field is Nothing until a control is assigned to it, and reading a property before then
    ''' throws.
    ''' </summary>
    Private WithEvents txtLaborTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The nine O-suffixed boxes parallel the unnumbered totals boxes of the same names: labor,
    ''' expenses, estimate, both taxes, tax subtotal, grand total, contingency and contingency grand
    ''' total. Unlike those, they are declared WithEvents.
    ''' </summary>
    Private WithEvents txtExpensesTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSalesTaxAmountO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSalesTaxSubtotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSalesTax2AmountO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrandTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtContingencyO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtContGrandTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The only WithEvents subreport. SubReport1 and SubReport2 below are plain fields, so only
    ''' srSpec can be named in a Handles clause.
    ''' </summary>
    Private WithEvents srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents lblClientProjectNumber As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtClientProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The approver boxes are split by declaration: these are WithEvents, while txtApprover in the
    ''' designer region is a plain field.
    ''' </summary>
    Private WithEvents txtApproverSign As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtApprover2Sign As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtApprover2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtApproverDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtApprover2Date As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Public despite its placement in the Private region, and a Short like the other comparison
    ''' and display flags.
    ''' </summary>
    Public miCompareToOriginal As Short
#End Region

#End Region

#Region "Designer Generated Code"

    ''' <summary>
    ''' These controls are plain Private fields without WithEvents, so a Handles clause cannot name
    ''' them. Their events need AddHandler instead.
    ''' </summary>
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Public, unlike the other designer controls, so code outside the class can reach this
    ''' picture. Renaming it breaks those callers.
    ''' </summary>
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    ''' <summary>
    ''' Named with the lbl prefix but typed TextBox, as are the lblCustom, lblProjectDesc,
    ''' lblContingency and two of the lblPage controls. Code must use TextBox members on them, not
    ''' Label members.
    ''' </summary>
    Private lblInvoiceHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBillingAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' These caption controls are true Label types, unlike the lbl-named TextBox fields, so the
    ''' same prefix covers two control types in this class.
    ''' </summary>
    Private lblEstimateDate As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblDeliveryDate As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblProjectName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblProjectNumber As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblEstimateName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblEstimateNumber As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblEstimateDesc As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtEstimateDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDeliveryDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectShortName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstimateName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRevision As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHeaderDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Each custom slot is a lblCustom and txtCustom pair of TextBoxes. Numbers 3 through 10 are
    ''' declared before 1 and 2, so declaration order does not follow the numbering.
    ''' </summary>
    Private lblCustom3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblCustom2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCustom2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblProjectDesc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProductName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblProductName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblDivisionName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtDivisionName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Two plain SubReport fields. A SubReport shows nothing until a report is assigned to it.
    ''' </summary>
    Private SubReport1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private SubReport2 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' A one-line description and amount pair, separate from the itemised totals boxes that follow.
    ''' </summary>
    Private txtOneLineDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOneLineAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblEstimateTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' The unnumbered totals set, alongside txtLaborTotal and txtExpensesTotal further down, gives
    ''' nine boxes, which is why each O-suffixed box has a counterpart here.
    ''' </summary>
    Private txtEstimateTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtFooterText As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblGrandTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtGrandTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSales2Description As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTax2Amount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblSalesTaxSubtotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtSalesTaxSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblContGrandTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtContingency As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContGrandTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Each numbered set, 1 through 6, repeats the same seven totals boxes as the unnumbered set. A
    ''' box added to one set has a counterpart to add in every other set.
    ''' </summary>
    Private txtEstimateTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxSubtotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTax2Amount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContingency1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContGrandTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstimateTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxSubtotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTax2Amount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContingency2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContGrandTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstimateTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxSubtotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTax2Amount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContingency3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContGrandTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstimateTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxSubtotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTax2Amount4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContingency4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContGrandTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstimateTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxSubtotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTax2Amount5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContingency5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContGrandTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstimateTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxSubtotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTax2Amount6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContingency6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtContGrandTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' lblContingency is a TextBox, while lblLaborTotal and lblExpensesTotal just below are Labels,
    ''' so these three captions are of two different types.
    ''' </summary>
    Private lblContingency As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblLaborTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtLaborTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblExpensesTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtExpensesTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblApprovedBy As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Two line controls beside the approver text, declared as plain fields that a Handles clause
    ''' cannot name.
    ''' </summary>
    Private lineApprovedBy1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private lineApprovedBy2 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private txtApprover As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The page header and footer sections are typed fields, so code can reach their members
    ''' directly.
    ''' </summary>
    Private PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    ''' <summary>
    ''' The four page captions alternate between TextBox (2 and 4) and Label (1 and 3). Code that
    ''' treats them as one set has to handle both types.
    ''' </summary>
    Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label

#End Region

End Class

End Namespace
