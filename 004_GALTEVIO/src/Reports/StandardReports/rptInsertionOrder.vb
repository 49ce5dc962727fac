' Prints insertion orders with ActiveReports, one per purchase order. Each order gets a logo and
' address header, column headings, one line per detail row, totals, instructions, signature boxes
' and optional subreports. For each data row, FetchData records the status and the custom-field
' keys. The UserKey header then copies the row into moPrevFields and picks the amount display
' mode, and the PO header, column headings, detail and PO footer handlers read that mode and that
' copy. Custom fields, client name, spec sheets and vendor invoices each come from a stored
' procedure called through the framework DAL at format time. ReportStart applies the caller's
' public settings once, before any section formats, and the mbFooterInProcess flag keeps a
' repeated UserKey header from formatting while a footer is in progress.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Drawing.Printing
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Controls
Imports GrapeCity.ActiveReports.Data

Namespace Reports.StandardReports
    ''' <summary>
    ''' Insertion-order report. The caller supplies the data source and sets the public fields
    ''' before the run. Sections group on PurchaseOrderNumber, then UserKey, then PurchaseOrderKey.
    ''' The "#" page number counts pages within the PurchaseOrderKey group, and the "m" total counts
    ''' pages within the UserKey group.
    ''' </summary>
    Public Class rptInsertionOrder
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
        ''' <summary>
        ''' Status of the latest fetched row. Below 4 prints the "Not Approved" watermark, and a
        ''' null status counts as 1.
        ''' </summary>
        Private iStatus As Short
        Private sDeliveryInstructions As String
        ''' <summary>
        ''' Zero or less hides the header custom-field subreport. It is refreshed on every fetched
        ''' row.
        ''' </summary>
        Private mlHeaderCustomFieldKey As Long 'this is the one that goes with the PO number key
        ''' <summary>
        ''' Zero or less hides the per-line custom-field subreport.
        ''' </summary>
        Private mlDetailCustomFieldKey As Long 'this is the one that goes with the insertion/PO detail key
        ''' <summary>
        ''' 1 is net only, 2 is gross only, 3 is both. It is set in the UserKey header, which
        ''' formats before the detail, column-heading and footer handlers that read it.
        ''' </summary>
        Private miDisplayMode As Short
        ''' <summary>
        ''' Snapshot of the row that opened the current UserKey group. Header and footer code read
        ''' their values from here.
        ''' </summary>
        Private moPrevFields As GALTEVIO.Reports.Framework.PrevReportFields
        ''' <summary>
        ''' True from the PO footer's Format until the PONumberFooter has printed. While it is set,
        ''' PONumberHeader formatting is skipped.
        ''' </summary>
        Private mbFooterInProcess As Boolean
        ''' <summary>
        ''' True prints FooterText under the signature boxes. The default, False, prints it above
        ''' them.
        ''' </summary>
        Public poFooterBelowSignature As Boolean
        ''' <summary>
        ''' Bound to the Description field. PONumberHeader_Format shows lblDescription only when
        ''' this box has text.
        ''' </summary>
        Private WithEvents txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Reused for every client lookup, so its parameters are cleared before each call.
        ''' </summary>
        Dim d As New GALTEVIO.Framework.DAL
        ''' <summary>
        ''' Holds the most recent client lookup result. It is assigned only when PrintClientOnOrder
        ''' is 1, and may be Nothing when no client is found.
        ''' </summary>
        Dim row As DataRow
        Private WithEvents lblDescription As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtFooterTextBelow As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtAcceptedByLine As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtApprovedByLine As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtAcceptedByLine2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtApprovedByLine2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Passed to setLogo in ReportStart when it is non-empty. It must not be Nothing, because
        ''' its Length is read.
        ''' </summary>
        Public msGLCompanyLogo As String = String.Empty
        Private WithEvents Label27 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Adjustment As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
        ''' <summary>
        ''' Has no default, so the caller must set it before the UserKey header formats. A non-empty
        ''' value lets MediaContactName head the To block.
        ''' </summary>
        Public restrictUserKey As String
        ''' <summary>
        ''' When non-empty, it is appended in parentheses to the Total label in the PO footer.
        ''' </summary>
        Public msForeignCurrencyID As String = ""
        ''' <summary>
        ''' When True, ReportStart runs removeCurrencyFormats on the whole report before the column
        ''' layout is adjusted.
        ''' </summary>
        Public mbRemoveCurrencyFormats As Boolean
        ''' <summary>
        ''' For each of these hide flags, 0 shows the item and any other value hides it. The column
        ''' re-layout in ReportStart only runs when a date flag is exactly 1.
        ''' </summary>
        Public miIOHideApprovedBy As Integer
        ''' <summary>
        ''' Controls the Accepted By box and both of its signature lines.
        ''' </summary>
        Public miIOHideAcceptedBy As Integer
        ''' <summary>
        ''' Controls the lblDate1 heading and the DetailOrderDate1 column.
        ''' </summary>
        Public miIOHideSpaceClose As Integer
        ''' <summary>
        ''' Controls the lblDate2 heading and the DetailOrderDate2 column.
        ''' </summary>
        Public miIOHideMaterialsDue As Integer
        ''' <summary>
        ''' Vendor invoices print only when this is exactly 1 and mbHasAppliedVoucher is also set.
        ''' </summary>
        Public miIOShowVendorInvoices As Integer
        Public mbHasAppliedVoucher As Boolean
        ''' <summary>
        ''' Stays hidden unless the PO footer builds a voucher subreport for the current order.
        ''' </summary>
        Private WithEvents srVoucherApplied As GrapeCity.ActiveReports.SectionReportModel.SubReport

