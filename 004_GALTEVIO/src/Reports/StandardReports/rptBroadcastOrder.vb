' Lays out and fills a printed broadcast order with ActiveReports: an order header with vendor,
' company and materials addresses, a repeating column caption row, one detail line per data row,
' and an order footer with totals, instructions, signature boxes and spec sheet and
' applied-voucher subreports. FetchData runs first for each row and stores per-row values (status,
' custom field keys, date text) in fields that the Format handlers then read.
' PONumberHeader_Format saves the header row into moPrevFields and sets miDisplayMode.
' Detail_Format, GroupHeader1_Format and POFooter_Format all use that mode to choose the net
' column, the gross column or both. The flag mbFooterInProcess is set in POFooter_Format and
' cleared in PONumberFooter_AfterPrint, so repeated headers cannot replace the saved row while an
' order is being closed. Callers set the public options and UnitCostDecimalPlaces before the run,
' because ReportStart builds output formats from them.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
''' <summary>
''' The report is a section report whose event handlers below carry all the runtime logic; the
''' designer layout in InitializeComponent only fixes positions, bindings and group keys.
''' </summary>
Public Class rptBroadcastOrder
    Inherits ActiveReportBase
    ''' <summary>
    ''' Set from the row's Status column in FetchData (null becomes 1) and compared with 4 in
    ''' POHeader_Format to decide whether the "Not Approved" overlay shows.
    ''' </summary>
    Dim iStatus As Short
    ''' <summary>
    ''' Custom field set key for the order header, read per row in FetchData; zero (also the null
    ''' default) means no header custom field subreport.
    ''' </summary>
    Dim mlHeaderCustomFieldKey As Long
    ''' <summary>
    ''' Custom field set key for the current detail row, read per row in FetchData; zero or less
    ''' hides the detail custom field subreport.
    ''' </summary>
    Dim mlDetailCustomFieldKey As Long
    ''' <summary>
    ''' Set once per order in PONumberHeader_Format; 1 shows net only, 2 gross only, 3 both, and any
    ''' other value leaves every amount column as designed.
    ''' </summary>
    Dim miDisplayMode As Short
    ''' <summary>
    ''' Date text for the current row, built in FetchData and copied into txtDays by Detail_Format,
    ''' since txtDays has no data field of its own.
    ''' </summary>
    Dim sDays As String
    ''' <summary>
    ''' Holds one saved copy of the header row, so the footer can still read that order's values
    ''' after the data has moved on.
    ''' </summary>
    Dim moPrevFields As PrevReportFields
    ''' <summary>
    ''' This is true from the order footer's format until PONumberFooter has printed.
    ''' PONumberHeader_Format checks it.
    ''' </summary>
    Dim mbFooterInProcess As Boolean
    ''' <summary>
    ''' Shared by every PONumberHeader_Format call, so its parameters are cleared before each client
    ''' lookup.
    ''' </summary>
    Dim d As New DAL

    ''' <summary>
    ''' Holds the last client row returned; when a lookup returns Nothing the client name box keeps
    ''' whatever text it already had.
    ''' </summary>
    Dim row As System.Data.DataRow
    Private WithEvents txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblDescription As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Defaults to 2 decimal places when the caller never sets UnitCostDecimalPlaces.
    ''' </summary>
    Private miUnitCostDecimalPlaces As Short = 2

    ''' <summary>
    ''' Passed to setLogo together with Image1 at report start.
    ''' </summary>
    Public msGLCompanyLogo As String
    Private WithEvents txtFooterTextBelow As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' When True, POFooter_Format swaps which of the two FooterText boxes is visible, so the text
    ''' prints below the signature lines instead of above them.
    ''' </summary>
    Public poFooterBelowSignature As Boolean
    Private WithEvents Label27 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Adjustment As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents srVoucherApplied As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' This must not be Nothing. Non-empty means the media contact name is printed instead of the
    ''' vendor contact.
    ''' </summary>
    Public restrictUserKey As String
    Public msForeignCurrencyID As String = ""
    ''' <summary>
    ''' When True, ReportStart calls removeCurrencyFormats on the whole report after the rate and
    ''' quantity formats have been built.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean
    ''' <summary>
    ''' Non-zero hides the Approved By box and both of its lines in POHeader_Format.
    ''' </summary>
    Public miBCHideApprovedBy As Integer
    ''' <summary>
    ''' Non-zero hides the Accepted By box and both of its lines in POHeader_Format.
    ''' </summary>
    Public miBCHideAcceptedBy As Integer

    ''' <summary>
    ''' The applied voucher subreport is shown only when this equals exactly 1 and
    ''' mbHasAppliedVoucher is also True.
    ''' </summary>
    Public miIOShowVendorInvoices As Integer
    Public mbHasAppliedVoucher As Boolean

    ''' <summary>
    ''' InitializeComponent must run before loadLanguage, because the language map names controls
    ''' that only exist once the layout has been built.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The language map is keyed by control name. Entries with a stringKey supply translated
        ' text for that control, and empty entries leave the control as designed.
        loadLanguage("{'txtTotalGrossCost':{},'txtSubject':{},'txtClientName':{},'Field30':{'FR':'Accepté par','stringKey':33925,'text':'Accepted By','ES':'Aceptado por','DE':'Akzeptiert von'},'txtMaterialsAddress':{},'Field3':{},'lblTopLabel':{'FR':'Ordre de diffusion','stringKey':33926,'text':'Broadcast Order','ES':'Orden de transmisión','DE':'Broadcast-Auftrag'},'txtFooterText':{},'txtTrafficInstructions':{},'txtQty':{},'Field5':{},'Revision2':{},'Revision1':{},'lblPage4':{'FR':'M','stringKey':33927,'text':'m','ES':'M','DE':'M'},'lblPage2':{'FR':'#','stringKey':33928,'text':'#','ES':'#','DE':'#'},'txtCompanyName':{},'Field31':{'FR':'Approuvé par','stringKey':33929,'text':'Approved By','ES':'Aprobado por','DE':'Genehmigt von'},'txtFooterTextBelow':{},'txtDays':{},'txtMediaEstimate':{},'txtComments':{},'txtSpecialInstructions':{},'S_35846':{'text':'Net Cost','DE':'Nettokosten','stringKey':35846,'ES':'Coste neto','FR':'Coût net'},'S_35847':{'text':'Gross Cost','DE':'Bruttokosten','stringKey':35847,'ES':'Costo bruto','FR':'Coût brut'},'Field17':{},'txtPOAddress':{},'txtGrossCost':{},'txtUnitRate':{},'txtMaterials':{},'Field18':{},'txtNetCost':{},'Field21':{},'Field20':{},'txtDescription':{},'txtTotalNetCost':{},'txtAddress':{},'Field16':{},'Field2':{},'txtHeaderText':{},'txtTotalQty':{}}")
    End Sub

    ''' <summary>
    ''' This must be set before ReportStart. It fixes the rate's output format and the rounding
    ''' places used in display mode 1.
    ''' </summary>
    Public WriteOnly Property UnitCostDecimalPlaces As Integer
        Set(value As Integer)
            miUnitCostDecimalPlaces = value
        End Set
    End Property
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Despite its name, this outermost group breaks on PurchaseOrderNumber and has zero height, so
    ''' it only sets group boundaries.
    ''' </summary>
    Private WithEvents CompanyMediaUserHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Groups on UserKey and repeats on every page, even pages with no detail; that repeat is why
    ''' PONumberHeader_Format checks mbFooterInProcess.
    ''' </summary>
    Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Groups on PurchaseOrderKey and is kept together on one page; its Format event attaches the
    ''' header custom fields and sets the approval overlay and signature visibility.
    ''' </summary>
    Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Also breaks on PurchaseOrderKey but repeats on each page, so the column captions reappear
    ''' above continued detail lines.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Has no group field and carries only the large "Not Approved" label, drawn under the
    ''' following sections because UnderlayNext is set.
    ''' </summary>
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Prints at the bottom of the page; its AfterPrint event is the point where the footer flag is
    ''' released.
    ''' </summary>
    Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents CompanyMediaUserFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private shpOrderInfo As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
    Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label25 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Revision1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Revision2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label32 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMaterialsAddress As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtMaterialsAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMaterials As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblClientName As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtClientName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblMediaEstimate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtMediaEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private txtHeaderText As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblGrossAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label21 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label22 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label24 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label29 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label31 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblNetAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label28 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to TotalCost; Detail_Format reads its value to derive the mode 1 rate before printing.
    ''' </summary>
    Private txtNetCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to ShortDescription and printed under the " Program" caption of lblHeadBlank.
    ''' </summary>
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Has no data field; its text comes from sDays for each detail row.
    ''' </summary>
    Private txtDays As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' Bound to Quantity; ReportStart replaces the designed "n" format with a whole-number pattern.
    ''' </summary>
    Private txtQty As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGrossCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to UnitCost; ReportStart replaces its format, and in display mode 1 Detail_Format
    ''' overwrites its value.
    ''' </summary>
    Private txtUnitRate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblSubTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Subtotal of BillableCost reset for each POHeader group, so it totals a single order.
    ''' </summary>
    Private txtTotalGrossCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtFooterText As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAcceptedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtApprovedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAcceptedByLine As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtAcceptedByLine2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtApprovedByLine As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtApprovedByLine2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTrafficInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblTrafficInstructions As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' Subtotal of TotalCost for each POHeader group; in mode 1 POFooter_Format moves it into the
    ''' gross column.
    ''' </summary>
    Private txtTotalNetCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private srTraffic As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' Subtotal of Quantity for each POHeader group, shown under the Spots column.
    ''' </summary>
    Private txtTotalQty As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' A running page count within the POHeader group gives the current page number of the order,
    ''' so the footer reads "Page: # of m".
    ''' </summary>
    Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' A page count over the PONumberHeader group without running gives the total number of pages
    ''' for that group, filling the "m" in the footer.
    ''' </summary>
    Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBroadcastOrder))
        Dim objectDs1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNetCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDays = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.txtQty = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrossCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnitRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Adjustment = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.CompanyMediaUserHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.CompanyMediaUserFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.PONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.shpOrderInfo = New GrapeCity.ActiveReports.SectionReportModel.Shape
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label25 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Field21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Revision1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Revision2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label32 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMaterialsAddress = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtMaterialsAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMaterials = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblClientName = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtClientName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblMediaEstimate = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtMediaEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblDescription = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.txtHeaderText = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.lblSubTotal = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtTotalGrossCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtFooterText = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAcceptedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtApprovedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAcceptedByLine = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.txtAcceptedByLine2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.txtApprovedByLine = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.txtApprovedByLine2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTrafficInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblTrafficInstructions = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.txtTotalNetCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.srTraffic = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.txtTotalQty = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtFooterTextBelow = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.srVoucherApplied = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label29 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label31 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblNetAmount = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNetCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnitRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Adjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Revision1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Revision2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialsAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialsAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMediaEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMediaEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeaderText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSubTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcceptedBy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApprovedBy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrafficInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTrafficInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalNetCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterTextBelow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject, Me.txtNetCost, Me.txtComments, Me.Field17, Me.Field18, Me.txtDays, Me.Field20, Me.CFDetailReport, Me.txtQty, Me.txtGrossCost, Me.txtUnitRate, Me.Field27, Me.Adjustment})
        Me.Detail.Height = 0.375!
        Me.Detail.Name = "Detail"
        '
        'txtSubject
        '
        Me.txtSubject.DataField = "OrderDays"
        Me.txtSubject.Height = 0.15625!
        Me.txtSubject.Left = 1.812!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtSubject.Text = Nothing
        Me.txtSubject.Top = 0.031!
        Me.txtSubject.Width = 0.625!
        '
        'txtNetCost
        '
        Me.txtNetCost.DataField = "TotalCost"
        Me.txtNetCost.Height = 0.15625!
        Me.txtNetCost.Left = 6.062!
        Me.txtNetCost.Name = "txtNetCost"
        Me.txtNetCost.OutputFormat = "#,##0.00"
        Me.txtNetCost.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtNetCost.Text = Nothing
        Me.txtNetCost.Top = 0.031!
        Me.txtNetCost.Width = 0.7!
        '
        'txtComments
        '
        Me.txtComments.CanShrink = True
        Me.txtComments.DataField = "LongDescription"
        Me.txtComments.Height = 0.05208333!
        Me.txtComments.Left = 0.562!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.208!
        Me.txtComments.Width = 6.938!
        '
        'Field17
        '
        Me.Field17.DataField = "ShortDescription"
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 3.566!
        Me.Field17.Name = "Field17"
        Me.Field17.OutputFormat = "#,##0.00"
        Me.Field17.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Field17.Text = Nothing
        Me.Field17.Top = 0.031!
        Me.Field17.Width = 1.448!
        '
        'Field18
        '
        Me.Field18.DataField = "OrderTime"
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 2.437!
        Me.Field18.Name = "Field18"
        Me.Field18.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field18.Text = Nothing
        Me.Field18.Top = 0.031!
        Me.Field18.Width = 0.625!
        '
        'txtDays
        '
        Me.txtDays.Height = 0.15625!
        Me.txtDays.Left = 0.562!
        Me.txtDays.Name = "txtDays"
        Me.txtDays.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtDays.Text = Nothing
        Me.txtDays.Top = 0.031!
        Me.txtDays.Width = 1.25!
        '
        'Field20
        '
        Me.Field20.DataField = "OrderLength"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 3.062!
        Me.Field20.Name = "Field20"
        Me.Field20.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.031!
        Me.Field20.Width = 0.5!
        '
        'CFDetailReport
        '
        Me.CFDetailReport.CloseBorder = False
        Me.CFDetailReport.Height = 0.05208333!
        Me.CFDetailReport.Left = 0.562!
        Me.CFDetailReport.Name = "CFDetailReport"
        Me.CFDetailReport.Report = Nothing
        Me.CFDetailReport.Top = 0.281!
        Me.CFDetailReport.Width = 6.0!
        '
        'txtQty
        '
        Me.txtQty.DataField = "Quantity"
        Me.txtQty.Height = 0.15625!
        Me.txtQty.Left = 5.014!
        Me.txtQty.Name = "txtQty"
        Me.txtQty.OutputFormat = "n"
        Me.txtQty.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtQty.Text = Nothing
        Me.txtQty.Top = 0.031!
        Me.txtQty.Width = 0.4479167!
        '
        'txtGrossCost
        '
        Me.txtGrossCost.DataField = "BillableCost"
        Me.txtGrossCost.Height = 0.15625!
        Me.txtGrossCost.Left = 6.75!
        Me.txtGrossCost.Name = "txtGrossCost"
        Me.txtGrossCost.OutputFormat = "#,##0.00"
        Me.txtGrossCost.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGrossCost.Text = Nothing
        Me.txtGrossCost.Top = 0.031!
        Me.txtGrossCost.Width = 0.75!
        '
        'txtUnitRate
        '
        Me.txtUnitRate.DataField = "UnitCost"
        Me.txtUnitRate.Height = 0.15625!
        Me.txtUnitRate.Left = 5.462!
        Me.txtUnitRate.Name = "txtUnitRate"
        Me.txtUnitRate.OutputFormat = "n"
        Me.txtUnitRate.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtUnitRate.Text = Nothing
        Me.txtUnitRate.Top = 0.031!
        Me.txtUnitRate.Width = 0.6!
        '
        'Field27
        '
        Me.Field27.DataField = "LineNumber"
        Me.Field27.Height = 0.15625!
        Me.Field27.Left = 0!
        Me.Field27.Name = "Field27"
        Me.Field27.Style = "font-size: 9pt; text-align: center; ddo-char-set: 1"
        Me.Field27.Text = Nothing
        Me.Field27.Top = 0.03125!
        Me.Field27.Width = 0.281!
        '
        'Adjustment
        '
        Me.Adjustment.DataField = "AdjustmentNumber"
        Me.Adjustment.Height = 0.15625!
        Me.Adjustment.Left = 0.281!
        Me.Adjustment.Name = "Adjustment"
        Me.Adjustment.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Adjustment.Text = Nothing
        Me.Adjustment.Top = 0.031!
        Me.Adjustment.Width = 0.281!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage2, Me.lblPage4, Me.lblPage1, Me.lblPage3})
        Me.PageFooter.Height = 0.2388889!
        Me.PageFooter.Name = "PageFooter"
        '
        'lblPage2
        '
        Me.lblPage2.Height = 0.125!
        Me.lblPage2.Left = 5.625!
        Me.lblPage2.Name = "lblPage2"
        Me.lblPage2.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
        Me.lblPage2.SummaryGroup = "POHeader"
        Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage2.Text = "#"
        Me.lblPage2.Top = 0.0625!
        Me.lblPage2.Width = 0.6875!
        '
        'lblPage4
        '
        Me.lblPage4.Height = 0.125!
        Me.lblPage4.Left = 6.5!
        Me.lblPage4.Name = "lblPage4"
        Me.lblPage4.Style = "font-size: 8pt; vertical-align: middle"
        Me.lblPage4.SummaryGroup = "PONumberHeader"
        Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage4.Text = "m"
        Me.lblPage4.Top = 0.0625!
        Me.lblPage4.Width = 0.9375!
        '
        'lblPage1
        '
        Me.lblPage1.Height = 0.125!
        Me.lblPage1.HyperLink = Nothing
        Me.lblPage1.Left = 5.25!
        Me.lblPage1.Name = "lblPage1"
        Me.lblPage1.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
        Me.lblPage1.Text = "Page:"
        Me.lblPage1.Top = 0.078125!
        Me.lblPage1.Width = 0.375!
        '
        'lblPage3
        '
        Me.lblPage3.Height = 0.125!
        Me.lblPage3.HyperLink = Nothing
        Me.lblPage3.Left = 6.3125!
        Me.lblPage3.Name = "lblPage3"
        Me.lblPage3.Style = "font-size: 8pt; vertical-align: middle"
        Me.lblPage3.Text = "of"
        Me.lblPage3.Top = 0.078125!
        Me.lblPage3.Width = 0.1875!
        '
        'CompanyMediaUserHeader
        '
        Me.CompanyMediaUserHeader.DataField = "PurchaseOrderNumber"
        Me.CompanyMediaUserHeader.Height = 0.0!
        Me.CompanyMediaUserHeader.Name = "CompanyMediaUserHeader"
        '
        'CompanyMediaUserFooter
        '
        Me.CompanyMediaUserFooter.Height = 0.0!
        Me.CompanyMediaUserFooter.Name = "CompanyMediaUserFooter"
        '
        'PONumberHeader
        '
        Me.PONumberHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.shpOrderInfo, Me.txtCompanyName, Me.txtAddress, Me.Label20, Me.txtPOAddress, Me.Field16, Me.Field2, Me.Field3, Me.Field5, Me.Label1, Me.Label2, Me.Label9, Me.Image1, Me.lblTopLabel, Me.Label25, Me.Field21, Me.Label26, Me.Label30, Me.Revision1, Me.Revision2, Me.Label32, Me.lblMaterialsAddress, Me.txtMaterialsAddress, Me.txtMaterials, Me.lblClientName, Me.txtClientName, Me.lblMediaEstimate, Me.txtMediaEstimate, Me.txtDescription, Me.lblDescription})
        Me.PONumberHeader.DataField = "UserKey"
        Me.PONumberHeader.Height = 3.675!
        Me.PONumberHeader.Name = "PONumberHeader"
        Me.PONumberHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        '
        'shpOrderInfo
        '
        Me.shpOrderInfo.Height = 1.645833!
        Me.shpOrderInfo.Left = 4.37!
        Me.shpOrderInfo.Name = "shpOrderInfo"
        Me.shpOrderInfo.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New System.Nullable(Of Single)(9.999999!), Nothing, Nothing, Nothing, Nothing)
        Me.shpOrderInfo.Top = 1.166667!
        Me.shpOrderInfo.Width = 3.057084!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.DataField = "CompanyName"
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 4.9375!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.34375!
        Me.txtCompanyName.Width = 2.5!
        '
        'txtAddress
        '
        Me.txtAddress.CanShrink = True
        Me.txtAddress.Height = 0.59375!
        Me.txtAddress.Left = 4.9375!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.53125!
        Me.txtAddress.Width = 2.5!
        '
        'Label20
        '
        Me.Label20.Height = 0.1875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 4.53125!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.Label20.Text = "From:"
        Me.Label20.Top = 0.34375!
        Me.Label20.Width = 0.375!
        '
        'txtPOAddress
        '
        Me.txtPOAddress.CanShrink = True
        Me.txtPOAddress.Height = 0.802!
        Me.txtPOAddress.Left = 0!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.531!
        Me.txtPOAddress.Width = 3.3125!
        '
        'Field16
        '
        Me.Field16.CanShrink = True
        Me.Field16.DataField = "VendorName"
        Me.Field16.Height = 0.1875!
        Me.Field16.Left = 0!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field16.Text = Nothing
        Me.Field16.Top = 1.3435!
        Me.Field16.Width = 3.3125!
        '
        'Field2
        '
        Me.Field2.DataField = "PurchaseOrderNumber"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 5.469!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.Field2.Text = Nothing
        Me.Field2.Top = 1.21875!
        Me.Field2.Width = 1.906!
        '
        'Field3
        '
        Me.Field3.DataField = "PODate"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 5.469!
        Me.Field3.Name = "Field3"
        Me.Field3.OutputFormat = "d"
        Me.Field3.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field3.Text = Nothing
        Me.Field3.Top = 1.59375!
        Me.Field3.Width = 1.906!
        '
        'Field5
        '
        Me.Field5.DataField = "OrderedBy"
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 5.469!
        Me.Field5.Name = "Field5"
        Me.Field5.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field5.Text = Nothing
        Me.Field5.Top = 1.78125!
        Me.Field5.Width = 1.906!
        '
        'Label1
        '
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 4.437!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Label1.Text = "Order Number"
        Me.Label1.Top = 1.219!
        Me.Label1.Width = 0.9375!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.437!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label2.Text = "Date Ordered"
        Me.Label2.Top = 1.594!
        Me.Label2.Width = 0.9375!
        '
        'Label9
        '
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 4.437!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label9.Text = "Ordered By"
        Me.Label9.Top = 1.7815!
        Me.Label9.Width = 0.9375!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 1.0!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageBytes = Nothing
        Me.Image1.Left = 0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.4375!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 5.21875!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-alig" & _
            "n: right; ddo-char-set: 1"
        Me.lblTopLabel.Text = "Broadcast Order"
        Me.lblTopLabel.Top = 0.0!
        Me.lblTopLabel.Width = 2.21875!
        '
        'Label25
        '
        Me.Label25.Height = 0.1875!
        Me.Label25.HyperLink = Nothing
        Me.Label25.Left = 4.437!
        Me.Label25.Name = "Label25"
        Me.Label25.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label25.Text = "Station"
        Me.Label25.Top = 1.969!
        Me.Label25.Width = 0.9375!
        '
        'Field21
        '
        Me.Field21.DataField = "StationName"
        Me.Field21.Height = 0.1875!
        Me.Field21.Left = 5.469!
        Me.Field21.Name = "Field21"
        Me.Field21.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field21.Text = Nothing
        Me.Field21.Top = 1.96875!
        Me.Field21.Width = 1.906!
        '
        'Label26
        '
        Me.Label26.Height = 0.1875!
        Me.Label26.HyperLink = Nothing
        Me.Label26.Left = 0!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.Label26.Text = "To:"
        Me.Label26.Top = 1.156!
        Me.Label26.Width = 0.375!
        '
        'Label30
        '
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 4.437!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label30.Text = "Revision"
        Me.Label30.Top = 2.1565!
        Me.Label30.Width = 0.9375!
        '
        'Revision1
        '
        Me.Revision1.DataField = "Revision"
        Me.Revision1.Height = 0.1875!
        Me.Revision1.Left = 5.469!
        Me.Revision1.Name = "Revision1"
        Me.Revision1.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Revision1.Text = Nothing
        Me.Revision1.Top = 2.15625!
        Me.Revision1.Width = 1.906!
        '
        'Revision2
        '
        Me.Revision2.DataField = "HeaderProjectNumber"
        Me.Revision2.Height = 0.1875!
        Me.Revision2.Left = 5.469!
        Me.Revision2.Name = "Revision2"
        Me.Revision2.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Revision2.Text = Nothing
        Me.Revision2.Top = 1.40625!
        Me.Revision2.Width = 1.906!
        '
        'Label32
        '
        Me.Label32.Height = 0.1875!
        Me.Label32.HyperLink = Nothing
        Me.Label32.Left = 4.437!
        Me.Label32.Name = "Label32"
        Me.Label32.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label32.Text = "Project"
        Me.Label32.Top = 1.4065!
        Me.Label32.Width = 0.9375!
        '
        'lblMaterialsAddress
        '
        Me.lblMaterialsAddress.Height = 0.1666667!
        Me.lblMaterialsAddress.HyperLink = Nothing
        Me.lblMaterialsAddress.Left = 0!
        Me.lblMaterialsAddress.Name = "lblMaterialsAddress"
        Me.lblMaterialsAddress.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.lblMaterialsAddress.Text = "Ship Materials To:"
        Me.lblMaterialsAddress.Top = 2.812!
        Me.lblMaterialsAddress.Width = 1.3175!
        '
        'txtMaterialsAddress
        '
        Me.txtMaterialsAddress.CanShrink = True
        Me.txtMaterialsAddress.Height = 0.1625001!
        Me.txtMaterialsAddress.Left = 0!
        Me.txtMaterialsAddress.Name = "txtMaterialsAddress"
        Me.txtMaterialsAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtMaterialsAddress.Text = Nothing
        Me.txtMaterialsAddress.Top = 2.979!
        Me.txtMaterialsAddress.Width = 3.313!
        '
        'txtMaterials
        '
        Me.txtMaterials.CanShrink = True
        Me.txtMaterials.Height = 0.0625!
        Me.txtMaterials.Left = 0!
        Me.txtMaterials.Name = "txtMaterials"
        Me.txtMaterials.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtMaterials.Text = Nothing
        Me.txtMaterials.Top = 3.343!
        Me.txtMaterials.Width = 7.3125!
        '
        'lblClientName
        '
        Me.lblClientName.Height = 0.1875!
        Me.lblClientName.HyperLink = Nothing
        Me.lblClientName.Left = 4.4375!
        Me.lblClientName.Name = "lblClientName"
        Me.lblClientName.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.lblClientName.Text = "Client"
        Me.lblClientName.Top = 2.34325!
        Me.lblClientName.Width = 0.9375!
        '
        'txtClientName
        '
        Me.txtClientName.Height = 0.188!
        Me.txtClientName.Left = 5.468751!
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtClientName.Text = Nothing
        Me.txtClientName.Top = 2.343!
        Me.txtClientName.Width = 1.90625!
        '
        'lblMediaEstimate
        '
        Me.lblMediaEstimate.Height = 0.1875!
        Me.lblMediaEstimate.HyperLink = Nothing
        Me.lblMediaEstimate.Left = 4.437!
        Me.lblMediaEstimate.Name = "lblMediaEstimate"
        Me.lblMediaEstimate.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.lblMediaEstimate.Text = "Media Estimate"
        Me.lblMediaEstimate.Top = 2.547125!
        Me.lblMediaEstimate.Width = 0.9375!
        '
        'txtMediaEstimate
        '
        Me.txtMediaEstimate.DataField = "EstimateID"
        Me.txtMediaEstimate.Height = 0.188!
        Me.txtMediaEstimate.Left = 5.469!
        Me.txtMediaEstimate.Name = "txtMediaEstimate"
        Me.txtMediaEstimate.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtMediaEstimate.Text = Nothing
        Me.txtMediaEstimate.Top = 2.546875!
        Me.txtMediaEstimate.Width = 1.90625!
        '
        'txtDescription
        '
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.167!
        Me.txtDescription.Left = 0.7090001!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = "font-size: 9pt; ddo-char-set: 1"
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 3.437!
        Me.txtDescription.Width = 6.60425!
        '
        'lblDescription
        '
        Me.lblDescription.Height = 0.167!
        Me.lblDescription.HyperLink = Nothing
        Me.lblDescription.Left = 0!
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.lblDescription.Text = "Description:"
        Me.lblDescription.Top = 3.437!
        Me.lblDescription.Width = 0.7090001!
        '
        'PONumberFooter
        '
        Me.PONumberFooter.CanShrink = True
        Me.PONumberFooter.Height = 0.0!
        Me.PONumberFooter.Name = "PONumberFooter"
        Me.PONumberFooter.PrintAtBottom = True
        '
        'POHeader
        '
        Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.CFHeaderReport, Me.txtHeaderText})
        Me.POHeader.DataField = "PurchaseOrderKey"
        Me.POHeader.Height = 0.1979167!
        Me.POHeader.KeepTogether = True
        Me.POHeader.Name = "POHeader"
        '
        'CFHeaderReport
        '
        Me.CFHeaderReport.CloseBorder = False
        Me.CFHeaderReport.Height = 0.0625!
        Me.CFHeaderReport.Left = 0!
        Me.CFHeaderReport.Name = "CFHeaderReport"
        Me.CFHeaderReport.Report = Nothing
        Me.CFHeaderReport.Top = 0.125!
        Me.CFHeaderReport.Width = 7.5!
        '
        'txtHeaderText
        '
        Me.txtHeaderText.CanShrink = True
        Me.txtHeaderText.DataField = "HeaderText"
        Me.txtHeaderText.Height = 0.0625!
        Me.txtHeaderText.Left = 0!
        Me.txtHeaderText.Name = "txtHeaderText"
        Me.txtHeaderText.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtHeaderText.Text = Nothing
        Me.txtHeaderText.Top = 0.031!
        Me.txtHeaderText.Width = 7.40625!
        '
        'POFooter
        '
        Me.POFooter.CanShrink = True
        Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblSubTotal, Me.txtTotalGrossCost, Me.txtFooterText, Me.txtAcceptedBy, Me.txtApprovedBy, Me.txtAcceptedByLine, Me.txtAcceptedByLine2, Me.txtApprovedByLine, Me.txtApprovedByLine2, Me.txtSpecialInstructions, Me.txtTrafficInstructions, Me.lblSpecialInstructions, Me.lblTrafficInstructions, Me.srSpec, Me.txtTotalNetCost, Me.srTraffic, Me.txtTotalQty, Me.txtFooterTextBelow, Me.srVoucherApplied})
        Me.POFooter.Height = 2.088889!
        Me.POFooter.Name = "POFooter"
        '
        'lblSubTotal
        '
        Me.lblSubTotal.Height = 0.1875!
        Me.lblSubTotal.HyperLink = Nothing
        Me.lblSubTotal.Left = 3.611167!
        Me.lblSubTotal.Name = "lblSubTotal"
        Me.lblSubTotal.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.lblSubTotal.Text = "Total"
        Me.lblSubTotal.Top = 0.042!
        Me.lblSubTotal.Width = 1.25!
        '
        'txtTotalGrossCost
        '
        Me.txtTotalGrossCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossCost.DataField = "BillableCost"
        Me.txtTotalGrossCost.Height = 0.188!
        Me.txtTotalGrossCost.Left = 6.75!
        Me.txtTotalGrossCost.Name = "txtTotalGrossCost"
        Me.txtTotalGrossCost.OutputFormat = "n"
        Me.txtTotalGrossCost.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtTotalGrossCost.SummaryGroup = "POHeader"
        Me.txtTotalGrossCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalGrossCost.Text = Nothing
        Me.txtTotalGrossCost.Top = 0.042!
        Me.txtTotalGrossCost.Width = 0.75!
        '
        'txtFooterText
        '
        Me.txtFooterText.CanShrink = True
        Me.txtFooterText.DataField = "FooterText"
        Me.txtFooterText.Height = 0.0625!
        Me.txtFooterText.Left = 0!
        Me.txtFooterText.Name = "txtFooterText"
        Me.txtFooterText.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtFooterText.Text = Nothing
        Me.txtFooterText.Top = 0.8380001!
        Me.txtFooterText.Width = 7.448!
        '
        'txtAcceptedBy
        '
        Me.txtAcceptedBy.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAcceptedBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAcceptedBy.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAcceptedBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAcceptedBy.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAcceptedBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAcceptedBy.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAcceptedBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAcceptedBy.DataField = ""
        Me.txtAcceptedBy.DistinctField = ""
        Me.txtAcceptedBy.Height = 0.15625!
        Me.txtAcceptedBy.Left = 0!
        Me.txtAcceptedBy.Name = "txtAcceptedBy"
        Me.txtAcceptedBy.Style = "font-size: 8pt; text-align: center"
        Me.txtAcceptedBy.SummaryGroup = ""
        Me.txtAcceptedBy.Text = "Accepted By"
        Me.txtAcceptedBy.Top = 1.0!
        Me.txtAcceptedBy.Width = 3.53125!
        '
        'txtApprovedBy
        '
        Me.txtApprovedBy.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtApprovedBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtApprovedBy.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtApprovedBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtApprovedBy.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtApprovedBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtApprovedBy.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtApprovedBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtApprovedBy.DataField = ""
        Me.txtApprovedBy.DistinctField = ""
        Me.txtApprovedBy.Height = 0.15625!
        Me.txtApprovedBy.Left = 3.65625!
        Me.txtApprovedBy.Name = "txtApprovedBy"
        Me.txtApprovedBy.Style = "font-size: 8pt; text-align: center"
        Me.txtApprovedBy.SummaryGroup = ""
        Me.txtApprovedBy.Text = "Approved By"
        Me.txtApprovedBy.Top = 1.0!
        Me.txtApprovedBy.Width = 3.53125!
        '
        'txtAcceptedByLine
        '
        Me.txtAcceptedByLine.Height = 0.0!
        Me.txtAcceptedByLine.Left = 0!
        Me.txtAcceptedByLine.LineWeight = 1.0!
        Me.txtAcceptedByLine.Name = "txtAcceptedByLine"
        Me.txtAcceptedByLine.Top = 1.5!
        Me.txtAcceptedByLine.Width = 2.46875!
        Me.txtAcceptedByLine.X1 = 0!
        Me.txtAcceptedByLine.X2 = 2.46875!
        Me.txtAcceptedByLine.Y1 = 1.5!
        Me.txtAcceptedByLine.Y2 = 1.5!
        '
        'txtAcceptedByLine2
        '
        Me.txtAcceptedByLine2.Height = 0.0!
        Me.txtAcceptedByLine2.Left = 2.5625!
        Me.txtAcceptedByLine2.LineWeight = 1.0!
        Me.txtAcceptedByLine2.Name = "txtAcceptedByLine2"
        Me.txtAcceptedByLine2.Top = 1.5!
        Me.txtAcceptedByLine2.Width = 0.9375!
        Me.txtAcceptedByLine2.X1 = 2.5625!
        Me.txtAcceptedByLine2.X2 = 3.5!
        Me.txtAcceptedByLine2.Y1 = 1.5!
        Me.txtAcceptedByLine2.Y2 = 1.5!
        '
        'txtApprovedByLine
        '
        Me.txtApprovedByLine.Height = 0.0!
        Me.txtApprovedByLine.Left = 3.65625!
        Me.txtApprovedByLine.LineWeight = 1.0!
        Me.txtApprovedByLine.Name = "txtApprovedByLine"
        Me.txtApprovedByLine.Top = 1.5!
        Me.txtApprovedByLine.Width = 2.468749!
        Me.txtApprovedByLine.X1 = 3.65625!
        Me.txtApprovedByLine.X2 = 6.124999!
        Me.txtApprovedByLine.Y1 = 1.5!
        Me.txtApprovedByLine.Y2 = 1.5!
        '
        'txtApprovedByLine2
        '
        Me.txtApprovedByLine2.Height = 0.0!
        Me.txtApprovedByLine2.Left = 6.218749!
        Me.txtApprovedByLine2.LineWeight = 1.0!
        Me.txtApprovedByLine2.Name = "txtApprovedByLine2"
        Me.txtApprovedByLine2.Top = 1.5!
        Me.txtApprovedByLine2.Width = 0.9375!
        Me.txtApprovedByLine2.X1 = 6.218749!
        Me.txtApprovedByLine2.X2 = 7.156249!
        Me.txtApprovedByLine2.Y1 = 1.5!
        Me.txtApprovedByLine2.Y2 = 1.5!
        '
        'txtSpecialInstructions
        '
        Me.txtSpecialInstructions.CanShrink = True
        Me.txtSpecialInstructions.DataField = "SpecialInstructions"
        Me.txtSpecialInstructions.Height = 0.05!
        Me.txtSpecialInstructions.Left = 0!
        Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
        Me.txtSpecialInstructions.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtSpecialInstructions.Text = Nothing
        Me.txtSpecialInstructions.Top = 0.518!
        Me.txtSpecialInstructions.Width = 7.5!
        '
        'txtTrafficInstructions
        '
        Me.txtTrafficInstructions.CanShrink = True
        Me.txtTrafficInstructions.DataField = "DeliveryInstructions"
        Me.txtTrafficInstructions.Height = 0.05!
        Me.txtTrafficInstructions.Left = 0!
        Me.txtTrafficInstructions.Name = "txtTrafficInstructions"
        Me.txtTrafficInstructions.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtTrafficInstructions.Text = Nothing
        Me.txtTrafficInstructions.Top = 0.788!
        Me.txtTrafficInstructions.Width = 7.5!
        '
        'lblSpecialInstructions
        '
        Me.lblSpecialInstructions.Height = 0.1875!
        Me.lblSpecialInstructions.HyperLink = Nothing
        Me.lblSpecialInstructions.Left = 0!
        Me.lblSpecialInstructions.Name = "lblSpecialInstructions"
        Me.lblSpecialInstructions.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.lblSpecialInstructions.Text = "Special Instructions:"
        Me.lblSpecialInstructions.Top = 0.33!
        Me.lblSpecialInstructions.Width = 1.28125!
        '
        'lblTrafficInstructions
        '
        Me.lblTrafficInstructions.Height = 0.1875!
        Me.lblTrafficInstructions.HyperLink = Nothing
        Me.lblTrafficInstructions.Left = 0!
        Me.lblTrafficInstructions.Name = "lblTrafficInstructions"
        Me.lblTrafficInstructions.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.lblTrafficInstructions.Text = "Traffic Instructions:"
        Me.lblTrafficInstructions.Top = 0.6!
        Me.lblTrafficInstructions.Width = 1.28125!
        '
        'srSpec
        '
        Me.srSpec.CloseBorder = False
        Me.srSpec.Height = 0.042!
        Me.srSpec.Left = 0!
        Me.srSpec.Name = "srSpec"
        Me.srSpec.Report = Nothing
        Me.srSpec.Top = 2.0!
        Me.srSpec.Width = 7.427!
        '
        'txtTotalNetCost
        '
        Me.txtTotalNetCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalNetCost.DataField = "TotalCost"
        Me.txtTotalNetCost.Height = 0.188!
        Me.txtTotalNetCost.Left = 6.062!
        Me.txtTotalNetCost.Name = "txtTotalNetCost"
        Me.txtTotalNetCost.OutputFormat = "n"
        Me.txtTotalNetCost.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtTotalNetCost.SummaryGroup = "POHeader"
        Me.txtTotalNetCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalNetCost.Text = Nothing
        Me.txtTotalNetCost.Top = 0.042!
        Me.txtTotalNetCost.Width = 0.7!
        '
        'srTraffic
        '
        Me.srTraffic.CloseBorder = False
        Me.srTraffic.Height = 0.042!
        Me.srTraffic.Left = 0!
        Me.srTraffic.Name = "srTraffic"
        Me.srTraffic.Report = Nothing
        Me.srTraffic.Top = 2.051!
        Me.srTraffic.Width = 7.5!
        '
        'txtTotalQty
        '
        Me.txtTotalQty.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalQty.DataField = "Quantity"
        Me.txtTotalQty.Height = 0.188!
        Me.txtTotalQty.Left = 5.014!
        Me.txtTotalQty.Name = "txtTotalQty"
        Me.txtTotalQty.OutputFormat = "n"
        Me.txtTotalQty.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.txtTotalQty.SummaryGroup = "POHeader"
        Me.txtTotalQty.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalQty.Text = Nothing
        Me.txtTotalQty.Top = 0.042!
        Me.txtTotalQty.Width = 0.4479167!
        '
        'txtFooterTextBelow
        '
        Me.txtFooterTextBelow.CanShrink = True
        Me.txtFooterTextBelow.DataField = "FooterText"
        Me.txtFooterTextBelow.Height = 0.05!
        Me.txtFooterTextBelow.Left = 0!
        Me.txtFooterTextBelow.Name = "txtFooterTextBelow"
        Me.txtFooterTextBelow.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtFooterTextBelow.Text = Nothing
        Me.txtFooterTextBelow.Top = 1.897!
        Me.txtFooterTextBelow.Visible = False
        Me.txtFooterTextBelow.Width = 7.5!
        '
        'srVoucherApplied
        '
        Me.srVoucherApplied.CloseBorder = False
        Me.srVoucherApplied.Height = 0.04599988!
        Me.srVoucherApplied.Left = 0.5!
        Me.srVoucherApplied.Name = "srVoucherApplied"
        Me.srVoucherApplied.Report = Nothing
        Me.srVoucherApplied.Top = 1.75!
        Me.srVoucherApplied.Width = 6.999999!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeadBlank, Me.lblGrossAmount, Me.Label21, Me.Label22, Me.Label23, Me.Label24, Me.Label29, Me.Label31, Me.lblNetAmount, Me.Label27, Me.Label3, Me.Label4})
        Me.GroupHeader1.DataField = "PurchaseOrderKey"
        Me.GroupHeader1.Height = 0.2076389!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'lblHeadBlank
        '
        Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Height = 0.1875!
        Me.lblHeadBlank.HyperLink = Nothing
        Me.lblHeadBlank.Left = 3.566!
        Me.lblHeadBlank.Name = "lblHeadBlank"
        Me.lblHeadBlank.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.lblHeadBlank.Text = " Program"
        Me.lblHeadBlank.Top = 0.0!
        Me.lblHeadBlank.Width = 1.448!
        '
        'lblGrossAmount
        '
        Me.lblGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossAmount.Height = 0.1875!
        Me.lblGrossAmount.HyperLink = Nothing
        Me.lblGrossAmount.Left = 6.75!
        Me.lblGrossAmount.Name = "lblGrossAmount"
        Me.lblGrossAmount.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 10, 0)
        Me.lblGrossAmount.Style = "background-color: White; color: Black; font-size: 8pt; text-align: right; vertic" & _
            "al-align: middle; ddo-char-set: 1"
        Me.lblGrossAmount.Text = " Amount"
        Me.lblGrossAmount.Top = 0.0!
        Me.lblGrossAmount.Width = 0.75!
        '
        'Label21
        '
        Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label21.Height = 0.1875!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 1.812!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label21.Text = "Days"
        Me.Label21.Top = 0.0!
        Me.Label21.Width = 0.625!
        '
        'Label22
        '
        Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Height = 0.1875!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 2.437!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label22.Text = "Time"
        Me.Label22.Top = 0.0!
        Me.Label22.Width = 0.625!
        '
        'Label23
        '
        Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Height = 0.1875!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 0.562!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label23.Text = "Dates"
        Me.Label23.Top = 0.0!
        Me.Label23.Width = 1.25!
        '
        'Label24
        '
        Me.Label24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Height = 0.1875!
        Me.Label24.HyperLink = Nothing
        Me.Label24.Left = 3.062!
        Me.Label24.Name = "Label24"
        Me.Label24.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label24.Text = "Length"
        Me.Label24.Top = 0.0!
        Me.Label24.Width = 0.5!
        '
        'Label29
        '
        Me.Label29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label29.Height = 0.1875!
        Me.Label29.HyperLink = Nothing
        Me.Label29.Left = 5.014!
        Me.Label29.Name = "Label29"
        Me.Label29.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label29.Text = "Spots"
        Me.Label29.Top = 0.0!
        Me.Label29.Width = 0.4479167!
        '
        'Label31
        '
        Me.Label31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label31.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label31.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label31.Height = 0.1875!
        Me.Label31.HyperLink = Nothing
        Me.Label31.Left = 5.462!
        Me.Label31.Name = "Label31"
        Me.Label31.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label31.Text = "Rate"
        Me.Label31.Top = 0.0!
        Me.Label31.Width = 0.6!
        '
        'lblNetAmount
        '
        Me.lblNetAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNetAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNetAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNetAmount.Height = 0.1875!
        Me.lblNetAmount.HyperLink = Nothing
        Me.lblNetAmount.Left = 6.062!
        Me.lblNetAmount.Name = "lblNetAmount"
        Me.lblNetAmount.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.lblNetAmount.Text = " Amount"
        Me.lblNetAmount.Top = 0.0!
        Me.lblNetAmount.Width = 0.7!
        '
        'Label27
        '
        Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Height = 0.1875!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 0!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label27.Text = "Line"
        Me.Label27.Top = 0.0!
        Me.Label27.Width = 0.281!
        '
        'Label3
        '
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.281!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label3.Text = "Adj"
        Me.Label3.Top = 0!
        Me.Label3.Width = 0.261!
        '
        'Label4
        '
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.281!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; verti" & _
            "cal-align: middle; ddo-char-set: 1"
        Me.Label4.Text = "Adj"
        Me.Label4.Top = 0!
        Me.Label4.Width = 0.281!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label28})
        Me.GroupHeader2.Height = 1.291667!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.UnderlayNext = True
        '
        'Label28
        '
        Me.Label28.Height = 1.229167!
        Me.Label28.HyperLink = Nothing
        Me.Label28.Left = 0.26!
        Me.Label28.Name = "Label28"
        Me.Label28.Style = "color: Silver; font-size: 72pt; font-weight: bold; text-align: center"
        Me.Label28.Text = "Not Approved"
        Me.Label28.Top = 0.0!
        Me.Label28.Width = 6.895833!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'objectDs1
        '
        objectDs1.ConnectionString = ""
        objectDs1.SQL = ""
        Me.DataSource = objectDs1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.CompanyMediaUserHeader)
        Me.Sections.Add(Me.PONumberHeader)
        Me.Sections.Add(Me.POHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.POFooter)
        Me.Sections.Add(Me.PONumberFooter)
        Me.Sections.Add(Me.CompanyMediaUserFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
                    "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" & _
                    "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-siz" & _
                    "e: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNetCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnitRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Adjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Revision1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Revision2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterialsAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterialsAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMediaEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMediaEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeaderText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSubTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcceptedBy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApprovedBy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrafficInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTrafficInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalNetCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterTextBelow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    ''' <summary>
    ''' Runs for each detail row after FetchData has filled the per-row fields; it attaches the
    ''' row's custom field subreport, prints the date text and applies the order's display mode.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' A new subreport instance is made for every row, so each row's custom fields bind to
        ' their own data view.
        Dim rptDetailCF As New GALTEVIO.Modules.Reports.SourceFiles.rptDetailCF()
        ' A key of zero or less means no custom field set is defined, so the subreport is hidden.
        If mlDetailCustomFieldKey > 0 Then
            ' We have a valid CF key - look it up
            Dim dvCF As DataView = GetCF(mlDetailCustomFieldKey)
            ' The view comes from GetCF, one database call per row that has a key.
            rptDetailCF.DataSource = dvCF

            CFDetailReport.Report = rptDetailCF
            CFDetailReport.Visible = True
            ' The custom-field subreport is placed directly under the comments box, which can
            ' shrink, so the two never overlap.
            CFDetailReport.Top = txtComments.Top + txtComments.Height
        Else
            ' No Valid Custom Field has been defined to display
            CFDetailReport.Visible = False
        End If

        ' sDays was computed for this same row in FetchData just before this event.
        txtDays.Text = sDays
        Select Case miDisplayMode
            Case 1
                ' In mode 1 the printed rate is replaced by a value derived from net cost and
                ' quantity. It is not the UnitCost field. This value is printed only; the quantity
                ' and net totals in the footer are unaffected.
                txtUnitRate.Value = m.SafeDiv(txtNetCost.Value, txtQty.Value, txtNetCost.Value)
                If IsNumeric(txtUnitRate.Value) Then
                    ' Math.Round uses banker's rounding by default, so with 2 places 0.125 prints
                    ' as 0.12, not 0.13.
                    txtUnitRate.Value = System.Math.Round(CDbl(txtUnitRate.Value), miUnitCostDecimalPlaces)
                Else
                    ' A non-numeric result prints as a rate of 0 rather than blank.
                    txtUnitRate.Value = 0
                End If
                ' Mode 1 shows only the net amount, moved into the gross column. Mode 2 shows only
                ' gross, and mode 3 shows both. POFooter_Format and GroupHeader1_Format apply the
                ' same three modes, so their columns stay aligned with these.
                txtNetCost.Left = txtGrossCost.Left
                txtGrossCost.Visible = False
            Case 2
                ' Mode 2 hides only the net amount; the gross amount stays in its own column and
                ' the rate keeps the UnitCost value.
                txtNetCost.Visible = False
            Case 3
                'do nothing
        End Select
    End Sub

    ''' <summary>
    ''' Runs for each new UserKey group and again on every page where that header repeats; it saves
    ''' the row and builds the vendor, company and materials address blocks plus the client and
    ''' estimate lines.
    ''' </summary>
    Private Sub PONumberHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberHeader.Format
        ' While the order footer is being laid out, a repeat of this header on a new page exits
        ' here. moPrevFields and the computed address, client and visibility settings then keep
        ' the values of the order being closed. mbFooterInProcess is set in POFooter_Format and
        ' cleared only after PONumberFooter prints.
        If mbFooterInProcess Then
            Exit Sub
        End If

        Try
            ' This snapshot is what the footer reads later, for example
            ' moPrevFields("PurchaseOrderKey") for the spec sheet lookup. Skipping or moving it
            ' would make the footer use a stale or missing key.
            moPrevFields.SaveRow(Me.Fields)
            ' A null OrderDisplayMode falls back to mode 1, which shows net only.
            miDisplayMode = m.OverrideNull(moPrevFields("OrderDisplayMode"), 1)
            ' Vendor address built from the plain Address1 to Country columns; the contact name
            ' and phone lines are added around it below.
            txtPOAddress.Text = formatAddress(m.OverrideNull(moPrevFields("Address1")),
                        m.OverrideNull(moPrevFields("Address2")),
                        m.OverrideNull(moPrevFields("Address3")),
                        m.OverrideNull(moPrevFields("City")),
                        m.OverrideNull(moPrevFields("State")),
                        m.OverrideNull(moPrevFields("PostalCode")),
                        m.OverrideNull(moPrevFields("Country")))

            ' restrictUserKey must be assigned before the run. A Nothing value throws on .Length,
            ' and the Catch below then skips the rest of this header. Both sides of And are always
            ' evaluated.
            If m.OverrideNull(moPrevFields("MediaContactName")).Length > 0 And restrictUserKey.Length > 0 Then
                'If media contact is used and if user is restricted to view their own client Orders. Use Media Contact as Full Name
                txtPOAddress.Text = moPrevFields("MediaContactName") & vbCrLf & txtPOAddress.Text
            Else
                ' Broadcast Vendor or Media Rep Full Name should be pulled from Broadcast Vendor Contact Window not from D.M. Rep Key window
                If m.OverrideNull(moPrevFields("Contact")).Length > 0 Then
                    ' The contact goes on its own line above the address, so it prints as the
                    ' first line under the vendor name.
                    txtPOAddress.Text = moPrevFields("Contact") & vbCrLf & txtPOAddress.Text
                End If
            End If

            ' Phone and fax go after the contact name and address lines. Blank values add nothing.
            txtPOAddress.Text = FormatPhoneFax(txtPOAddress.Text, m.OverrideNull(moPrevFields("StationPhone")).Trim, m.OverrideNull(moPrevFields("StationFax")).Trim)

            ' The From block uses the C-prefixed columns, with phone and fax added in the next
            ' step.
            txtAddress.Text = formatAddress(m.OverrideNull(moPrevFields("CAddress1")),
                                    m.OverrideNull(moPrevFields("CAddress2")),
                                    m.OverrideNull(moPrevFields("CAddress3")),
                                    m.OverrideNull(moPrevFields("CCity")),
                                    m.OverrideNull(moPrevFields("CState")),
                                    m.OverrideNull(moPrevFields("CPostalCode")),
                                    m.OverrideNull(moPrevFields("CCountry")))

            txtAddress.Text = FormatPhoneFax(txtAddress.Text, m.OverrideNull(moPrevFields("CPhone")).Trim, m.OverrideNull(moPrevFields("CFax")).Trim)

            ' txtDescription is bound to Description, so this reads the bound value; the label is
            ' hidden when the description is empty.
            If Len(txtDescription.Text) > 0 Then
                lblDescription.Visible = True
            Else
                lblDescription.Visible = False
            End If

            ' The flag is compared as the string "1". Any other value hides the materials label
            ' and address.
            If m.OverrideNull(moPrevFields("PrintMaterialsInfo")) = "1" Then
                ' The materials block uses the M-prefixed columns and is built only when the flag
                ' is "1".
                txtMaterialsAddress.Text = formatAddress(m.OverrideNull(moPrevFields("MAddress1")),
                                        m.OverrideNull(moPrevFields("MAddress2")),
                                        m.OverrideNull(moPrevFields("MAddress3")),
                                        m.OverrideNull(moPrevFields("MCity")),
                                        m.OverrideNull(moPrevFields("MState")),
                                        m.OverrideNull(moPrevFields("MPostalCode")),
                                        m.OverrideNull(moPrevFields("MCountry")))
                If m.OverrideNull(moPrevFields("MMaterials")).Length > 0 Then
                    ' The materials text is shown only when non-empty; otherwise its box is hidden
                    ' so it takes no space.
                    txtMaterials.Text = moPrevFields("MMaterials")
                    txtMaterials.Visible = True
                Else
                    txtMaterials.Visible = False
                End If
                txtMaterialsAddress.Text = FormatPhoneFax(txtMaterialsAddress.Text, m.OverrideNull(moPrevFields("MPhone")).Trim, m.OverrideNull(moPrevFields("MFax")).Trim)
            Else
                lblMaterialsAddress.Visible = False
                txtMaterialsAddress.Visible = False
            End If

            ' A null PrintClientOnOrder counts as 1, so the client prints by default. This runs
            ' one query each time the header formats, including on repeated pages. If no row comes
            ' back, the client name keeps its previous text.
            If m.OverrideNull(moPrevFields("PrintClientOnOrder"), 1) = 1 Then
                ' The shared DAL still holds the previous call's parameters, so they are cleared
                ' before the key is added.
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, moPrevFields("PurchaseOrderKey"), 0, 0)
                ' Returns one row or Nothing; only CompanyName is read from it.
                row = d.ExecuteDataRow("sptPurchaseOrderGetClient")

                If Not IsNothing(row) Then
                    txtClientName.Text = m.OverrideNull(row("CompanyName"))
                End If

            Else
                lblClientName.Visible = False
                txtClientName.Visible = False
            End If

            ' Both estimate controls are set explicitly in each branch, since control settings
            ' from an earlier order otherwise carry over to the next.
            If m.OverrideNull(moPrevFields("EstimateID")).Length = 0 Then
                lblMediaEstimate.Visible = False
                txtMediaEstimate.Visible = False
            Else
                lblMediaEstimate.Visible = True
                txtMediaEstimate.Visible = True

            End If

        Catch ex As Exception
            'do nothing
        End Try

    End Sub
    ''' <summary>
    ''' Appends phone and fax lines to an address block when they are non-empty. For example, "Main
    ''' St" with phone "123" and no fax gives "Main St" &amp; vbCrLf &amp; "Ph: 123".
    ''' </summary>
    Private Function FormatPhoneFax(ByVal addrBlock As String, ByVal phone As String, ByVal fax As String) As String

        ' Callers pass trimmed values, so a phone or fax made only of spaces adds no line.
        If phone.Length > 0 Then addrBlock = addrBlock & vbCrLf & "Ph: " & phone
        If fax.Length > 0 Then addrBlock = addrBlock & vbCrLf & "Fax: " & fax
        Return addrBlock
    End Function
    ''' <summary>
    ''' Runs once per PurchaseOrderKey group, reading iStatus and the header key that FetchData
    ''' stored for the group's first row.
    ''' </summary>
    Private Sub POHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POHeader.Format

        ' Created before the check, but attached only when the header key is above zero.
        Dim rptDetailCF As New GALTEVIO.Modules.Reports.SourceFiles.rptDetailCF()

        Try
            ' Same rule as the detail: a key above zero is required before the custom field
            ' subreport is attached.
            If mlHeaderCustomFieldKey > 0 Then
                ' We have a valid CF key - look it up
                Dim dvCF As DataView = GetCF(mlHeaderCustomFieldKey)
                rptDetailCF.DataSource = dvCF

                CFHeaderReport.Report = rptDetailCF
                CFHeaderReport.Visible = True
            Else
                ' No Valid Custom Field has been defined to display
                CFHeaderReport.Visible = False
            End If

            ' Any status below 4 shows the "Not Approved" overlay. Because FetchData defaults a
            ' null Status to 1, a missing status is always treated as unapproved. GroupHeader2
            ' uses UnderlayNext, so the overlay is drawn beneath the rows that follow.
            If iStatus < 4 Then
                ' Shown for any status below 4, including the default of 1 used for a null status.
                GroupHeader2.Visible = True
            Else
                GroupHeader2.Visible = False
            End If
            ' Any non-zero hide flag removes both the signature box and its two lines. Zero shows
            ' them.
            txtAcceptedBy.Visible = (miBCHideAcceptedBy = 0)
            ' Both signature boxes and their lines follow the public hide flags, which the caller
            ' sets before the run.
            txtApprovedBy.Visible = (miBCHideApprovedBy = 0)

            txtAcceptedByLine.Visible = (miBCHideAcceptedBy = 0)
            txtAcceptedByLine2.Visible = (miBCHideAcceptedBy = 0)
            txtApprovedByLine.Visible = (miBCHideApprovedBy = 0)
            txtApprovedByLine2.Visible = (miBCHideApprovedBy = 0)
        Catch
            'do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns the printable values of one custom field set. PrintMode 1 is always passed.
    ''' </summary>
    Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
        ' A new DAL is used for each call, so no parameters carry over between lookups.
        Dim dalTemp As New DAL()

        dalTemp.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
        dalTemp.AddParameter("@PrintMode", 1L, 0, 0)
        Return dalTemp.ExecuteDataView("spCF_GetFieldData")

    End Function

    ''' <summary>
    ''' Handles the report's FetchData event; each value read here becomes the input for the Format
    ''' events of the same row.
    ''' </summary>
    Private Sub rptPurchaseOrder_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData

        ' FetchData runs for each row before its sections format. These members therefore always
        ' describe the current row and feed Detail_Format and the header events.
        iStatus = m.OverrideNull(Me.Fields("Status").Value, 1)
        ' A null key becomes 0, which Detail_Format treats as no custom field set.
        mlDetailCustomFieldKey = m.OverrideNull(Me.Fields("DetailCustomFieldKey").Value, 0)
        mlHeaderCustomFieldKey = m.OverrideNull(Me.Fields("CustomFieldKey").Value, 0)

        ' A single-day line prints one short date. A range prints "start - end". Both use the
        ' current culture's short date pattern.
        If m.OverrideNull(Me.Fields("DetailOrderDate").Value) = m.OverrideNull(Me.Fields("DetailOrderEndDate").Value) Then
            ' When start and end are equal, including both null, only the start date prints;
            ' m.ShortDate formats with the culture's short date pattern.
            sDays = m.ShortDate(Me.Fields("DetailOrderDate").Value, Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
        Else
            sDays = m.ShortDate(Me.Fields("DetailOrderDate").Value, Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern) & " - " & m.ShortDate(Me.Fields("DetailOrderEndDate").Value, Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
        End If

    End Sub

    ''' <summary>
    ''' Runs when an order's footer is laid out; it shows the instruction labels only where text
    ''' exists, aligns the totals to the display mode and attaches the spec sheet and voucher
    ''' subreports.
    ''' </summary>
    Private Sub POFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POFooter.Format
        ' This flag must stay set until PONumberFooter_AfterPrint, so that a header repeated
        ' during the footer does not overwrite the saved fields.
        mbFooterInProcess = True
        ' txtSpecialInstructions is bound, so its text is the order's value at this point and
        ' decides whether the label shows.
        If Len(txtSpecialInstructions.Text) > 0 Then
            lblSpecialInstructions.Visible = True
        Else
            lblSpecialInstructions.Visible = False
        End If

        If Len(txtTrafficInstructions.Text) > 0 Then
            lblTrafficInstructions.Visible = True
        Else
            lblTrafficInstructions.Visible = False
        End If

        Select Case miDisplayMode
            Case 1
                ' Mirrors the detail layout in mode 1, so the net total sits under the net amounts
                ' that were moved into the gross column.
                txtTotalNetCost.Left = txtTotalGrossCost.Left
                txtTotalGrossCost.Visible = False
            Case 2
                txtTotalNetCost.Visible = False
            Case 3
                'do nothing
        End Select

        ' Both footer text boxes are bound to FooterText. This only chooses whether it prints
        ' above or below the signature lines.
        If poFooterBelowSignature Then
            txtFooterTextBelow.Visible = True
            txtFooterText.Visible = False
        End If

        Dim rptSpecSub As New GALTEVIO.Modules.Reports.SourceFiles.rptSpecSheetSub()
        Dim dalExecutive As New DAL()
        rptSpecSub = Nothing

        rptSpecSub = New GALTEVIO.Modules.Reports.SourceFiles.rptSpecSheetSub()
        Try
            ' Parameters are cleared before use, so only the key and entity code below are sent.
            dalExecutive.RemoveParameters(False)
            ' Setup full links from parents
            dalExecutive.AddParameter("@EntityKey", m.OverrideNull(moPrevFields("PurchaseOrderKey"), 0), 0, 0)
            ' "BO" is the entity code sent with the order key for the spec sheet link lookup.
            dalExecutive.AddParameter("@Entity", "BO", 0, 0)
            Dim dv As DataView = dalExecutive.ExecuteDataView("spRptSpecSheetLinkList")

            ' When the spec sheet list is empty, the subreport is hidden and PONumberFooter is
            ' collapsed to zero height.
            If dalExecutive.Populated Then
                rptSpecSub.DataSource = dv
                srSpec.Report = rptSpecSub
                srSpec.Visible = True
            Else
                srSpec.Visible = False
                ' With no spec sheets the bottom footer takes no height.
                PONumberFooter.Height = 0
            End If

            Dim srVoucher As New rptPurchaseOrderVoucherApplied
            ' Applied invoices print only when both the caller's flag is set and
            ' miIOShowVendorInvoices is exactly 1.
            If mbHasAppliedVoucher And (miIOShowVendorInvoices = 1) Then
                ' The voucher lookup uses the current row's PurchaseOrderKey, while the spec sheet
                ' lookup above uses the saved moPrevFields value.
                Dim dvVoucherList As DataView = GetPOVoucherList(Me.Fields("PurchaseOrderKey").Value)
                srVoucher.DataSource = dvVoucherList
                srVoucher.ConfigurableFontSize = "8pt"
                srVoucher.netOpenText = "Net Open Amount Broadcast Order"
                ' The voucher subreport gets the order total minus sales tax. For example,
                ' 1,100.00 with 100.00 tax passes 1,000.00. It reads Me.Fields here, not the saved
                ' moPrevFields.
                srVoucher.mlPurchaseOrderTotal = CDec(m.OverrideNull(Me.Fields("PurchaseOrderTotal").Value, 0, 2) - m.OverrideNull(Me.Fields("SalesTaxAmount").Value, 0, 2))
                srVoucherApplied.Report = srVoucher
                srVoucherApplied.Visible = True
            Else
                srVoucherApplied.Visible = False
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns the voucher rows for one order key, using a new DAL for each call.
    ''' </summary>
    Private Function GetPOVoucherList(ByVal lPurchaseOrderKey As Long) As DataView
        Dim dalTemp As New DAL()

        dalTemp.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey, 0, 0)
        Return dalTemp.ExecuteDataView("sptPurchaseOrderGetVoucherList")

    End Function

    ''' <summary>
    ''' The unit rate format is built once, at report start. UnitCostDecimalPlaces must therefore be
    ''' set before the run. For example, 3 places gives "#,##0.000". In .NET custom formats "," and
    ''' "." stand for the culture's group and decimal separators.
    ''' </summary>
    Private Sub rptBroadcastOrder_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' Image1 is loaded once at start, so every repeated header shows the same logo.
        setLogo(Image1, msGLCompanyLogo)

        ' Created here, before any header formats, so SaveRow always has an object to write to.
        moPrevFields = New PrevReportFields()

        Dim sThousandDelimiter As String = ","
        Dim sDecimalString As String = "."
        Dim sFormatString As String = "#" & sThousandDelimiter & "##0" & sDecimalString
        ' Worked example: with 2 places the loop appends "00" to "#,##0.", giving "#,##0.00"; with
        ' zero or a negative value nothing is appended.
        If miUnitCostDecimalPlaces > 0 Then
            For i As Integer = 1 To miUnitCostDecimalPlaces
                sFormatString &= "0"
            Next i
        End If

        txtUnitRate.OutputFormat = sFormatString

        ' Reuses the same builder without the decimal part, giving "#,##0".
        sFormatString = "#" & sThousandDelimiter & "##0"
        ' Quantity always prints without decimals.
        txtQty.OutputFormat = sFormatString

        ' This runs after the formats above are assigned, so it sees them.
        If mbRemoveCurrencyFormats Then removeCurrencyFormats(Me)

    End Sub

    ''' <summary>
    ''' Clearing the flag here, after the order's last footer has printed, lets the next order's
    ''' header read its fields again.
    ''' </summary>
    Private Sub PONumberFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberFooter.AfterPrint
        mbFooterInProcess = False
    End Sub

    ''' <summary>
    ''' Runs each time the caption row prints, including its repeats on new pages, and uses the
    ''' display mode saved by PONumberHeader_Format.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format

        ' The header row repeats on every page. In modes 1 and 2 the two amount cells appear as
        ' one: the border between them is removed and a single caption sits over the gross column,
        ' where the detail shows its only amount.
        Select Case miDisplayMode
            Case 1
                ' Clearing the net caption and the border between the cells makes the two amount
                ' captions read as one cell.
                lblNetAmount.Text = ""
                lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                ' These string keys match the S_35846 and S_35847 entries passed to loadLanguage
                ' in the constructor.
                lblGrossAmount.Text = localize("|35846|Net Cost|")
            Case 2
                lblNetAmount.Text = ""
                lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                lblGrossAmount.Text = localize("|35847|Gross Cost|")
            Case 3
                ' Mode 3 sets the borders back to solid, since an earlier order in mode 1 or 2 may
                ' have removed them on these same controls.
                lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                lblNetAmount.Text = localize("|35846|Net Cost|")
                lblGrossAmount.Text = localize("|35847|Gross Cost|")
        End Select
    End Sub

End Class
End Namespace
