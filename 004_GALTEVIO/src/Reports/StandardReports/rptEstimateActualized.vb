' Declares the state of an estimate report that inherits
' GALTEVIO.Reports.Framework.ActiveReportBase and is built from GrapeCity ActiveReports
' section-model controls. The state has three parts. Public fields are the ones outside code can
' set: record keys, show and hide flags, gross amounts, user-defined labels and the dvActualized
' view. Private fields hold logo, address and label positions, fonts, address parts, money totals,
' and two parallel sales-tax settings. The rest are references to the report's text boxes, labels,
' lines, picture and subreports. The class as declared holds only fields, so every one starts at
' its type's default (0, False or Nothing) until some code assigns it.
Namespace Reports.StandardReports

    Partial Public Class rptEstimateActualized
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        '********************************************************************************
        '*****
        '***** Public Variables
        '*****
        '********************************************************************************

        Public DetailType As Integer
        ''' <summary>
        ''' Long holds a 64-bit key. Assigning it to an Integer overflows above 2,147,483,647.
        ''' </summary>
        Public EstimateKey As Long
        ''' <summary>
        ''' The logo's position and size are kept as Double, while the section-model controls
        ''' measure Left, Top, Width and Height as Single, so copying these onto a control narrows
        ''' them and needs CSng under Option Strict On.
        ''' </summary>
        Private mdLogoTop As Double
        Private mdLogoLeft As Double
        Private mdLogoHeight As Double
        Private mdLogoWidth As Double
        ''' <summary>
        ''' The company address block has a top, a left and a width but no height field, unlike the
        ''' logo above it.
        ''' </summary>
        Private mdCompanyAddressTop As Double
        Private mdCompanyAddressLeft As Double
        Private mdCompanyAddressWidth As Double
        ''' <summary>
        ''' This flag is a Public Integer, while most show and hide flags further down are Short, so
        ''' copying it into one of those overflows once the value passes 32,767.
        ''' </summary>
        Public miAddPhoneFaxToAddress As Integer
        ''' <summary>
        ''' The client address block mirrors the company block: top, left and width only.
        ''' </summary>
        Private mdClientAddressTop As Double
        Private mdClientAddressLeft As Double
        Private mdClientAddressWidth As Double
        ''' <summary>
        ''' This is a Private Long like the other keys, so it has the same 64-bit range as
        ''' EstimateKey and starts at 0.
        ''' </summary>
        Private mlTemplateAddressKey As Long

        ''' <summary>
        ''' Address parts left unassigned are Nothing, not an empty string. VB's &amp; operator
        ''' treats Nothing as empty, but calling a member such as Trim on one throws.
        ''' </summary>
        Private msAddress1 As String
        Private msAddress2 As String
        Private msAddress3 As String
        Private msCity As String
        Private msState As String
        Private msPostalCode As String
        Private msCountry As String

        ''' <summary>
        ''' This is an Integer flag rather than a Boolean, so any nonzero value is True when it is
        ''' tested in a plain If.
        ''' </summary>
        Private miCustomLogo As Integer
        ''' <summary>
        ''' The label position follows the same Double layout as the logo and address blocks, with
        ''' no height.
        ''' </summary>
        Private mdLabelTop As Double
        Private mdLabelLeft As Double
        Private mdLabelWidth As Double
        ''' <summary>
        ''' Despite its prefix this holds a Single, so a fractional font size such as 10.5 is kept.
        ''' Assigning it to a Long or Integer rounds that away.
        ''' </summary>
        Private mlInvoiceLabelSize As Single
        ''' <summary>
        ''' The font name starts as Nothing, and the two font sizes below start at 0.
        ''' </summary>
        Private msFontName As String
        ''' <summary>
        ''' Both font sizes are Single, so fractional point sizes survive. The same rounding caution
        ''' applies as for the label size.
        ''' </summary>
        Private mlHeaderFontSize As Single
        ''' <summary>
        ''' A System.Drawing.Font built with a size of 0 throws ArgumentException, because the size
        ''' must be above zero, so this field needs a real value before it is used that way.
        ''' </summary>
        Private mlDetailFontSize As Single
        ''' <summary>
        ''' The footer and contingency texts are Strings that stay Nothing until assigned.
        ''' </summary>
        Private msFooterText As String
        Private msContingencyText As String
        ''' <summary>
        ''' This flag is Boolean, unlike the Short show and hide flags around it, so it takes True
        ''' or False rather than a 0 or 1 value.
        ''' </summary>
        Private miHideApprover As Boolean
        ''' <summary>
        ''' This Boolean starts False, so external approvers count as not excluded until a caller
        ''' sets it.
        ''' </summary>
        Private mbExcludeExternalApprover As Boolean
        ''' <summary>
        ''' Holds one DataRow reference at a time, starting as Nothing, so whichever code reads it
        ''' sees only the row last stored.
        ''' </summary>
        Private row As System.Data.DataRow
        ''' <summary>
        ''' Money totals are Double, so sums pick up binary rounding: 0.1 + 0.2 gives
        ''' 0.30000000000000004. Round before comparing two totals or before showing a difference as
        ''' zero.
        ''' </summary>
        Private mdEstimateTotal As Double
        ''' <summary>
        ''' The labor total sits beside the estimate total as a separate Double, and the six
        ''' task-expense fields that follow add further separate totals.
        ''' </summary>
        Private mdEstimateTotalLabor As Double
        ''' <summary>
        ''' There are six of these fields, and there are also six numbered sets of total boxes
        ''' (txtEstimateTotal1 to txtEstimateTotal6). A seventh would need a field here and a box in
        ''' each set.
        ''' </summary>
        Private mdEstimateTaskExpense1 As Double
        Private mdEstimateTaskExpense2 As Double
        Private mdEstimateTaskExpense3 As Double
        Private mdEstimateTaskExpense4 As Double
        Private mdEstimateTaskExpense5 As Double
        Private mdEstimateTaskExpense6 As Double
        ''' <summary>
        ''' The estimate description is a String, so it is Nothing rather than empty until assigned.
        ''' </summary>
        Private msEstimateDescription As String
        ''' <summary>
        ''' The first sales tax keeps four fields: amount, key, label and rate. Its amount pairs
        ''' with txtSalesTaxAmount and the numbered copies txtSalesTaxAmount1 to txtSalesTaxAmount6.
        ''' </summary>
        Private mdSalesTaxAmount As Double
        Private mlSalesTaxKey As Long
        Private msTaxableLabel As String
        Private mdTaxRate As Double
        ''' <summary>
        ''' The second tax repeats the same four fields under the 2 names and pairs with
        ''' txtSalesTax2Amount and its numbered copies, so a change to one tax's fields usually
        ''' needs the same change here.
        ''' </summary>
        Private mdSalesTax2Amount As Double
        Private mlSalesTax2Key As Long
        Private msTaxable2Label As String
        Private mdTaxRate2 As Double
        ''' <summary>
        ''' Boolean, so it starts False.
        ''' </summary>
        Private mbShowProjectDescription As Boolean
        ''' <summary>
        ''' Short, unlike the Boolean just above, so it can carry values other than on and off.
        ''' </summary>
        Private miSubtotalByBillingItem As Short

        ''' <summary>
        ''' The contingency amount has its own boxes, txtContingency and txtContGrandTotal, each
        ''' repeated in the numbered total sets.
        ''' </summary>
        Private mdContingencyAmount As Double
        ''' <summary>
        ''' Ten Public label strings, numbered 1 to 10 to line up with the lblCustom1 to lblCustom10
        ''' and txtCustom1 to txtCustom10 boxes. Each stays Nothing until a caller sets it.
        ''' </summary>
        Public msLabelUserDefined1 As String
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
        ''' These flags are Short, and VB converts True to -1 when it is assigned to a Short, so a
        ''' test written as = 1 misses a flag that was set from True.
        ''' </summary>
        Public miShowEstimateNumber As Short
        Public miEstShowProduct As Short
        Public miEstShowDivision As Short
        Public miShowLaborExpenseSubtotals As Short
        ''' <summary>
        ''' These Public Double fields start at 0, so an unset gross value reads as zero rather than
        ''' failing.
        ''' </summary>
        Public mdLaborGross As Double
        Public mdExpenseGross As Double
        ''' <summary>
        ''' The hide flags mix types: company and client names are Short, but page numbers are
        ''' Integer.
        ''' </summary>
        Public miHideCompanyName As Short
        Public miHidePageNumbers As Integer
        Public miHideClientName As Short
        ''' <summary>
        ''' The project, campaign, lead and template-project keys are Public Longs starting at 0, so
        ''' any caller can set them before the report runs.
        ''' </summary>
        Public mlProjectKey As Long
        Public mlCampaignKey As Long
        Public mlLeadKey As Long
        Public mlTemplateProjectKey As Long
        ''' <summary>
        ''' Boolean, starting False, so currency formats are kept unless a caller sets it.
        ''' </summary>
        Public mbRemoveCurrencyFormats As Boolean

        '********************************************************************************
        Private WithEvents txtLaborTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' WithEvents lets methods bind to these boxes' events through Handles. Assigning a new
        ''' control object to one of these fields moves the binding to the new object and unhooks
        ''' the old one.
        ''' </summary>
        Private WithEvents txtExpensesTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' These WithEvents boxes with a trailing O share their names, less the O, with boxes
        ''' declared in the designer region, such as txtEstimateTotal and txtGrandTotal. The two are
        ''' separate fields and can refer to different controls.
        ''' </summary>
        Private WithEvents txtEstimateTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtSalesTaxAmountO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtSalesTaxSubtotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtSalesTax2AmountO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrandTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtContingencyO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtContGrandTotalO As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' srSpec is the only SubReport declared WithEvents; SubReport1 and SubReport2 in the
        ''' designer region are plain fields.
        ''' </summary>
        Private WithEvents srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport
        ''' <summary>
        ''' The client project number has both a Label and a TextBox, following the label-and-value
        ''' pairs used for the other header fields.
        ''' </summary>
        Private WithEvents lblClientProjectNumber As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtClientProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox

        ''' <summary>
        ''' The sign and date boxes exist for both approvers. txtApprover2 is WithEvents here, but
        ''' the first approver's name box, txtApprover, is a plain field in the designer region.
        ''' </summary>
        Private WithEvents txtApproverSign As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtApprover2Sign As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtApprover2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtApproverDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtApprover2Date As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Public Short, so the same -1 conversion from True applies as for the other Short flags.
        ''' </summary>
        Public miCompareToOriginal As Short
        ''' <summary>
        ''' This view is Public and Nothing until a caller assigns it, so reading its rows before
        ''' that throws.
        ''' </summary>
        Public dvActualized As DataView