#Region " ActiveReports Designer generated code "

        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' Outermost group, breaking on PurchaseOrderNumber. It has zero height and no handler, so
        ''' it only defines where groups break.
        ''' </summary>
        Private WithEvents CompanyMediaUserHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' Breaks on UserKey and repeats on every page of its group, including pages that have no
        ''' detail. This is the repeat that mbFooterInProcess suppresses during footers.
        ''' </summary>
        Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' Breaks on PurchaseOrderKey and is kept together, so the header text and custom-field
        ''' subreport are not split across pages.
        ''' </summary>
        Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' Breaks on the same PurchaseOrderKey as POHeader, but repeats on each page, so the column
        ''' headings reappear on every page.
        ''' </summary>
        Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' Has no DataField and underlays the next section. Its only control is the large silver
        ''' "Not Approved" label.
        ''' </summary>
        Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        ''' <summary>
        ''' Prints at the bottom of the page and has zero height. Its AfterPrint handler clears the
        ''' footer flag.
        ''' </summary>
        Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents CompanyMediaUserFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        ''' <summary>
        ''' Holds the page counters: lblPage2 for the current page and lblPage4 for the total.
        ''' </summary>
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
        ''' <summary>
        ''' ReportStart hands this picture to setLogo on every run.
        ''' </summary>
        Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
        Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label25 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label29 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Revision1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblMaterialsAddress As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtMaterialsAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Line6 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private txtMaterials As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private StationFax1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public lblClientName As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtClientName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblMediaEstimate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtMediaEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Its Report starts as Nothing. POHeader_Format fills it only when the header custom-field
        ''' key is above 0.
        ''' </summary>
        Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private txtHeaderText As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblShortDesc As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblGrossAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblInsertDate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Public lblDate1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Public lblDate2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblNetAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label28 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtInsertDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtNetCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtShortDesc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Its Report starts as Nothing. Detail_Format fills it per row when the detail
        ''' custom-field key is above 0.
        ''' </summary>
        Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Public DetailOrderDate1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public DetailOrderDate2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrossCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblSubTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtTotalGrossCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFooterText As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAcceptedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtApprovedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTrafficInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblTrafficInstructions As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        ''' <summary>
        ''' Its Report starts as Nothing. POFooter_Format fills it when the spec-sheet query reports
        ''' Populated.
        ''' </summary>
        Private srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private txtTotalNetCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        'NOTE: The following procedure is required by the ActiveReports Designer
        'It can be modified using the ActiveReports Designer.
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptInsertionOrder))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.txtInsertDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtNetCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtShortDesc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.DetailOrderDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.DetailOrderDate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrossCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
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
            Me.Label29 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Revision1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblMaterialsAddress = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtMaterialsAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line
            Me.txtMaterials = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.StationFax1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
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
            Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtTrafficInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblTrafficInstructions = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.txtTotalNetCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtFooterTextBelow = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.srVoucherApplied = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.txtAcceptedByLine = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtApprovedByLine = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAcceptedByLine2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtApprovedByLine2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.lblShortDesc = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblInsertDate = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblDate1 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblDate2 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblNetAmount = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            CType(Me.txtInsertDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtShortDesc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.DetailOrderDate1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.DetailOrderDate2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossCost, System.ComponentModel.ISupportInitialize).BeginInit()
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
            CType(Me.Label29, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Revision1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMaterialsAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMaterialsAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.StationFax1, System.ComponentModel.ISupportInitialize).BeginInit()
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
            CType(Me.txtFooterTextBelow, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAcceptedByLine, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtApprovedByLine, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAcceptedByLine2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtApprovedByLine2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblShortDesc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblInsertDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblDate1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblDate2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label28, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtInsertDate, Me.txtNetCost, Me.txtComments, Me.txtShortDesc, Me.CFDetailReport, Me.DetailOrderDate1, Me.DetailOrderDate2, Me.txtGrossCost, Me.Field27, Me.Adjustment})
            Me.Detail.Height = 0.34375!
            Me.Detail.Name = "Detail"
            '
            'txtInsertDate
            '
            Me.txtInsertDate.DataField = "DetailOrderDate"
            Me.txtInsertDate.Height = 0.15625!
            Me.txtInsertDate.Left = 2.976!
            Me.txtInsertDate.Name = "txtInsertDate"
            Me.txtInsertDate.OutputFormat = "d"
            Me.txtInsertDate.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.txtInsertDate.Text = Nothing
            Me.txtInsertDate.Top = 0.031!
            Me.txtInsertDate.Width = 0.9!
            '
            'txtNetCost
            '
            Me.txtNetCost.DataField = "TotalCost"
            Me.txtNetCost.Height = 0.15625!
            Me.txtNetCost.Left = 5.676!
            Me.txtNetCost.Name = "txtNetCost"
            Me.txtNetCost.OutputFormat = "#,##0.00"
            Me.txtNetCost.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtNetCost.Text = Nothing
            Me.txtNetCost.Top = 0.031!
            Me.txtNetCost.Width = 0.9!
            '
            'txtComments
            '
            Me.txtComments.CanShrink = True
            Me.txtComments.DataField = "LongDescription"
            Me.txtComments.Height = 0.05208333!
            Me.txtComments.Left = 0.564!
            Me.txtComments.Name = "txtComments"
            Me.txtComments.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtComments.Text = Nothing
            Me.txtComments.Top = 0.208!
            Me.txtComments.Width = 6.936001!
            '
            'txtShortDesc
            '
            Me.txtShortDesc.DataField = "ShortDescription"
            Me.txtShortDesc.DistinctField = ""
            Me.txtShortDesc.Height = 0.15625!
            Me.txtShortDesc.Left = 0.5636666!
            Me.txtShortDesc.Name = "txtShortDesc"
            Me.txtShortDesc.OutputFormat = "#,##0.00"
            Me.txtShortDesc.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
            Me.txtShortDesc.SummaryGroup = ""
            Me.txtShortDesc.Text = Nothing
            Me.txtShortDesc.Top = 0.03125!
            Me.txtShortDesc.Width = 2.412333!
            '
            'CFDetailReport
            '
            Me.CFDetailReport.CloseBorder = False
            Me.CFDetailReport.Height = 0.0625!
            Me.CFDetailReport.Left = 0.564!
            Me.CFDetailReport.Name = "CFDetailReport"
            Me.CFDetailReport.Report = Nothing
            Me.CFDetailReport.Top = 0.281!
            Me.CFDetailReport.Width = 6.0!
            '
            'DetailOrderDate1
            '
            Me.DetailOrderDate1.Height = 0.15625!
            Me.DetailOrderDate1.Left = 3.876!
            Me.DetailOrderDate1.Name = "DetailOrderDate1"
            Me.DetailOrderDate1.OutputFormat = "d"
            Me.DetailOrderDate1.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.DetailOrderDate1.Text = Nothing
            Me.DetailOrderDate1.Top = 0.031!
            Me.DetailOrderDate1.Width = 0.8999996!
            '
            'DetailOrderDate2
            '
            Me.DetailOrderDate2.Height = 0.15625!
            Me.DetailOrderDate2.Left = 4.776!
            Me.DetailOrderDate2.Name = "DetailOrderDate2"
            Me.DetailOrderDate2.OutputFormat = "d"
            Me.DetailOrderDate2.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.DetailOrderDate2.Text = Nothing
            Me.DetailOrderDate2.Top = 0.031!
            Me.DetailOrderDate2.Width = 0.9!
            '
            'txtGrossCost
            '
            Me.txtGrossCost.DataField = "BillableCost"
            Me.txtGrossCost.Height = 0.156!
            Me.txtGrossCost.Left = 6.576!
            Me.txtGrossCost.Name = "txtGrossCost"
            Me.txtGrossCost.OutputFormat = "#,##0.00"
            Me.txtGrossCost.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGrossCost.Text = Nothing
            Me.txtGrossCost.Top = 0.031!
            Me.txtGrossCost.Width = 0.9000001!
            '
            'Field27
            '
            Me.Field27.DataField = "LineNumber"
            Me.Field27.Height = 0.15625!
            Me.Field27.Left = 0.0!
            Me.Field27.Name = "Field27"
            Me.Field27.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.Field27.Text = Nothing
            Me.Field27.Top = 0.03125!
            Me.Field27.Width = 0.2806667!
            '
            'Adjustment
            '
            Me.Adjustment.DataField = "AdjustmentNumber"
            Me.Adjustment.Height = 0.15625!
            Me.Adjustment.Left = 0.2806667!
            Me.Adjustment.Name = "Adjustment"
            Me.Adjustment.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.Adjustment.Text = Nothing
            Me.Adjustment.Top = 0.031!
            Me.Adjustment.Width = 0.2830001!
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
            Me.PageHeader.Height = 0.01041667!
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
            Me.lblPage2.Left = 5.510417!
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
            Me.lblPage4.Left = 6.427001!
            Me.lblPage4.Name = "lblPage4"
            Me.lblPage4.Style = "font-size: 8pt; vertical-align: middle"
            Me.lblPage4.SummaryGroup = "PONumberHeader"
            Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.lblPage4.Text = "m"
            Me.lblPage4.Top = 0.063!
            Me.lblPage4.Width = 0.9375!
            '
            'lblPage1
            '
            Me.lblPage1.Height = 0.125!
            Me.lblPage1.HyperLink = Nothing
            Me.lblPage1.Left = 5.125!
            Me.lblPage1.Name = "lblPage1"
            Me.lblPage1.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
            Me.lblPage1.Text = "Page:"
            Me.lblPage1.Top = 0.0625!
            Me.lblPage1.Width = 0.375!
            '
            'lblPage3
            '
            Me.lblPage3.Height = 0.125!
            Me.lblPage3.HyperLink = Nothing
            Me.lblPage3.Left = 6.24!
            Me.lblPage3.Name = "lblPage3"
            Me.lblPage3.Style = "font-size: 8pt; vertical-align: middle"
            Me.lblPage3.Text = "of"
            Me.lblPage3.Top = 0.083!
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
            Me.PONumberHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.shpOrderInfo, Me.txtCompanyName, Me.txtAddress, Me.Label20, Me.txtPOAddress, Me.Field16, Me.Field2, Me.Field3, Me.Field5, Me.Label1, Me.Label2, Me.Label9, Me.Image1, Me.lblTopLabel, Me.Label25, Me.Field21, Me.Label26, Me.Label29, Me.Revision1, Me.lblMaterialsAddress, Me.txtMaterialsAddress, Me.Line6, Me.txtMaterials, Me.Label30, Me.StationFax1, Me.lblClientName, Me.txtClientName, Me.lblMediaEstimate, Me.txtMediaEstimate, Me.txtDescription, Me.lblDescription})
            Me.PONumberHeader.DataField = "UserKey"
            Me.PONumberHeader.Height = 3.224667!
            Me.PONumberHeader.Name = "PONumberHeader"
            Me.PONumberHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            '
            'shpOrderInfo
            '
            Me.shpOrderInfo.Height = 1.635417!
            Me.shpOrderInfo.Left = 4.437!
            Me.shpOrderInfo.Name = "shpOrderInfo"
            Me.shpOrderInfo.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New System.Nullable(Of Single)(9.999999!), Nothing, Nothing, Nothing, Nothing)
            Me.shpOrderInfo.Top = 1.177083!
            Me.shpOrderInfo.Width = 3.0!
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
            Me.txtPOAddress.Height = 0.8020833!
            Me.txtPOAddress.Left = 0.0!
            Me.txtPOAddress.Name = "txtPOAddress"
            Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtPOAddress.Text = Nothing
            Me.txtPOAddress.Top = 1.5!
            Me.txtPOAddress.Width = 3.3125!
            '
            'Field16
            '
            Me.Field16.CanShrink = True
            Me.Field16.DataField = "VendorName"
            Me.Field16.Height = 0.15625!
            Me.Field16.Left = 0.02083334!
            Me.Field16.Name = "Field16"
            Me.Field16.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field16.Text = Nothing
            Me.Field16.Top = 1.333333!
            Me.Field16.Width = 3.3125!
            '
            'Field2
            '
            Me.Field2.DataField = "PurchaseOrderNumber"
            Me.Field2.Height = 0.1875!
            Me.Field2.Left = 5.5!
            Me.Field2.Name = "Field2"
            Me.Field2.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.Field2.Text = Nothing
            Me.Field2.Top = 1.21875!
            Me.Field2.Width = 1.875!
            '
            'Field3
            '
            Me.Field3.DataField = "PODate"
            Me.Field3.Height = 0.1875!
            Me.Field3.Left = 5.5!
            Me.Field3.Name = "Field3"
            Me.Field3.OutputFormat = "d"
            Me.Field3.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field3.Text = Nothing
            Me.Field3.Top = 1.59375!
            Me.Field3.Width = 1.875!
            '
            'Field5
            '
            Me.Field5.DataField = "OrderedBy"
            Me.Field5.Height = 0.1875!
            Me.Field5.Left = 5.5!
            Me.Field5.Name = "Field5"
            Me.Field5.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field5.Text = Nothing
            Me.Field5.Top = 1.78125!
            Me.Field5.Width = 1.875!
            '
            'Label1
            '
            Me.Label1.Height = 0.1875!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 4.531!
            Me.Label1.Name = "Label1"
            Me.Label1.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Label1.Text = "Order Number"
            Me.Label1.Top = 1.219!
            Me.Label1.Width = 0.8625002!
            '
            'Label2
            '
            Me.Label2.Height = 0.1875!
            Me.Label2.HyperLink = Nothing
            Me.Label2.Left = 4.531!
            Me.Label2.Name = "Label2"
            Me.Label2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label2.Text = "Order Date"
            Me.Label2.Top = 1.594!
            Me.Label2.Width = 0.8625002!
            '
            'Label9
            '
            Me.Label9.Height = 0.1875!
            Me.Label9.HyperLink = Nothing
            Me.Label9.Left = 4.531!
            Me.Label9.Name = "Label9"
            Me.Label9.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label9.Text = "Ordered By"
            Me.Label9.Top = 1.7815!
            Me.Label9.Width = 0.8625002!
            '
            'Image1
            '
            Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.Image1.Height = 1.0!
            Me.Image1.HyperLink = Nothing
            Me.Image1.ImageBytes = Nothing
            Me.Image1.Left = 0.0!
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
            Me.lblTopLabel.Text = "Insertion Order"
            Me.lblTopLabel.Top = 0.0!
            Me.lblTopLabel.Width = 2.21875!
            '
            'Label25
            '
            Me.Label25.DataField = "Publication"
            Me.Label25.Height = 0.1875!
            Me.Label25.HyperLink = Nothing
            Me.Label25.Left = 4.531!
            Me.Label25.Name = "Label25"
            Me.Label25.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label25.Text = "Publication"
            Me.Label25.Top = 1.969!
            Me.Label25.Width = 0.8625002!
            '
            'Field21
            '
            Me.Field21.DataField = "StationName"
            Me.Field21.Height = 0.1875!
            Me.Field21.Left = 5.5!
            Me.Field21.Name = "Field21"
            Me.Field21.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field21.Text = Nothing
            Me.Field21.Top = 1.96875!
            Me.Field21.Width = 1.875!
            '
            'Label26
            '
            Me.Label26.Height = 0.1666667!
            Me.Label26.HyperLink = Nothing
            Me.Label26.Left = 0.0!
            Me.Label26.Name = "Label26"
            Me.Label26.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.Label26.Text = "To:"
            Me.Label26.Top = 1.167!
            Me.Label26.Width = 0.375!
            '
            'Label29
            '
            Me.Label29.Height = 0.1875!
            Me.Label29.HyperLink = Nothing
            Me.Label29.Left = 4.531!
            Me.Label29.Name = "Label29"
            Me.Label29.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label29.Text = "Revision"
            Me.Label29.Top = 2.1565!
            Me.Label29.Width = 0.8625002!
            '
            'Revision1
            '
            Me.Revision1.DataField = "Revision"
            Me.Revision1.Height = 0.1875!
            Me.Revision1.Left = 5.5!
            Me.Revision1.Name = "Revision1"
            Me.Revision1.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Revision1.Text = Nothing
            Me.Revision1.Top = 2.15625!
            Me.Revision1.Width = 1.875!
            '
            'lblMaterialsAddress
            '
            Me.lblMaterialsAddress.Height = 0.1666667!
            Me.lblMaterialsAddress.HyperLink = Nothing
            Me.lblMaterialsAddress.Left = 0.0!
            Me.lblMaterialsAddress.Name = "lblMaterialsAddress"
            Me.lblMaterialsAddress.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.lblMaterialsAddress.Text = "Ship Materials To:"
            Me.lblMaterialsAddress.Top = 2.636!
            Me.lblMaterialsAddress.Width = 1.052083!
            '
            'txtMaterialsAddress
            '
            Me.txtMaterialsAddress.CanShrink = True
            Me.txtMaterialsAddress.Height = 0.1000001!
            Me.txtMaterialsAddress.Left = 0.0!
            Me.txtMaterialsAddress.Name = "txtMaterialsAddress"
            Me.txtMaterialsAddress.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtMaterialsAddress.Text = Nothing
            Me.txtMaterialsAddress.Top = 2.818!
            Me.txtMaterialsAddress.Width = 3.313!
            '
            'Line6
            '
            Me.Line6.Height = 0.0!
            Me.Line6.Left = 0.09375!
            Me.Line6.LineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.Line6.LineWeight = 1.0!
            Me.Line6.Name = "Line6"
            Me.Line6.Top = 2.979167!
            Me.Line6.Width = 7.354167!
            Me.Line6.X1 = 0.09375!
            Me.Line6.X2 = 7.447917!
            Me.Line6.Y1 = 2.979167!
            Me.Line6.Y2 = 2.979167!
            '
            'txtMaterials
            '
            Me.txtMaterials.CanShrink = True
            Me.txtMaterials.Height = 0.0625!
            Me.txtMaterials.Left = 0.0!
            Me.txtMaterials.Name = "txtMaterials"
            Me.txtMaterials.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtMaterials.Text = Nothing
            Me.txtMaterials.Top = 2.9375!
            Me.txtMaterials.Width = 7.3125!
            '
            'Label30
            '
            Me.Label30.Height = 0.1875!
            Me.Label30.HyperLink = Nothing
            Me.Label30.Left = 4.531!
            Me.Label30.Name = "Label30"
            Me.Label30.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label30.Text = "Project"
            Me.Label30.Top = 1.4065!
            Me.Label30.Width = 0.8625002!
            '
            'StationFax1
            '
            Me.StationFax1.DataField = "HeaderProjectNumber"
            Me.StationFax1.Height = 0.1875!
            Me.StationFax1.Left = 5.5!
            Me.StationFax1.Name = "StationFax1"
            Me.StationFax1.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.StationFax1.Text = Nothing
            Me.StationFax1.Top = 1.40625!
            Me.StationFax1.Width = 1.875!
            '
            'lblClientName
            '
            Me.lblClientName.Height = 0.1875!
            Me.lblClientName.HyperLink = Nothing
            Me.lblClientName.Left = 4.5315!
            Me.lblClientName.Name = "lblClientName"
            Me.lblClientName.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.lblClientName.Text = "Client"
            Me.lblClientName.Top = 2.34325!
            Me.lblClientName.Width = 0.8625002!
            '
            'txtClientName
            '
            Me.txtClientName.Height = 0.188!
            Me.txtClientName.Left = 5.499752!
            Me.txtClientName.Name = "txtClientName"
            Me.txtClientName.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtClientName.Text = Nothing
            Me.txtClientName.Top = 2.343!
            Me.txtClientName.Width = 1.875249!
            '
            'lblMediaEstimate
            '
            Me.lblMediaEstimate.Height = 0.1875!
            Me.lblMediaEstimate.HyperLink = Nothing
            Me.lblMediaEstimate.Left = 4.531!
            Me.lblMediaEstimate.Name = "lblMediaEstimate"
            Me.lblMediaEstimate.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.lblMediaEstimate.Text = "Media Estimate"
            Me.lblMediaEstimate.Top = 2.547125!
            Me.lblMediaEstimate.Width = 0.8625002!
            '
            'txtMediaEstimate
            '
            Me.txtMediaEstimate.DataField = "EstimateID"
            Me.txtMediaEstimate.Height = 0.188!
            Me.txtMediaEstimate.Left = 5.5!
            Me.txtMediaEstimate.Name = "txtMediaEstimate"
            Me.txtMediaEstimate.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtMediaEstimate.Text = Nothing
            Me.txtMediaEstimate.Top = 2.546875!
            Me.txtMediaEstimate.Width = 1.875249!
            '
            'txtDescription
            '
            Me.txtDescription.CanShrink = True
            Me.txtDescription.DataField = "Description"
            Me.txtDescription.Height = 0.167!
            Me.txtDescription.Left = 0.728!
            Me.txtDescription.Name = "txtDescription"
            Me.txtDescription.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtDescription.Text = Nothing
            Me.txtDescription.Top = 3.068!
            Me.txtDescription.Width = 6.50025!
            '
            'lblDescription
            '
            Me.lblDescription.Height = 0.1666667!
            Me.lblDescription.HyperLink = Nothing
            Me.lblDescription.Left = 0.0!
            Me.lblDescription.Name = "lblDescription"
            Me.lblDescription.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.lblDescription.Text = "Description:"
            Me.lblDescription.Top = 3.068!
            Me.lblDescription.Width = 0.688!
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
            Me.POHeader.Height = 0.2076389!
            Me.POHeader.KeepTogether = True
            Me.POHeader.Name = "POHeader"
            '
            'CFHeaderReport
            '
            Me.CFHeaderReport.CloseBorder = False
            Me.CFHeaderReport.Height = 0.0625!
            Me.CFHeaderReport.Left = 0.0!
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
            Me.txtHeaderText.Left = 0.0!
            Me.txtHeaderText.Name = "txtHeaderText"
            Me.txtHeaderText.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtHeaderText.Text = Nothing
            Me.txtHeaderText.Top = 0.021!
            Me.txtHeaderText.Width = 7.40625!
            '
            'POFooter
            '
            Me.POFooter.CanShrink = True
            Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblSubTotal, Me.txtTotalGrossCost, Me.txtFooterText, Me.txtAcceptedBy, Me.txtApprovedBy, Me.txtSpecialInstructions, Me.txtTrafficInstructions, Me.lblSpecialInstructions, Me.lblTrafficInstructions, Me.srSpec, Me.txtTotalNetCost, Me.txtFooterTextBelow, Me.srVoucherApplied, Me.txtAcceptedByLine, Me.txtApprovedByLine, Me.txtAcceptedByLine2, Me.txtApprovedByLine2})
            Me.POFooter.Height = 2.0765!
            Me.POFooter.Name = "POFooter"
            '
            'lblSubTotal
            '
            Me.lblSubTotal.Height = 0.1875!
            Me.lblSubTotal.HyperLink = Nothing
            Me.lblSubTotal.Left = 3.944!
            Me.lblSubTotal.Name = "lblSubTotal"
            Me.lblSubTotal.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
            Me.lblSubTotal.Text = "Total"
            Me.lblSubTotal.Top = 0.042!
            Me.lblSubTotal.Width = 1.385417!
            '
            'txtTotalGrossCost
            '
            Me.txtTotalGrossCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalGrossCost.DataField = "BillableCost"
            Me.txtTotalGrossCost.Height = 0.1875!
            Me.txtTotalGrossCost.Left = 6.576!
            Me.txtTotalGrossCost.Name = "txtTotalGrossCost"
            Me.txtTotalGrossCost.OutputFormat = "n"
            Me.txtTotalGrossCost.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
            Me.txtTotalGrossCost.SummaryGroup = "POHeader"
            Me.txtTotalGrossCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalGrossCost.Text = Nothing
            Me.txtTotalGrossCost.Top = 0.042!
            Me.txtTotalGrossCost.Width = 0.8999999!
            '
            'txtFooterText
            '
            Me.txtFooterText.CanShrink = True
            Me.txtFooterText.DataField = "FooterText"
            Me.txtFooterText.Height = 0.05!
            Me.txtFooterText.Left = 0.0!
            Me.txtFooterText.Name = "txtFooterText"
            Me.txtFooterText.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtFooterText.Text = Nothing
            Me.txtFooterText.Top = 0.886!
            Me.txtFooterText.Width = 7.5!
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
            Me.txtAcceptedBy.Height = 0.15625!
            Me.txtAcceptedBy.Left = 0.0!
            Me.txtAcceptedBy.Name = "txtAcceptedBy"
            Me.txtAcceptedBy.Style = "font-size: 8pt; text-align: center"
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
            Me.txtApprovedBy.Height = 0.15625!
            Me.txtApprovedBy.Left = 3.697917!
            Me.txtApprovedBy.Name = "txtApprovedBy"
            Me.txtApprovedBy.Style = "font-size: 8pt; text-align: center"
            Me.txtApprovedBy.Text = "Approved By"
            Me.txtApprovedBy.Top = 1.0!
            Me.txtApprovedBy.Width = 3.53125!
            '
            'txtSpecialInstructions
            '
            Me.txtSpecialInstructions.CanShrink = True
            Me.txtSpecialInstructions.DataField = "SpecialInstructions"
            Me.txtSpecialInstructions.Height = 0.05!
            Me.txtSpecialInstructions.Left = 0.0!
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
            Me.txtTrafficInstructions.Left = 0.0!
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
            Me.lblSpecialInstructions.Left = 0.0!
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
            Me.lblTrafficInstructions.Left = 0.0!
            Me.lblTrafficInstructions.Name = "lblTrafficInstructions"
            Me.lblTrafficInstructions.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.lblTrafficInstructions.Text = "Traffic Instructions:"
            Me.lblTrafficInstructions.Top = 0.6!
            Me.lblTrafficInstructions.Width = 1.28125!
            '
            'srSpec
            '
            Me.srSpec.CloseBorder = False
            Me.srSpec.Height = 0.04200003!
            Me.srSpec.Left = 0.0!
            Me.srSpec.Name = "srSpec"
            Me.srSpec.Report = Nothing
            Me.srSpec.Top = 2.0!
            Me.srSpec.Width = 7.5!
            '
            'txtTotalNetCost
            '
            Me.txtTotalNetCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalNetCost.DataField = "TotalCost"
            Me.txtTotalNetCost.Height = 0.188!
            Me.txtTotalNetCost.Left = 5.676!
            Me.txtTotalNetCost.Name = "txtTotalNetCost"
            Me.txtTotalNetCost.OutputFormat = "n"
            Me.txtTotalNetCost.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
            Me.txtTotalNetCost.SummaryGroup = "POHeader"
            Me.txtTotalNetCost.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalNetCost.Text = Nothing
            Me.txtTotalNetCost.Top = 0.042!
            Me.txtTotalNetCost.Width = 0.9!
            '
            'txtFooterTextBelow
            '
            Me.txtFooterTextBelow.CanShrink = True
            Me.txtFooterTextBelow.DataField = "FooterText"
            Me.txtFooterTextBelow.Height = 0.05!
            Me.txtFooterTextBelow.Left = 0.0!
            Me.txtFooterTextBelow.Name = "txtFooterTextBelow"
            Me.txtFooterTextBelow.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtFooterTextBelow.Text = Nothing
            Me.txtFooterTextBelow.Top = 1.897!
            Me.txtFooterTextBelow.Width = 7.5!
            '
            'srVoucherApplied
            '
            Me.srVoucherApplied.CloseBorder = False
            Me.srVoucherApplied.Height = 0.046!
            Me.srVoucherApplied.Left = 0.5!
            Me.srVoucherApplied.Name = "srVoucherApplied"
            Me.srVoucherApplied.Report = Nothing
            Me.srVoucherApplied.Top = 1.75!
            Me.srVoucherApplied.Width = 6.999999!
            '
            'txtAcceptedByLine
            '
            Me.txtAcceptedByLine.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtAcceptedByLine.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAcceptedByLine.Height = 0.15625!
            Me.txtAcceptedByLine.Left = 0.0!
            Me.txtAcceptedByLine.Name = "txtAcceptedByLine"
            Me.txtAcceptedByLine.Style = "font-size: 9pt; text-align: center"
            Me.txtAcceptedByLine.Text = Nothing
            Me.txtAcceptedByLine.Top = 1.5!
            Me.txtAcceptedByLine.Width = 2.458333!
            '
            'txtApprovedByLine
            '
            Me.txtApprovedByLine.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtApprovedByLine.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtApprovedByLine.Height = 0.15625!
            Me.txtApprovedByLine.Left = 3.698!
            Me.txtApprovedByLine.Name = "txtApprovedByLine"
            Me.txtApprovedByLine.Style = "font-size: 9pt; text-align: center"
            Me.txtApprovedByLine.Text = Nothing
            Me.txtApprovedByLine.Top = 1.5!
            Me.txtApprovedByLine.Width = 2.458333!
            '
            'txtAcceptedByLine2
            '
            Me.txtAcceptedByLine2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtAcceptedByLine2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAcceptedByLine2.Height = 0.15625!
            Me.txtAcceptedByLine2.Left = 2.594!
            Me.txtAcceptedByLine2.Name = "txtAcceptedByLine2"
            Me.txtAcceptedByLine2.Style = "font-size: 9pt; text-align: center"
            Me.txtAcceptedByLine2.Text = Nothing
            Me.txtAcceptedByLine2.Top = 1.5!
            Me.txtAcceptedByLine2.Width = 0.9375!
            '
            'txtApprovedByLine2
            '
            Me.txtApprovedByLine2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtApprovedByLine2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtApprovedByLine2.Height = 0.15625!
            Me.txtApprovedByLine2.Left = 6.291!
            Me.txtApprovedByLine2.Name = "txtApprovedByLine2"
            Me.txtApprovedByLine2.Style = "font-size: 9pt; text-align: center"
            Me.txtApprovedByLine2.Text = Nothing
            Me.txtApprovedByLine2.Top = 1.5!
            Me.txtApprovedByLine2.Width = 0.9375!
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblShortDesc, Me.lblGrossAmount, Me.lblInsertDate, Me.lblDate1, Me.lblDate2, Me.lblNetAmount, Me.Label27, Me.Label3})
            Me.GroupHeader1.DataField = "PurchaseOrderKey"
            Me.GroupHeader1.Height = 0.2076389!
            Me.GroupHeader1.Name = "GroupHeader1"
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
            '
            'lblShortDesc
            '
            Me.lblShortDesc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblShortDesc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblShortDesc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblShortDesc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblShortDesc.DataField = ""
            Me.lblShortDesc.Height = 0.1875!
            Me.lblShortDesc.HyperLink = Nothing
            Me.lblShortDesc.Left = 0.5636666!
            Me.lblShortDesc.Name = "lblShortDesc"
            Me.lblShortDesc.Style = "background-color: White; color: Black; font-size: 8pt; vertical-align: middle; d" & _
                "do-char-set: 1"
            Me.lblShortDesc.Text = " Ad# / Caption"
            Me.lblShortDesc.Top = 0.0!
            Me.lblShortDesc.Width = 2.412!
            '
            'lblGrossAmount
            '
            Me.lblGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossAmount.DataField = ""
            Me.lblGrossAmount.Height = 0.1875!
            Me.lblGrossAmount.HyperLink = Nothing
            Me.lblGrossAmount.Left = 6.576!
            Me.lblGrossAmount.Name = "lblGrossAmount"
            Me.lblGrossAmount.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 10, 0)
            Me.lblGrossAmount.Style = "background-color: White; color: Black; font-size: 8pt; text-align: right; text-j" & _
                "ustify: auto; vertical-align: middle; ddo-char-set: 1"
            Me.lblGrossAmount.Text = ""
            Me.lblGrossAmount.Top = 0.0!
            Me.lblGrossAmount.Width = 0.9!
            '
            'lblInsertDate
            '
            Me.lblInsertDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInsertDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInsertDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInsertDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInsertDate.DataField = ""
            Me.lblInsertDate.Height = 0.1875!
            Me.lblInsertDate.HyperLink = Nothing
            Me.lblInsertDate.Left = 2.976!
            Me.lblInsertDate.Name = "lblInsertDate"
            Me.lblInsertDate.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.lblInsertDate.Text = "Insert Date"
            Me.lblInsertDate.Top = 0.0!
            Me.lblInsertDate.Width = 0.9!
            '
            'lblDate1
            '
            Me.lblDate1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate1.Height = 0.1875!
            Me.lblDate1.HyperLink = Nothing
            Me.lblDate1.Left = 3.876!
            Me.lblDate1.Name = "lblDate1"
            Me.lblDate1.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.lblDate1.Text = ""
            Me.lblDate1.Top = 0.0!
            Me.lblDate1.Width = 0.9!
            '
            'lblDate2
            '
            Me.lblDate2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate2.Height = 0.1875!
            Me.lblDate2.HyperLink = Nothing
            Me.lblDate2.Left = 4.776!
            Me.lblDate2.Name = "lblDate2"
            Me.lblDate2.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.lblDate2.Text = ""
            Me.lblDate2.Top = 0.0!
            Me.lblDate2.Width = 0.9!
            '
            'lblNetAmount
            '
            Me.lblNetAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetAmount.Height = 0.1875!
            Me.lblNetAmount.HyperLink = Nothing
            Me.lblNetAmount.Left = 5.676!
            Me.lblNetAmount.Name = "lblNetAmount"
            Me.lblNetAmount.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.lblNetAmount.Text = ""
            Me.lblNetAmount.Top = 0.0!
            Me.lblNetAmount.Width = 0.9!
            '
            'Label27
            '
            Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Height = 0.1875!
            Me.Label27.HyperLink = Nothing
            Me.Label27.Left = 0.0!
            Me.Label27.Name = "Label27"
            Me.Label27.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label27.Text = "Line"
            Me.Label27.Top = 0.0!
            Me.Label27.Width = 0.2806667!
            '
            'Label3
            '
            Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label3.Height = 0.1875!
            Me.Label3.HyperLink = Nothing
            Me.Label3.Left = 0.2806667!
            Me.Label3.Name = "Label3"
            Me.Label3.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label3.Text = "Adj"
            Me.Label3.Top = 0.0!
            Me.Label3.Width = 0.2830001!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Height = 0.0!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'GroupHeader2
            '
            Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label28})
            Me.GroupHeader2.Height = 1.229167!
            Me.GroupHeader2.Name = "GroupHeader2"
            Me.GroupHeader2.UnderlayNext = True
            '
            'Label28
            '
            Me.Label28.Height = 1.229167!
            Me.Label28.HyperLink = Nothing
            Me.Label28.Left = 0.333!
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
            'rptInsertionOrder
            '
            OleDBDataSource1.ConnectionString = ""
            OleDBDataSource1.SQL = ""
            Me.DataSource = OleDBDataSource1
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
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                        "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & _
                        "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                        "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtInsertDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtShortDesc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.DetailOrderDate1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.DetailOrderDate2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossCost, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.Label29, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Revision1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMaterialsAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMaterialsAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.StationFax1, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.txtFooterTextBelow, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAcceptedByLine, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtApprovedByLine, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAcceptedByLine2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtApprovedByLine2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblShortDesc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblInsertDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblDate1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblDate2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label28, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

#End Region

        ''' <summary>
        ''' Builds every section and control through InitializeComponent, then loads the translation
        ''' table whose keys match those control names.
        ''' </summary>
        Sub New()
            MyBase.New()

            'This call is required by the ActiveReports Designer
            InitializeComponent()
            ' The table is keyed by control name, so it is loaded after InitializeComponent has
            ' created those controls. The S_35942 and S_35943 entries carry the string keys used
            ' by the localize calls in GroupHeader1_Format.
            loadLanguage("{'txtClientName':{},'txtMaterialsAddress':{},'Field3':{},'lblTopLabel':{'FR':'Ordre d’insertion','stringKey':34225,'text':'Insertion Order','ES':'Orden de inserción','DE':'Einfügereihenfolge'},'txtFooterText':{},'txtTrafficInstructions':{},'StationFax1':{},'S_35942':{'text':'Net Cost','DE':'Nettokosten','stringKey':35942,'ES':'Coste neto','FR':'Coût net'},'Field5':{},'Revision1':{},'lblPage4':{'FR':'M','stringKey':34229,'text':'m','ES':'M','DE':'M'},'txtAcceptedBy':{'FR':'Accepté par','stringKey':34227,'text':'Accepted By','ES':'Aceptado por','DE':'Akzeptiert von'},'lblPage2':{'FR':'#','stringKey':34228,'text':'#','ES':'#','DE':'#'},'txtCompanyName':{},'txtApprovedBy':{'FR':'Approuvé par','stringKey':34226,'text':'Approved By','ES':'Aprobado por','DE':'Genehmigt von'},'txtInsertDate':{},'txtMediaEstimate':{},'txtComments':{},'txtSpecialInstructions':{},'txtMaterials':{},'DetailOrderDate1':{},'txtGrossCost':{},'txtPOAddress':{},'ShortDesc':{},'DetailOrderDate2':{},'txtNetCost':{},'Field21':{},'Field16':{},'txtDescription':{},'txtTotalNetCost':{},'txtAddress':{},'S_35943':{'text':'Gross Cost','DE':'Bruttokosten','stringKey':35943,'ES':'Costo bruto','FR':'Coût brut'},'Field2':{},'txtHeaderText':{},'txtTotalGrossCost':{}}")
        End Sub
        ''' <summary>
        ''' Runs once per run, before any section formats. Layout changes made here therefore apply
        ''' to every page and group.
        ''' </summary>
        Private Sub rptInsertionOrder_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            If Me.msGLCompanyLogo.Length > 0 Then
                ' msGLCompanyLogo starts as String.Empty, which takes the else branch, so the logo
                ' is set only when the caller supplies a value.
                setLogo(Image1, Me.msGLCompanyLogo)
            Else
                setLogo(Image1, "")
            End If

            ' A fresh snapshot holder for each run, so no saved row carries over from an earlier
            ' run.
            moPrevFields = New GALTEVIO.Reports.Framework.PrevReportFields()
            ' Runs before the date-column layout below, so it works on the designer layout.
            If mbRemoveCurrencyFormats Then
                removeCurrencyFormats(Me)
            End If
            Dim lPaddApplied As Single
            ' Measured before any width or position changes below. With the designer widths,
            ' 0.8999996 rounds to 0.9, so the sum is 0.9 + 0.9 = 1.8.
            lPaddApplied = Math.Round(Me.DetailOrderDate1.Width, 3) + Math.Round(DetailOrderDate2.Width, 3)
            ' Each date heading and its detail cell share one flag, so a hidden column never
            ' leaves a heading over blank cells.
            lblDate1.Visible = If(miIOHideSpaceClose = 0, True, False)
            DetailOrderDate1.Visible = If(miIOHideSpaceClose = 0, True, False)
            lblDate2.Visible = If(miIOHideMaterialsDue = 0, True, False)
            DetailOrderDate2.Visible = If(miIOHideMaterialsDue = 0, True, False)
            ' With both date columns hidden, the description grows by 1.8. Insert Date moves from
            ' 2.976 to 4.776, which puts it directly against the net column at 5.676.
            If (miIOHideSpaceClose = 1) And (miIOHideMaterialsDue = 1) Then
                ' Headings and cells widen by the same 1.8, so the description heading stays
                ' aligned with its column. Example: 2.412 becomes 4.212.
                lblShortDesc.Width = lblShortDesc.Width + lPaddApplied
                txtShortDesc.Width = txtShortDesc.Width + lPaddApplied
                lblInsertDate.Left = lblInsertDate.Left + lPaddApplied
                txtInsertDate.Left = txtInsertDate.Left + lPaddApplied
            End If
            ' Only the space/close column is hidden, so the description text box takes over its
            ' 0.9 width.
            If (miIOHideSpaceClose = 1) And (miIOHideMaterialsDue = 0) Then
                txtShortDesc.Width = txtShortDesc.Width + DetailOrderDate1.Width
                lblShortDesc.Width = txtShortDesc.Width + DetailOrderDate1.Width
                lblInsertDate.Left = lblInsertDate.Left + lPaddApplied
                txtInsertDate.Left = txtInsertDate.Left + lPaddApplied
            End If

            ' Only the materials-due column is hidden, so the description text box takes over that
            ' column's 0.9 width.
            If (miIOHideMaterialsDue = 1) And (miIOHideSpaceClose = 0) Then
                txtShortDesc.Width = txtShortDesc.Width + DetailOrderDate2.Width
                lblShortDesc.Width = txtShortDesc.Width + DetailOrderDate2.Width
                lblInsertDate.Left = lblInsertDate.Left + lPaddApplied
                txtInsertDate.Left = txtInsertDate.Left + lPaddApplied


            End If
        End Sub

        ''' <summary>
        ''' Runs for every line. A new custom-field subreport is built per row from the key read in
        ''' FetchData, so each line costs one query when the key is set.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            ' A new subreport instance is made for every line, because the subreport control would
            ' otherwise keep the previous line's report.
            Dim orptDetailCF As New GALTEVIO.Modules.Reports.SourceFiles.rptDetailCF
            Dim CFData As DataView
            ' The key is the one the latest FetchData read, so each line shows its own custom
            ' fields or hides the subreport.
            If mlDetailCustomFieldKey > 0 Then
                CFData = GetCF(mlDetailCustomFieldKey)
                orptDetailCF.DataSource = CFData
                CFDetailReport.Report = orptDetailCF
                CFDetailReport.Visible = True
            Else
                CFDetailReport.Visible = False
            End If
            ' miDisplayMode comes from the UserKey header, which formats before any detail line of
            ' the group.
            Select Case miDisplayMode
                ' Net moves into the rightmost (gross) position so the amount stays flush with the
                ' right edge. The heading set in GroupHeader1_Format names that position "Net
                ' Cost".
                Case 1  'net only order
                    ' Example: the net amount moves from 5.676 to 6.576, the gross column's left
                    ' edge.
                    txtNetCost.Left = txtGrossCost.Left
                    txtGrossCost.Visible = False
                Case 2  'gross only order
                    ' Mode 2 keeps gross in its own rightmost column at 6.576 and only hides net.
                    txtNetCost.Visible = False
                ' Any value other than 1 or 2 leaves both amount columns as laid out.
                Case 3  'net/gross
                    'do nothing
            End Select

        End Sub

        ''' <summary>
        ''' Fills the To, From, shipping, client and estimate blocks for a UserKey group. It runs
        ''' for the group and for its per-page repeats, except while the footer flag is set.
        ''' </summary>
        Private Sub PONumberHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberHeader.Format
            'There's a bug in DDReports regarding the 2nd header with repeat on page not printing.  It shows up in the footer.
            'so, when that is going on, we need to bypass the header.
            If mbFooterInProcess Then
                Exit Sub
            End If

            ' Any exception skips the rest of this block without notice. Controls not yet reached
            ' keep the text and visibility they had from the previous group.
            Try
                ' Later steps and the PO footer read PurchaseOrderKey and the address fields from
                ' this saved row.
                moPrevFields.SaveRow(Fields)
                ' A null display mode falls back to net only.
                miDisplayMode = OverrideNull(moPrevFields("OrderDisplayMode"), 1)

                ' The To block is built in layers: the vendor address first, then a contact line
                ' in front, then phone and fax at the end.
                txtPOAddress.Text = formatAddress(OverrideNull(moPrevFields("Address1")), OverrideNull(moPrevFields("Address2")), OverrideNull(moPrevFields("Address3")), OverrideNull(moPrevFields("City")), OverrideNull(moPrevFields("State")), OverrideNull(moPrevFields("PostalCode")), OverrideNull(moPrevFields("Country")))

                ' The media contact name is used only when a restrictUserKey is set; otherwise the
                ' station contact is used, if present.
                If OverrideNull(moPrevFields("MediaContactName")).Length > 0 And restrictUserKey.Length > 0 Then
                    ' The contact line is put in front of the address, so it prints as the first
                    ' line under the vendor name.
                    txtPOAddress.Text = moPrevFields("MediaContactName") & vbCrLf & txtPOAddress.Text
                Else
                    If OverrideNull(moPrevFields("Contact")).Length > 0 Then
                        txtPOAddress.Text = moPrevFields("Contact") & vbCrLf & txtPOAddress.Text
                    End If
                End If
                ' Phone and fax go after the contact and address lines. Values that are blank
                ' after trimming are left out.
                txtPOAddress.Text = FormatPhoneFax(txtPOAddress.Text, OverrideNull(moPrevFields("StationPhone")).Trim, OverrideNull(moPrevFields("StationFax")).Trim)
                ' The From block uses the C-prefixed company fields and, unlike the To block, has
                ' no contact line.
                txtAddress.Text = formatAddress(OverrideNull(moPrevFields("CAddress1")), OverrideNull(moPrevFields("CAddress2")), OverrideNull(moPrevFields("CAddress3")), OverrideNull(moPrevFields("CCity")), OverrideNull(moPrevFields("CState")), OverrideNull(moPrevFields("CPostalCode")), OverrideNull(moPrevFields("CCountry")))
                txtAddress.Text = FormatPhoneFax(txtAddress.Text, OverrideNull(moPrevFields("CPhone")).Trim, OverrideNull(moPrevFields("CFax")).Trim)
                ' txtDescription is bound to Description, so it holds the current row's text here.
                ' The label is hidden when that text is empty, so no bare label prints.
                If Len(txtDescription.Text) > 0 Then
                    lblDescription.Visible = True
                Else
                    lblDescription.Visible = False
                End If

                ' A null PrintMaterialsInfo counts as 0 and hides the shipping block.
                If OverrideNull(moPrevFields("PrintMaterialsInfo"), 0) = 1 Then
                    lblMaterialsAddress.Visible = True
                    txtMaterialsAddress.Visible = True
                    ' The shipping address takes the M-prefixed fields. Its phone and fax are
                    ' appended after the materials text is handled.
                    txtMaterialsAddress.Text = formatAddress(OverrideNull(moPrevFields("MAddress1")), OverrideNull(moPrevFields("MAddress2")), OverrideNull(moPrevFields("MAddress3")), OverrideNull(moPrevFields("MCity")), OverrideNull(moPrevFields("MState")), OverrideNull(moPrevFields("MPostalCode")), OverrideNull(moPrevFields("MCountry")))
                    ' The materials text shows only when non-empty after null handling. Otherwise
                    ' the box is hidden, so it takes no space.
                    If OverrideNull(moPrevFields("MMaterials")).Length > 0 Then
                        txtMaterials.Text = moPrevFields("MMaterials")
                        txtMaterials.Visible = True
                    Else
                        txtMaterials.Visible = False
                    End If
                    ' The same FormatPhoneFax rule applies here: blank phone or fax values add no
                    ' line.
                    txtMaterialsAddress.Text = FormatPhoneFax(txtMaterialsAddress.Text, OverrideNull(moPrevFields("MPhone")).Trim, OverrideNull(moPrevFields("MFax")).Trim)
                Else
                    lblMaterialsAddress.Visible = False
                    txtMaterialsAddress.Visible = False
                End If

                'if printclientonorder flag is set, get the client to put in the header along with the company media user name.
                If OverrideNull(moPrevFields("PrintClientOnOrder"), 1) = 1 Then
                    ' The DAL object is shared across headers, so earlier parameters are removed
                    ' before this one is added.
                    d.RemoveParameters(False)
                    ' The key comes from the saved row, so the client matches the order whose
                    ' header is printing.
                    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, moPrevFields("PurchaseOrderKey"), 0, 0)
                    ' Runs once per header format, including repeated headers, so each page repeat
                    ' makes one more call.
                    row = d.ExecuteDataRow("sptPurchaseOrderGetClient")

                    ' When no client row comes back, txtClientName is not assigned here.
                    If Not IsNothing(row) Then
                        txtClientName.Text = OverrideNull(row("CompanyName"))
                    End If
                Else
                    lblClientName.Visible = False
                    txtClientName.Visible = False
                End If

            Catch ex As Exception

            End Try
            ' Kept in its own Try so estimate visibility is still set when the block above stops
            ' early.
            Try
                ' This reads the saved row, so a repeated header shows the estimate of the group's
                ' opening row.
                If OverrideNull(moPrevFields("EstimateID")).Length = 0 Then
                    lblMediaEstimate.Visible = False
                    txtMediaEstimate.Visible = False
                Else
                    lblMediaEstimate.Visible = True
                    txtMediaEstimate.Visible = True
                End If
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Appends optional "Ph:" and "Fax:" lines. Both arguments must be non-Nothing because
        ''' Length is read. Example: block "A", phone "P", fax "" gives "A" + newline + "Ph: P".
        ''' </summary>
        Private Function FormatPhoneFax(ByVal addrBlock As String, ByVal phone As String, ByVal fax As String) As String
            If phone.Length > 0 Then
                addrBlock &= vbNewLine & "Ph: " & phone
            End If
            ' Fax is appended after phone. With both set, the block ends with the Ph line and then
            ' the Fax line.
            If fax.Length > 0 Then
                addrBlock &= vbNewLine & "Fax: " & fax
            End If
            Return addrBlock
        End Function
        ''' <summary>
        ''' Runs once per PurchaseOrderKey group. It sets the header custom fields, the watermark
        ''' and the signature boxes.
        ''' </summary>
        Private Sub POHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POHeader.Format
            ' Built before the key test, but it is attached to CFHeaderReport only when the key is
            ' above 0.
            Dim orptDetailCF As New GALTEVIO.Modules.Reports.SourceFiles.rptDetailCF
            Dim CFData As DataView
            Try
                ' The key comes from the most recent FetchData, which ran for the row that opens
                ' this PurchaseOrderKey group.
                If mlHeaderCustomFieldKey > 0 Then
                    CFData = GetCF(mlHeaderCustomFieldKey)
                    orptDetailCF.DataSource = CFData
                    CFHeaderReport.Report = orptDetailCF
                    CFHeaderReport.Visible = True
                Else
                    CFHeaderReport.Visible = False
                End If

                ' GroupHeader2 underlays the next section, so the watermark prints beneath the
                ' column headings and lines instead of taking its own space.
                If iStatus < 4 Then
                    ' Set per PO group, so one report run can mix approved and unapproved orders,
                    ' each with its own watermark state.
                    GroupHeader2.Visible = True
                Else
                    GroupHeader2.Visible = False
                End If
                ' The box and both signature lines for one party share a single flag, so they show
                ' or hide together.
                txtAcceptedBy.Visible = If(miIOHideAcceptedBy = 0, True, False)
                txtApprovedBy.Visible = If(miIOHideApprovedBy = 0, True, False)
                txtAcceptedByLine.Visible = If(miIOHideAcceptedBy = 0, True, False)
                txtAcceptedByLine2.Visible = If(miIOHideAcceptedBy = 0, True, False)
                txtApprovedByLine.Visible = If(miIOHideApprovedBy = 0, True, False)
                txtApprovedByLine2.Visible = If(miIOHideApprovedBy = 0, True, False)


            Catch ex As Exception

            End Try


        End Sub
        ''' <summary>
        ''' A new DAL object per call, so parameters from other queries never mix in. It runs once
        ''' per PO header and once per detail line whenever a key is set.
        ''' </summary>
        Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
            ' A fresh DAL per call keeps each query's parameters separate from the shared d object
            ' used for client lookups.
            Dim oData As New GALTEVIO.Framework.DAL
            oData.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
            oData.AddParameter("@PrintMode", 1, 0, 0)
            Return oData.ExecuteDataView("spCF_GetFieldData")

        End Function

        ''' <summary>
        ''' Runs for every fetched row, so the status and both custom-field keys always reflect the
        ''' latest row. Null keys become 0, which hides the subreports.
        ''' </summary>
        Private Sub rptPurchaseOrder_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
            ' Each fetch overwrites all three values, so the handlers see whatever the most recent
            ' fetch read. A null status becomes 1, which prints the watermark.
            iStatus = OverrideNull(Fields("Status").Value, 1)
            mlDetailCustomFieldKey = OverrideNull(Fields("DetailCustomFieldKey").Value, 0)
            mlHeaderCustomFieldKey = OverrideNull(Fields("CustomFieldKey").Value, 0)

        End Sub

        ''' <summary>
        ''' Formats once per PurchaseOrderKey group, after its last detail line. It arranges the
        ''' totals, instructions, footer text and the two subreports.
        ''' </summary>
        Private Sub POFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POFooter.Format
            ' Set before any other footer work so that a repeated PONumberHeader formatted during
            ' this footer is bypassed. It is cleared in PONumberFooter_AfterPrint.
            mbFooterInProcess = True
            ' Both instruction boxes are bound fields, so each label follows whether its box has
            ' text and no empty heading is printed.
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

            ' Both totals are subtotals over the POHeader group: TotalCost for net and
            ' BillableCost for gross. The mode layout matches the detail lines above.
            Select Case miDisplayMode
                Case 1  'net only order
                    ' The Total label moves right by one amount-column width, 0.9, because one of
                    ' the two total columns is hidden.
                    lblSubTotal.Left = lblSubTotal.Left + txtTotalNetCost.Width
                    txtTotalNetCost.Left = txtTotalGrossCost.Left
                    txtTotalGrossCost.Visible = False
                Case 2  'gross only order
                    ' Example: the Total label moves from 3.944 to 4.844. Its right edge moves
                    ' from about 5.33 to about 6.23, just left of the gross total at 6.576.
                    lblSubTotal.Left = lblSubTotal.Left + txtTotalNetCost.Width
                    txtTotalNetCost.Visible = False
                Case 3  'net/gross
                    'do nothing
            End Select

            ' The same FooterText field is placed twice: above the signature boxes at 0.886 and
            ' below them at 1.897. Only one copy is shown.
            If poFooterBelowSignature Then
                ' Only one copy prints, so FooterText never appears twice on an order.
                txtFooterTextBelow.Visible = True
                txtFooterText.Visible = False
            Else
                txtFooterTextBelow.Visible = False
                txtFooterText.Visible = True
            End If

            'spec sheet...
            Dim orptSpecSheet As New GALTEVIO.Modules.Reports.SourceFiles.rptSpecSheetSub
            ' A separate DAL instance keeps the spec-sheet parameters apart from the shared
            ' client-lookup object.
            Dim oData As New GALTEVIO.Framework.DAL
            Dim SpecSheetData As DataView
            Dim orptVoucherApplied As rptPurchaseOrderVoucherApplied
            Dim VoucherAppliedData As DataView
            Try
                ' The instance is new, so clearing here starts from an empty parameter list.
                oData.RemoveParameters(False)
                ' A null key becomes 0. "IO" selects spec sheets linked to insertion orders.
                oData.AddParameter("@EntityKey", OverrideNull(moPrevFields("PurchaseOrderKey"), 0), 0, 0)
                oData.AddParameter("@Entity", "IO", 0, 0)
                SpecSheetData = oData.ExecuteDataView("spRptSpecSheetLinkList")


                ' The spec-sheet subreport appears only when the DAL reports Populated. Any query
                ' error is swallowed and leaves srSpec as it was.
                If oData.Populated Then
                    ' The subreport is detached before the new report is attached, so the previous
                    ' order's spec sheet is not reused.
                    srSpec.Report = Nothing
                    orptSpecSheet.DataSource = SpecSheetData
                    srSpec.Report = orptSpecSheet
                    srSpec.Visible = True
                Else
                    srSpec.Visible = False
                End If
            Catch ex As Exception

            End Try

            ' Example: with a currency ID "EUR", the label reads "Total (EUR)".
            If msForeignCurrencyID.Length > 0 Then
                lblSubTotal.Text &= " (" & msForeignCurrencyID & ")"
            End If
            orptVoucherApplied = New rptPurchaseOrderVoucherApplied
            If (mbHasAppliedVoucher = True) And (miIOShowVendorInvoices = 1) Then
                ' The key is read from the current Fields, not from the saved row, and is passed
                ' to GetPOVoucherList for the voucher rows.
                VoucherAppliedData = GetPOVoucherList(Me.Fields("PurchaseOrderKey").Value)
                orptVoucherApplied.DataSource = VoucherAppliedData
                ' The font size and label text are set before the report is attached, so the
                ' subreport uses them from its first format.
                orptVoucherApplied.ConfigurableFontSize = "8pt"
                orptVoucherApplied.netOpenText = "Net Open Amount Insertion Order"
                ' The amount passed is the PO total less sales tax, with nulls as 0. Example:
                ' 1,000.00 total and 80.00 tax pass 920.00.
                orptVoucherApplied.mlPurchaseOrderTotal = CDec(OverrideNull(Fields("PurchaseOrderTotal").Value, 0, 2) - OverrideNull(Fields("SalesTaxAmount").Value, 0, 2))
                srVoucherApplied.Report = orptVoucherApplied
                srVoucherApplied.Visible = True
            Else
                srVoucherApplied.Visible = False
            End If
        End Sub
        ''' <summary>
        ''' Returns the voucher rows for one order through a fresh DAL. Its only caller is the PO
        ''' footer, when vendor invoices are to print.
        ''' </summary>
        Private Function GetPOVoucherList(ByVal lPurchaseOrderKey As Long) As DataView
            Dim oData As New GALTEVIO.Framework.DAL
            oData.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey, 0, 0)
            Return oData.ExecuteDataView("sptPurchaseOrderGetVoucherList")

        End Function
        ''' <summary>
        ''' Clearing the flag here lets the next UserKey group's header format normally.
        ''' </summary>
        Private Sub PONumberFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberFooter.AfterPrint
            mbFooterInProcess = False
        End Sub

        ''' <summary>
        ''' Column headings repeat on every page. In modes 1 and 2 the border between the two amount
        ''' headings is removed so they read as one cell over the rightmost column.
        ''' </summary>
        Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
            ' Runs on every page of a PO group, so the headings always follow the mode the UserKey
            ' header set.
            Select Case miDisplayMode
                Case 1  'net only order
                    ' The left amount heading is blanked, so only the rightmost cell carries a
                    ' title in the single-amount modes.
                    lblNetAmount.Text = ""
                    lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    lblGrossAmount.Text = localize("|35942|Net Cost|")
                Case 2  'gross only order
                    lblNetAmount.Text = ""
                    lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                    lblGrossAmount.Text = localize("|35943|Gross Cost|")
                ' Borders are set back to solid because the same controls keep the changes made
                ' for an earlier net-only or gross-only group.
                Case 3  'net/gross
                    lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

                    lblNetAmount.Text = localize("|35942|Net Cost|")
                    lblGrossAmount.Text = localize("|35943|Gross Cost|")
            End Select
        End Sub



    End Class


End Namespace