#Region "ActiveReports Designer generated code"
        ''' <summary>
        ''' None of the fields in this region are WithEvents either, so they cannot be named in a
        ''' Handles clause.
        ''' </summary>
        Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Image1 is the only control field declared Public, so code outside the class can reach
        ''' this picture directly.
        ''' </summary>
        Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
        ''' <summary>
        ''' Despite its lbl prefix this is a TextBox. The same holds for lblCustom1 to lblCustom10,
        ''' lblProjectDesc, lblContingency, lblPage2 and lblPage4, so casting any of them to Label
        ''' fails at run time.
        ''' </summary>
        Private lblInvoiceHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtBillingAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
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
        ''' The custom pairs are declared from 3 to 10 and then 1 and 2; declaration order has no
        ''' effect on their numbering.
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
        ''' Two plain subreport fields sit beside the WithEvents srSpec.
        ''' </summary>
        Private SubReport1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
        Private SubReport2 As GrapeCity.ActiveReports.SectionReportModel.SubReport
        ''' <summary>
        ''' The one-line description and amount form a separate pair from the labor, expense and
        ''' estimate total boxes.
        ''' </summary>
        Private txtOneLineDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtOneLineAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblEstimateTotal As GrapeCity.ActiveReports.SectionReportModel.Label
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
        ''' Each numbered set has seven boxes: EstimateTotal, SalesTaxAmount, SalesTaxSubtotal,
        ''' SalesTax2Amount, GrandTotal, Contingency and ContGrandTotal, each with the set's digit
        ''' appended. Adding a set means declaring all seven.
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
        ''' Although it sits among the total Labels, this is a TextBox, unlike lblLaborTotal and
        ''' lblExpensesTotal below it.
        ''' </summary>
        Private lblContingency As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblLaborTotal As GrapeCity.ActiveReports.SectionReportModel.Label
        Private txtLaborTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblExpensesTotal As GrapeCity.ActiveReports.SectionReportModel.Label
        Private txtExpensesTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' The approval area has one label, two lines and the first approver's name box, none of
        ''' them WithEvents.
        ''' </summary>
        Private lblApprovedBy As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lineApprovedBy1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private lineApprovedBy2 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private txtApprover As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region

        ''' <summary>
        ''' These page sections and page-number boxes are not WithEvents, so a Handles clause naming
        ''' them will not compile. Any event wiring on them needs AddHandler.
        ''' </summary>
        Private PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Private PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        ''' <summary>
        ''' The page-number controls mix types: lblPage2 and lblPage4 are TextBoxes, while lblPage1
        ''' and lblPage3 are Labels, so code treating all four alike must allow for both.
        ''' </summary>
        Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label

    End Class

End Namespace
