' Defines a landscape report layout that lists order lines with their net and gross ordered,
' invoiced and difference amounts, plus plan, date and account-manager columns. The lines are
' nested inside three groups, and each group closes with its own subtotals. InitializeComponent
' creates every control, sets its binding, position and format, and then adds the sections. The
' sections go in a fixed nesting order: the page header, then group headers 1 to 3, then the
' detail, then group footers 3 to 1, and finally the page and report footers. Grand totals and the
' page count come from summary settings, not from code.
#Region " Namespaces "
Imports GALTEVIO.Framework

Imports System.Data.SqlClient
Imports System.Text

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Word
Imports GrapeCity.ActiveReports.Export.Html
Imports GrapeCity.ActiveReports.Export.Excel

#End Region

Namespace Reports.StandardReports
    Partial Public Class rptMediaDiscrpency
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Windows Form Designer generated code "

        ''' <summary>
        ''' Bound to PurchaseOrderNumber at the left edge. Together with the line column (0.855 +
        ''' 0.345), it ends at 1.2, which is exactly where the name column starts.
        ''' </summary>
        Private WithEvents txtPurchaseOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Fixed to one unwrapped line, so long text is cut off rather than pushing down the
        ''' wrapping name text below it.
        ''' </summary>
        Private WithEvents txtShortDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Sits under txtShortDescription in the same column and word-wraps, so it is the detail's
        ''' only growing control.
        ''' </summary>
        Private WithEvents txtNameDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Detail amounts use the "n" format, which adds group separators and two decimals; for
        ''' example, 1234.5 prints as "1,234.50" under an en-US culture.
        ''' </summary>
        Private WithEvents txtNetOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Printed straight from the NetDifference field, so the report never subtracts invoiced
        ''' from ordered itself.
        ''' </summary>
        Private WithEvents txtNetDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtNetInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' No DataField is bound and Text starts as Nothing, so this vendor-invoice cell stays
        ''' blank unless code fills it while the report runs.
        ''' </summary>
        Private WithEvents txtNetInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Like txtNetInvoices, this client-invoice cell has no binding and prints blank unless
        ''' filled at run time.
        ''' </summary>
        Private WithEvents txtGrossInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Bound to the LineAdjustment field, not a field named for the line number, so the "Line
        ''' #" column shows that value.
        ''' </summary>
        Private WithEvents txtLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' The "d" format shows FlightStartDate as a short date with no time part.
        ''' </summary>
        Private WithEvents txtStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' The grand totals sum the same row fields as the detail. The difference totals add up
        ''' each row's difference rather than subtracting the two column totals.
        ''' </summary>
        Private WithEvents txtGTNetOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGTNetInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGTNetDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGTGrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Fixed "Totals" caption printed beside the grand totals.
        ''' </summary>
        Private WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGTGrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGTGrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Fixed title at Top 0.23, just below the 0.2-high company-name row.
        ''' </summary>
        Private WithEvents lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Unbound and able to shrink, so the page header closes up when no condition text is set.
        ''' </summary>
        Private WithEvents txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Column captions sit at Top about 0.817, under the Net/Gross band captions at 0.65. Each
        ''' caption's Left and Width match its detail and total cells, so moving a column means
        ''' moving all of them.
        ''' </summary>
        Private WithEvents lblNetOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblNetInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Unbound, so it prints empty unless a company name is assigned at run time.
        ''' </summary>
        Private WithEvents txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblNetDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Spans 5.21 + 3.176 = 8.386, covering Ordered, Invoiced, Difference and Vendor Inv., and
        ''' ends where the Gross band begins.
        ''' </summary>
        Private WithEvents lblNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblGrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblGrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblGrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Spans 8.386 + 3.158 = 11.544, which reaches the right edge of the Client Inv. column
        ''' (10.828 + 0.716).
        ''' </summary>
        Private WithEvents lblGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblNetInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblGrossInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' PageCount with SummaryRunning.All counts up page by page, so this shows the current page
        ''' number.
        ''' </summary>
        Private WithEvents txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' PageCount without a running setting gives the total, which fills the "Of" part of the
        ''' footer.
        ''' </summary>
        Private WithEvents txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Placed left of txtPageNumber, with Label19 placed between the two page fields, so the
        ''' footer reads "Page: n Of m".
        ''' </summary>
        Private WithEvents Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
        ''' <summary>
        ''' Unbound, so the print date appears only if it is set at run time.
        ''' </summary>
        Private WithEvents txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Starts with Text set to Nothing and has no DataField, so the header line stays blank
        ''' unless it is filled at run time. GroupKeepTogether.FirstDetail keeps this header on the
        ''' same page as its first detail row.
        ''' </summary>
        Private WithEvents txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' SubTotal with SummaryRunning.Group and SummaryGroup "GroupHeader1" restarts at each
        ''' group-1 break. For example, two rows of 100 and 250 print 350 here, and the next group
        ''' then counts up from zero.
        ''' </summary>
        Private WithEvents txtGF1NetOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF1NetInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF1NetDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF1GrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF1GrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF1GrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Group 2 sits inside group 1 because GroupHeader2 is added after GroupHeader1, so it
        ''' breaks more often.
        ''' </summary>
        Private WithEvents txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Restarts with each GroupHeader2 break. Because GroupFooter2 is added between
        ''' GroupFooter3 and GroupFooter1, these subtotals print after the innermost group's
        ''' subtotals and before group 1's.
        ''' </summary>
        Private WithEvents txtGF2NetOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF2NetInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF2NetDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF2GrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF2GrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF2GrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox

        'NOTE: The following procedure is required by the ActiveReports Designer
        'It can be modified using the ActiveReports Designer.
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptMediaDiscrpency))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtPurchaseOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtShortDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtNameDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtNetOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtNetDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtNetInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtNetInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrossInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtAcctMgr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
            Me.txtGTNetOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGTNetInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGTNetDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGTGrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGTGrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGTGrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblNetOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblNetInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblNetDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblGrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblGrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblGrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblNetInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblGrossInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.txtGF1NetOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF1NetInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF1NetDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF1GrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF1GrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF1GrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrp1NetInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrp1GrsInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.txtGF2NetOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF2NetInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF2NetDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF2GrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF2GrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF2GrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrp2NetInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrp2GrsInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.txtGF3NetOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF3NetInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF3NetDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF3GrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF3GrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGF3GrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrp3NetInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGrp3GrsInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            CType(Me.txtPurchaseOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtShortDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNameDetail, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAcctMgr, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTNetOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTNetInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTNetDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTGrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTGrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTGrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblNetOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblNetInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblNetDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblNet, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGross, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblNetInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGrossInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1NetOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1NetInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1NetDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1GrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1GrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1GrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrp1NetInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrp1GrsInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2NetOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2NetInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2NetDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2GrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2GrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2GrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrp2NetInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrp2GrsInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF3NetOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF3NetInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF3NetDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF3GrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF3GrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF3GrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrp3NetInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrp3GrsInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPurchaseOrderNumber, Me.txtShortDescription, Me.txtNameDetail, Me.txtNetOrdered, Me.txtGrossInvoiced, Me.txtNetDifference, Me.txtGrossOrdered, Me.txtNetInvoiced, Me.txtGrossDifference, Me.txtNetInvoices, Me.txtGrossInvoices, Me.txtLineNumber, Me.txtStartDate, Me.txtEndDate, Me.txtAcctMgr, Me.TextBox2, Me.TextBox3})
            Me.Detail.Height = 0.32!
            Me.Detail.CanGrow = True
            Me.Detail.Name = "Detail"
            '
            'txtPurchaseOrderNumber
            '
            Me.txtPurchaseOrderNumber.DataField = "PurchaseOrderNumber"
            Me.txtPurchaseOrderNumber.Height = 0.15625!
            Me.txtPurchaseOrderNumber.Left = 0!
            Me.txtPurchaseOrderNumber.Name = "txtPurchaseOrderNumber"
            Me.txtPurchaseOrderNumber.OutputFormat = ""
            Me.txtPurchaseOrderNumber.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
            Me.txtPurchaseOrderNumber.Text = Nothing
            Me.txtPurchaseOrderNumber.Top = 0!
            Me.txtPurchaseOrderNumber.Width = 0.855!
            '
            'txtShortDescription
            '
            Me.txtShortDescription.DataField = "ShortDescription"
            Me.txtShortDescription.Height = 0.15625!
            Me.txtShortDescription.Left = 1.2!
            Me.txtShortDescription.Name = "txtShortDescription"
            Me.txtShortDescription.OutputFormat = ""
            Me.txtShortDescription.Style = "font-size: 8pt; text-align: left; white-space: nowrap; ddo-char-set: 1"
            Me.txtShortDescription.Text = Nothing
            Me.txtShortDescription.Top = 0!
            Me.txtShortDescription.Width = 0.788!
            Me.txtShortDescription.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            '
            'txtNameDetail
            '
            Me.txtNameDetail.CanGrow = True
            Me.txtNameDetail.DataField = "NameDetail"
            Me.txtNameDetail.Height = 0.15625!
            Me.txtNameDetail.Left = 1.2!
            Me.txtNameDetail.Name = "txtNameDetail"
            Me.txtNameDetail.OutputFormat = ""
            Me.txtNameDetail.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtNameDetail.Text = Nothing
            Me.txtNameDetail.Top = 0.15625!
            Me.txtNameDetail.Width = 0.788!
            Me.txtNameDetail.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            '
            'txtNetOrdered
            '
            Me.txtNetOrdered.DataField = "NetOrdered"
            Me.txtNetOrdered.Height = 0.15625!
            Me.txtNetOrdered.Left = 5.212!
            Me.txtNetOrdered.Name = "txtNetOrdered"
            Me.txtNetOrdered.OutputFormat = "n"
            Me.txtNetOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtNetOrdered.Text = Nothing
            Me.txtNetOrdered.Top = 0!
            Me.txtNetOrdered.Width = 0.8239997!
            '
            'txtGrossInvoiced
            '
            Me.txtGrossInvoiced.DataField = "GrossInvoiced"
            Me.txtGrossInvoiced.Height = 0.15625!
            Me.txtGrossInvoiced.Left = 9.196!
            Me.txtGrossInvoiced.Name = "txtGrossInvoiced"
            Me.txtGrossInvoiced.OutputFormat = "n"
            Me.txtGrossInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGrossInvoiced.Text = Nothing
            Me.txtGrossInvoiced.Top = 0!
            Me.txtGrossInvoiced.Width = 0.8159998!
            '
            'txtNetDifference
            '
            Me.txtNetDifference.DataField = "NetDifference"
            Me.txtNetDifference.Height = 0.15625!
            Me.txtNetDifference.Left = 6.854!
            Me.txtNetDifference.Name = "txtNetDifference"
            Me.txtNetDifference.OutputFormat = "n"
            Me.txtNetDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtNetDifference.Text = Nothing
            Me.txtNetDifference.Top = 0!
            Me.txtNetDifference.Width = 0.8159998!
            '
            'txtGrossOrdered
            '
            Me.txtGrossOrdered.DataField = "GrossOrdered"
            Me.txtGrossOrdered.Height = 0.15625!
            Me.txtGrossOrdered.Left = 8.386001!
            Me.txtGrossOrdered.Name = "txtGrossOrdered"
            Me.txtGrossOrdered.OutputFormat = "n"
            Me.txtGrossOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGrossOrdered.Text = Nothing
            Me.txtGrossOrdered.Top = 0!
            Me.txtGrossOrdered.Width = 0.8159998!
            '
            'txtNetInvoiced
            '
            Me.txtNetInvoiced.DataField = "NetInvoiced"
            Me.txtNetInvoiced.Height = 0.15625!
            Me.txtNetInvoiced.Left = 6.036!
            Me.txtNetInvoiced.Name = "txtNetInvoiced"
            Me.txtNetInvoiced.OutputFormat = "n"
            Me.txtNetInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtNetInvoiced.Text = Nothing
            Me.txtNetInvoiced.Top = 0!
            Me.txtNetInvoiced.Width = 0.8159998!
            '
            'txtGrossDifference
            '
            Me.txtGrossDifference.DataField = "GrossDifference"
            Me.txtGrossDifference.Height = 0.15625!
            Me.txtGrossDifference.Left = 10.012!
            Me.txtGrossDifference.Name = "txtGrossDifference"
            Me.txtGrossDifference.OutputFormat = "n"
            Me.txtGrossDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGrossDifference.Text = Nothing
            Me.txtGrossDifference.Top = 0!
            Me.txtGrossDifference.Width = 0.8159998!
            '
            'txtNetInvoices
            '
            Me.txtNetInvoices.Height = 0.15625!
            Me.txtNetInvoices.Left = 7.670001!
            Me.txtNetInvoices.Name = "txtNetInvoices"
            Me.txtNetInvoices.OutputFormat = ""
            Me.txtNetInvoices.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtNetInvoices.Text = Nothing
            Me.txtNetInvoices.Top = 0!
            Me.txtNetInvoices.Width = 0.7159998!
            '
            'txtGrossInvoices
            '
            Me.txtGrossInvoices.Height = 0.15625!
            Me.txtGrossInvoices.Left = 10.828!
            Me.txtGrossInvoices.Name = "txtGrossInvoices"
            Me.txtGrossInvoices.OutputFormat = ""
            Me.txtGrossInvoices.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGrossInvoices.Text = Nothing
            Me.txtGrossInvoices.Top = 0!
            Me.txtGrossInvoices.Width = 0.7159998!
            '
            'txtLineNumber
            '
            Me.txtLineNumber.DataField = "LineAdjustment"
            Me.txtLineNumber.Height = 0.15625!
            Me.txtLineNumber.Left = 0.855!
            Me.txtLineNumber.Name = "txtLineNumber"
            Me.txtLineNumber.OutputFormat = ""
            Me.txtLineNumber.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.txtLineNumber.Text = Nothing
            Me.txtLineNumber.Top = 0!
            Me.txtLineNumber.Width = 0.345!
            '
            'txtStartDate
            '
            Me.txtStartDate.DataField = "FlightStartDate"
            Me.txtStartDate.Height = 0.15625!
            Me.txtStartDate.Left = 1.988!
            Me.txtStartDate.Name = "txtStartDate"
            Me.txtStartDate.OutputFormat = "d"
            Me.txtStartDate.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.txtStartDate.Text = Nothing
            Me.txtStartDate.Top = 0.0003334284!
            Me.txtStartDate.Width = 0.6000001!
            '
            'txtEndDate
            '
            Me.txtEndDate.DataField = "FlightEndDate"
            Me.txtEndDate.Height = 0.15625!
            Me.txtEndDate.Left = 2.588!
            Me.txtEndDate.Name = "txtEndDate"
            Me.txtEndDate.OutputFormat = "d"
            Me.txtEndDate.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.txtEndDate.Text = Nothing
            Me.txtEndDate.Top = 0.0003334284!
            Me.txtEndDate.Width = 0.6000001!
            '
            'txtAcctMgr
            '
            Me.txtAcctMgr.DataField = "AccountManager"
            Me.txtAcctMgr.Height = 0.15625!
            Me.txtAcctMgr.Left = 3.2!
            Me.txtAcctMgr.Name = "txtAcctMgr"
            Me.txtAcctMgr.OutputFormat = ""
            Me.txtAcctMgr.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
            Me.txtAcctMgr.Text = Nothing
            Me.txtAcctMgr.Top = 0.0003334284!
            Me.txtAcctMgr.Width = 0.9069999!
            '
            'ReportHeader
            '
            Me.ReportHeader.Height = 0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGTNetOrdered, Me.txtGTNetInvoiced, Me.txtGTNetDifference, Me.txtGTGrossOrdered, Me.TextBox18, Me.txtGTGrossInvoiced, Me.txtGTGrossDifference})
            Me.ReportFooter.Height = 0.3222222!
            Me.ReportFooter.Name = "ReportFooter"
            '
            'txtGTNetOrdered
            '
            Me.txtGTNetOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTNetOrdered.DataField = "NetOrdered"
            Me.txtGTNetOrdered.Height = 0.1875!
            Me.txtGTNetOrdered.Left = 5.214!
            Me.txtGTNetOrdered.Name = "txtGTNetOrdered"
            Me.txtGTNetOrdered.OutputFormat = "n"
            Me.txtGTNetOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGTNetOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTNetOrdered.Text = Nothing
            Me.txtGTNetOrdered.Top = 0.083!
            Me.txtGTNetOrdered.Width = 0.824!
            '
            'txtGTNetInvoiced
            '
            Me.txtGTNetInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTNetInvoiced.DataField = "NetInvoiced"
            Me.txtGTNetInvoiced.Height = 0.1875!
            Me.txtGTNetInvoiced.Left = 6.038!
            Me.txtGTNetInvoiced.Name = "txtGTNetInvoiced"
            Me.txtGTNetInvoiced.OutputFormat = "n"
            Me.txtGTNetInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGTNetInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTNetInvoiced.Text = Nothing
            Me.txtGTNetInvoiced.Top = 0.083!
            Me.txtGTNetInvoiced.Width = 0.816!
            '
            'txtGTNetDifference
            '
            Me.txtGTNetDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTNetDifference.DataField = "NetDifference"
            Me.txtGTNetDifference.Height = 0.18725!
            Me.txtGTNetDifference.Left = 6.854!
            Me.txtGTNetDifference.Name = "txtGTNetDifference"
            Me.txtGTNetDifference.OutputFormat = "n"
            Me.txtGTNetDifference.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; d" &
                "do-char-set: 1"
            Me.txtGTNetDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTNetDifference.Text = Nothing
            Me.txtGTNetDifference.Top = 0.083!
            Me.txtGTNetDifference.Width = 0.816!
            '
            'txtGTGrossOrdered
            '
            Me.txtGTGrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTGrossOrdered.DataField = "GrossOrdered"
            Me.txtGTGrossOrdered.Height = 0.18725!
            Me.txtGTGrossOrdered.Left = 8.386001!
            Me.txtGTGrossOrdered.Name = "txtGTGrossOrdered"
            Me.txtGTGrossOrdered.OutputFormat = "n"
            Me.txtGTGrossOrdered.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; d" &
                "do-char-set: 1"
            Me.txtGTGrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTGrossOrdered.Text = Nothing
            Me.txtGTGrossOrdered.Top = 0.083!
            Me.txtGTGrossOrdered.Width = 0.816!
            '
            'TextBox18
            '
            Me.TextBox18.Height = 0.15625!
            Me.TextBox18.Left = 3.2!
            Me.TextBox18.Name = "TextBox18"
            Me.TextBox18.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-align" &
                ": middle; ddo-char-set: 1"
            Me.TextBox18.Text = "Totals"
            Me.TextBox18.Top = 0.083!
            Me.TextBox18.Width = 0.9583333!
            '
            'txtGTGrossInvoiced
            '
            Me.txtGTGrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTGrossInvoiced.DataField = "GrossInvoiced"
            Me.txtGTGrossInvoiced.Height = 0.18725!
            Me.txtGTGrossInvoiced.Left = 9.202001!
            Me.txtGTGrossInvoiced.Name = "txtGTGrossInvoiced"
            Me.txtGTGrossInvoiced.OutputFormat = "n"
            Me.txtGTGrossInvoiced.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; d" &
                "do-char-set: 1"
            Me.txtGTGrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTGrossInvoiced.Text = Nothing
            Me.txtGTGrossInvoiced.Top = 0.083!
            Me.txtGTGrossInvoiced.Width = 0.816!
            '
            'txtGTGrossDifference
            '
            Me.txtGTGrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTGrossDifference.DataField = "GrossDifference"
            Me.txtGTGrossDifference.Height = 0.18725!
            Me.txtGTGrossDifference.Left = 10.012!
            Me.txtGTGrossDifference.Name = "txtGTGrossDifference"
            Me.txtGTGrossDifference.OutputFormat = "n"
            Me.txtGTGrossDifference.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; d" &
                "do-char-set: 1"
            Me.txtGTGrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTGrossDifference.Text = Nothing
            Me.txtGTGrossDifference.Top = 0.083!
            Me.txtGTGrossDifference.Width = 0.816!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.lblNetOrdered, Me.lblOrderNumber, Me.lblLineNumber, Me.lblNetInvoiced, Me.txtCompanyName, Me.lblName, Me.lblNetDifference, Me.lblNet, Me.lblGrossOrdered, Me.lblGrossInvoiced, Me.lblGrossDifference, Me.lblGross, Me.lblNetInvoices, Me.lblGrossInvoices, Me.lblStartDate, Me.lblEndDate, Me.TextBox1, Me.Label1, Me.Label2})
            Me.PageHeader.Height = 0.9895833!
            Me.PageHeader.Name = "PageHeader"
            '
            'lblTopLabel
            '
            Me.lblTopLabel.Height = 0.21875!
            Me.lblTopLabel.Left = 0!
            Me.lblTopLabel.Name = "lblTopLabel"
            Me.lblTopLabel.Style = "font-size: 12pt; font-weight: bold; vertical-align: bottom"
            Me.lblTopLabel.Text = "Media Details Report"
            Me.lblTopLabel.Top = 0.23!
            Me.lblTopLabel.Width = 3.421875!
            '
            'txtConditions
            '
            Me.txtConditions.CanShrink = True
            Me.txtConditions.Height = 0.125!
            Me.txtConditions.Left = 0!
            Me.txtConditions.Name = "txtConditions"
            Me.txtConditions.Style = "font-size: 7pt; font-weight: normal; text-align: left; vertical-align: bottom; d" &
                "do-char-set: 1"
            Me.txtConditions.Text = Nothing
            Me.txtConditions.Top = 0.481!
            Me.txtConditions.Width = 10.828!
            '
            'lblNetOrdered
            '
            Me.lblNetOrdered.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetOrdered.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetOrdered.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetOrdered.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetOrdered.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetOrdered.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetOrdered.Height = 0.15625!
            Me.lblNetOrdered.Left = 5.21!
            Me.lblNetOrdered.Name = "lblNetOrdered"
            Me.lblNetOrdered.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblNetOrdered.Text = "Ordered"
            Me.lblNetOrdered.Top = 0.817!
            Me.lblNetOrdered.Width = 0.824!
            '
            'lblOrderNumber
            '
            Me.lblOrderNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblOrderNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblOrderNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblOrderNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblOrderNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblOrderNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblOrderNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblOrderNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblOrderNumber.Height = 0.15625!
            Me.lblOrderNumber.Left = 0!
            Me.lblOrderNumber.Name = "lblOrderNumber"
            Me.lblOrderNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblOrderNumber.Text = "Order #"
            Me.lblOrderNumber.Top = 0.8166666!
            Me.lblOrderNumber.Width = 0.8!
            '
            'lblLineNumber
            '
            Me.lblLineNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblLineNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblLineNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblLineNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblLineNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Height = 0.15625!
            Me.lblLineNumber.Left = 0.8!
            Me.lblLineNumber.Name = "lblLineNumber"
            Me.lblLineNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblLineNumber.Text = "Line #"
            Me.lblLineNumber.Top = 0.8166666!
            Me.lblLineNumber.Width = 0.4!
            '
            'lblNetInvoiced
            '
            Me.lblNetInvoiced.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoiced.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoiced.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoiced.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoiced.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoiced.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoiced.Height = 0.15625!
            Me.lblNetInvoiced.Left = 6.036!
            Me.lblNetInvoiced.Name = "lblNetInvoiced"
            Me.lblNetInvoiced.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblNetInvoiced.Text = "Invoiced"
            Me.lblNetInvoiced.Top = 0.817!
            Me.lblNetInvoiced.Width = 0.816!
            '
            'txtCompanyName
            '
            Me.txtCompanyName.Height = 0.2!
            Me.txtCompanyName.Left = 0!
            Me.txtCompanyName.Name = "txtCompanyName"
            Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
            Me.txtCompanyName.Text = Nothing
            Me.txtCompanyName.Top = 0!
            Me.txtCompanyName.Width = 10.012!
            '
            'lblName
            '
            Me.lblName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblName.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblName.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblName.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblName.Height = 0.15625!
            Me.lblName.Left = 1.2!
            Me.lblName.Name = "lblName"
            Me.lblName.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblName.Text = "Name"
            Me.lblName.Top = 0.8166666!
            Me.lblName.Width = 0.788!
            '
            'lblNetDifference
            '
            Me.lblNetDifference.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetDifference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetDifference.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetDifference.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetDifference.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetDifference.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetDifference.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetDifference.Height = 0.15625!
            Me.lblNetDifference.Left = 6.854!
            Me.lblNetDifference.Name = "lblNetDifference"
            Me.lblNetDifference.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblNetDifference.Text = "Difference"
            Me.lblNetDifference.Top = 0.817!
            Me.lblNetDifference.Width = 0.816!
            '
            'lblNet
            '
            Me.lblNet.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNet.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNet.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNet.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNet.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNet.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNet.Height = 0.15625!
            Me.lblNet.Left = 5.21!
            Me.lblNet.Name = "lblNet"
            Me.lblNet.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblNet.Text = "Net"
            Me.lblNet.Top = 0.65!
            Me.lblNet.Width = 3.176001!
            '
            'lblGrossOrdered
            '
            Me.lblGrossOrdered.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossOrdered.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossOrdered.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossOrdered.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossOrdered.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossOrdered.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossOrdered.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossOrdered.Height = 0.15625!
            Me.lblGrossOrdered.Left = 8.386001!
            Me.lblGrossOrdered.Name = "lblGrossOrdered"
            Me.lblGrossOrdered.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblGrossOrdered.Text = "Ordered"
            Me.lblGrossOrdered.Top = 0.817!
            Me.lblGrossOrdered.Width = 0.816!
            '
            'lblGrossInvoiced
            '
            Me.lblGrossInvoiced.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoiced.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossInvoiced.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoiced.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossInvoiced.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoiced.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoiced.Height = 0.15625!
            Me.lblGrossInvoiced.Left = 9.202001!
            Me.lblGrossInvoiced.Name = "lblGrossInvoiced"
            Me.lblGrossInvoiced.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblGrossInvoiced.Text = "Invoiced"
            Me.lblGrossInvoiced.Top = 0.817!
            Me.lblGrossInvoiced.Width = 0.816!
            '
            'lblGrossDifference
            '
            Me.lblGrossDifference.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossDifference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossDifference.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossDifference.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossDifference.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossDifference.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossDifference.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossDifference.Height = 0.15625!
            Me.lblGrossDifference.Left = 10.012!
            Me.lblGrossDifference.Name = "lblGrossDifference"
            Me.lblGrossDifference.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblGrossDifference.Text = "Difference"
            Me.lblGrossDifference.Top = 0.817!
            Me.lblGrossDifference.Width = 0.816!
            '
            'lblGross
            '
            Me.lblGross.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGross.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGross.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGross.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGross.Height = 0.15625!
            Me.lblGross.Left = 8.386001!
            Me.lblGross.Name = "lblGross"
            Me.lblGross.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblGross.Text = "Gross"
            Me.lblGross.Top = 0.65!
            Me.lblGross.Width = 3.158!
            '
            'lblNetInvoices
            '
            Me.lblNetInvoices.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoices.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoices.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoices.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoices.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoices.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoices.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetInvoices.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetInvoices.Height = 0.15625!
            Me.lblNetInvoices.Left = 7.670001!
            Me.lblNetInvoices.Name = "lblNetInvoices"
            Me.lblNetInvoices.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblNetInvoices.Text = "Vendor Inv."
            Me.lblNetInvoices.Top = 0.817!
            Me.lblNetInvoices.Width = 0.716!
            '
            'lblGrossInvoices
            '
            Me.lblGrossInvoices.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossInvoices.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoices.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossInvoices.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoices.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoices.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossInvoices.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossInvoices.Height = 0.15625!
            Me.lblGrossInvoices.Left = 10.828!
            Me.lblGrossInvoices.Name = "lblGrossInvoices"
            Me.lblGrossInvoices.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblGrossInvoices.Text = "Client Inv."
            Me.lblGrossInvoices.Top = 0.817!
            Me.lblGrossInvoices.Width = 0.716!
            '
            'lblStartDate
            '
            Me.lblStartDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblStartDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblStartDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblStartDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblStartDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblStartDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblStartDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblStartDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblStartDate.Height = 0.15625!
            Me.lblStartDate.Left = 1.988!
            Me.lblStartDate.Name = "lblStartDate"
            Me.lblStartDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblStartDate.Text = "Start Date"
            Me.lblStartDate.Top = 0.817!
            Me.lblStartDate.Width = 0.6000001!
            '
            'lblEndDate
            '
            Me.lblEndDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblEndDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblEndDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblEndDate.Height = 0.15625!
            Me.lblEndDate.Left = 2.588!
            Me.lblEndDate.Name = "lblEndDate"
            Me.lblEndDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.lblEndDate.Text = "End Date"
            Me.lblEndDate.Top = 0.817!
            Me.lblEndDate.Width = 0.6000001!
            '
            'TextBox1
            '
            Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox1.Height = 0.15625!
            Me.TextBox1.Left = 3.2!
            Me.TextBox1.Name = "TextBox1"
            Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.TextBox1.Text = "Account Manager"
            Me.TextBox1.Top = 0.8173334!
            Me.TextBox1.Width = 0.9069999!
            '
            'PageFooter
            '
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
            Me.PageFooter.Height = 0.2291667!
            Me.PageFooter.Name = "PageFooter"
            '
            'txtPageNumber
            '
            Me.txtPageNumber.Height = 0.125!
            Me.txtPageNumber.Left = 3.260417!
            Me.txtPageNumber.Name = "txtPageNumber"
            Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageNumber.Text = "#"
            Me.txtPageNumber.Top = 0.04166665!
            Me.txtPageNumber.Width = 0.40625!
            '
            'txtPageCount
            '
            Me.txtPageCount.Height = 0.125!
            Me.txtPageCount.Left = 3.979167!
            Me.txtPageCount.Name = "txtPageCount"
            Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageCount.Text = "m"
            Me.txtPageCount.Top = 0.04166665!
            Me.txtPageCount.Width = 0.9375!
            '
            'Label18
            '
            Me.Label18.Height = 0.125!
            Me.Label18.HyperLink = Nothing
            Me.Label18.Left = 2.854167!
            Me.Label18.Name = "Label18"
            Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.Label18.Text = "Page:"
            Me.Label18.Top = 0.04166665!
            Me.Label18.Width = 0.375!
            '
            'Label19
            '
            Me.Label19.Height = 0.125!
            Me.Label19.HyperLink = Nothing
            Me.Label19.Left = 3.729167!
            Me.Label19.Name = "Label19"
            Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.Label19.Text = "Of"
            Me.Label19.Top = 0.04166665!
            Me.Label19.Width = 0.1875!
            '
            'txtDatePrinted
            '
            Me.txtDatePrinted.Height = 0.125!
            Me.txtDatePrinted.Left = 7.713542!
            Me.txtDatePrinted.Name = "txtDatePrinted"
            Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtDatePrinted.Text = Nothing
            Me.txtDatePrinted.Top = 0.04166665!
            Me.txtDatePrinted.Width = 2.1875!
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
            Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
            Me.GroupHeader1.Height = 0.1645834!
            Me.GroupHeader1.Name = "GroupHeader1"
            '
            'txtHeader1
            '
            Me.txtHeader1.Height = 0.156!
            Me.txtHeader1.Left = 0!
            Me.txtHeader1.Name = "txtHeader1"
            Me.txtHeader1.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; white" &
                "-space: nowrap; ddo-char-set: 1"
            Me.txtHeader1.Text = Nothing
            Me.txtHeader1.Top = 0!
            Me.txtHeader1.Width = 4.895833!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF1NetOrdered, Me.txtGF1NetInvoiced, Me.txtGF1NetDifference, Me.txtGF1GrossOrdered, Me.txtGF1GrossInvoiced, Me.txtGF1GrossDifference, Me.txtFooter1, Me.txtGrp1NetInvoices, Me.txtGrp1GrsInvoices})
            Me.GroupFooter1.Height = 0.2916667!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'txtGF1NetOrdered
            '
            Me.txtGF1NetOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1NetOrdered.DataField = "NetOrdered"
            Me.txtGF1NetOrdered.Height = 0.1979167!
            Me.txtGF1NetOrdered.Left = 5.212!
            Me.txtGF1NetOrdered.Name = "txtGF1NetOrdered"
            Me.txtGF1NetOrdered.OutputFormat = "n"
            Me.txtGF1NetOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF1NetOrdered.SummaryGroup = "GroupHeader1"
            Me.txtGF1NetOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF1NetOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1NetOrdered.Text = Nothing
            Me.txtGF1NetOrdered.Top = 0.026!
            Me.txtGF1NetOrdered.Width = 0.824!
            '
            'txtGF1NetInvoiced
            '
            Me.txtGF1NetInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1NetInvoiced.DataField = "NetInvoiced"
            Me.txtGF1NetInvoiced.Height = 0.1979167!
            Me.txtGF1NetInvoiced.Left = 6.038!
            Me.txtGF1NetInvoiced.Name = "txtGF1NetInvoiced"
            Me.txtGF1NetInvoiced.OutputFormat = "n"
            Me.txtGF1NetInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF1NetInvoiced.SummaryGroup = "GroupHeader1"
            Me.txtGF1NetInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF1NetInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1NetInvoiced.Text = Nothing
            Me.txtGF1NetInvoiced.Top = 0.026!
            Me.txtGF1NetInvoiced.Width = 0.816!
            '
            'txtGF1NetDifference
            '
            Me.txtGF1NetDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1NetDifference.DataField = "NetDifference"
            Me.txtGF1NetDifference.Height = 0.1976667!
            Me.txtGF1NetDifference.Left = 6.852!
            Me.txtGF1NetDifference.Name = "txtGF1NetDifference"
            Me.txtGF1NetDifference.OutputFormat = "n"
            Me.txtGF1NetDifference.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: inherit;" &
                " ddo-char-set: 1"
            Me.txtGF1NetDifference.SummaryGroup = "GroupHeader1"
            Me.txtGF1NetDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF1NetDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1NetDifference.Text = Nothing
            Me.txtGF1NetDifference.Top = 0.026!
            Me.txtGF1NetDifference.Width = 0.816!
            '
            'txtGF1GrossOrdered
            '
            Me.txtGF1GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1GrossOrdered.DataField = "GrossOrdered"
            Me.txtGF1GrossOrdered.Height = 0.1976667!
            Me.txtGF1GrossOrdered.Left = 8.386001!
            Me.txtGF1GrossOrdered.Name = "txtGF1GrossOrdered"
            Me.txtGF1GrossOrdered.OutputFormat = "n"
            Me.txtGF1GrossOrdered.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: inherit;" &
                " ddo-char-set: 1"
            Me.txtGF1GrossOrdered.SummaryGroup = "GroupHeader1"
            Me.txtGF1GrossOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF1GrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1GrossOrdered.Text = Nothing
            Me.txtGF1GrossOrdered.Top = 0.026!
            Me.txtGF1GrossOrdered.Width = 0.816!
            '
            'txtGF1GrossInvoiced
            '
            Me.txtGF1GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1GrossInvoiced.DataField = "GrossInvoiced"
            Me.txtGF1GrossInvoiced.Height = 0.1976667!
            Me.txtGF1GrossInvoiced.Left = 9.202001!
            Me.txtGF1GrossInvoiced.Name = "txtGF1GrossInvoiced"
            Me.txtGF1GrossInvoiced.OutputFormat = "n"
            Me.txtGF1GrossInvoiced.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: inherit;" &
                " ddo-char-set: 1"
            Me.txtGF1GrossInvoiced.SummaryGroup = "GroupHeader1"
            Me.txtGF1GrossInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF1GrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1GrossInvoiced.Text = Nothing
            Me.txtGF1GrossInvoiced.Top = 0.026!
            Me.txtGF1GrossInvoiced.Width = 0.816!
            '
            'txtGF1GrossDifference
            '
            Me.txtGF1GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1GrossDifference.DataField = "GrossDifference"
            Me.txtGF1GrossDifference.Height = 0.1976667!
            Me.txtGF1GrossDifference.Left = 10.018!
            Me.txtGF1GrossDifference.Name = "txtGF1GrossDifference"
            Me.txtGF1GrossDifference.OutputFormat = "n"
            Me.txtGF1GrossDifference.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: inherit;" &
                " ddo-char-set: 1"
            Me.txtGF1GrossDifference.SummaryGroup = "GroupHeader1"
            Me.txtGF1GrossDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF1GrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1GrossDifference.Text = Nothing
            Me.txtGF1GrossDifference.Top = 0.026!
            Me.txtGF1GrossDifference.Width = 0.816!
            '
            'txtFooter1
            '
            Me.txtFooter1.Height = 0.198!
            Me.txtFooter1.Left = 0!
            Me.txtFooter1.Name = "txtFooter1"
            Me.txtFooter1.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
                "e-space: inherit; ddo-char-set: 1"
            Me.txtFooter1.Text = Nothing
            Me.txtFooter1.Top = 0.026!
            Me.txtFooter1.Width = 4.896!
            '
            'txtGrp1NetInvoices
            '
            Me.txtGrp1NetInvoices.Height = 0.2!
            Me.txtGrp1NetInvoices.Left = 7.670001!
            Me.txtGrp1NetInvoices.Name = "txtGrp1NetInvoices"
            Me.txtGrp1NetInvoices.Style = "font-size: 8pt; text-align: right; vertical-align: top"
            Me.txtGrp1NetInvoices.Text = Nothing
            Me.txtGrp1NetInvoices.Top = 0.026!
            Me.txtGrp1NetInvoices.Width = 0.7160006!
            '
            'txtGrp1GrsInvoices
            '
            Me.txtGrp1GrsInvoices.Height = 0.2!
            Me.txtGrp1GrsInvoices.Left = 10.834!
            Me.txtGrp1GrsInvoices.Name = "txtGrp1GrsInvoices"
            Me.txtGrp1GrsInvoices.Style = "font-size: 8pt; text-align: right; vertical-align: top"
            Me.txtGrp1GrsInvoices.Text = Nothing
            Me.txtGrp1GrsInvoices.Top = 0.026!
            Me.txtGrp1GrsInvoices.Width = 0.7160007!
            '
            'GroupHeader2
            '
            Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
            Me.GroupHeader2.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
            Me.GroupHeader2.Height = 0.165!
            Me.GroupHeader2.Name = "GroupHeader2"
            '
            'txtHeader2
            '
            Me.txtHeader2.Height = 0.156!
            Me.txtHeader2.Left = 0!
            Me.txtHeader2.Name = "txtHeader2"
            Me.txtHeader2.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
                "e-space: nowrap; ddo-char-set: 1"
            Me.txtHeader2.Text = Nothing
            Me.txtHeader2.Top = 0!
            Me.txtHeader2.Width = 4.895833!
            '
            'GroupFooter2
            '
            Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2NetOrdered, Me.txtGF2NetInvoiced, Me.txtGF2NetDifference, Me.txtGF2GrossOrdered, Me.txtGF2GrossInvoiced, Me.txtGF2GrossDifference, Me.txtFooter2, Me.txtGrp2NetInvoices, Me.txtGrp2GrsInvoices})
            Me.GroupFooter2.Height = 0.28125!
            Me.GroupFooter2.Name = "GroupFooter2"
            '
            'txtGF2NetOrdered
            '
            Me.txtGF2NetOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2NetOrdered.DataField = "NetOrdered"
            Me.txtGF2NetOrdered.Height = 0.1979167!
            Me.txtGF2NetOrdered.Left = 5.214!
            Me.txtGF2NetOrdered.Name = "txtGF2NetOrdered"
            Me.txtGF2NetOrdered.OutputFormat = "n"
            Me.txtGF2NetOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2NetOrdered.SummaryGroup = "GroupHeader2"
            Me.txtGF2NetOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF2NetOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2NetOrdered.Text = Nothing
            Me.txtGF2NetOrdered.Top = 0.015!
            Me.txtGF2NetOrdered.Width = 0.824!
            '
            'txtGF2NetInvoiced
            '
            Me.txtGF2NetInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2NetInvoiced.DataField = "NetInvoiced"
            Me.txtGF2NetInvoiced.Height = 0.1979167!
            Me.txtGF2NetInvoiced.Left = 6.038!
            Me.txtGF2NetInvoiced.Name = "txtGF2NetInvoiced"
            Me.txtGF2NetInvoiced.OutputFormat = "n"
            Me.txtGF2NetInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2NetInvoiced.SummaryGroup = "GroupHeader2"
            Me.txtGF2NetInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF2NetInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2NetInvoiced.Text = Nothing
            Me.txtGF2NetInvoiced.Top = 0.015!
            Me.txtGF2NetInvoiced.Width = 0.816!
            '
            'txtGF2NetDifference
            '
            Me.txtGF2NetDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2NetDifference.DataField = "NetDifference"
            Me.txtGF2NetDifference.Height = 0.1979167!
            Me.txtGF2NetDifference.Left = 6.852!
            Me.txtGF2NetDifference.Name = "txtGF2NetDifference"
            Me.txtGF2NetDifference.OutputFormat = "n"
            Me.txtGF2NetDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2NetDifference.SummaryGroup = "GroupHeader2"
            Me.txtGF2NetDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF2NetDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2NetDifference.Text = Nothing
            Me.txtGF2NetDifference.Top = 0.015!
            Me.txtGF2NetDifference.Width = 0.816!
            '
            'txtGF2GrossOrdered
            '
            Me.txtGF2GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2GrossOrdered.DataField = "GrossOrdered"
            Me.txtGF2GrossOrdered.Height = 0.1979167!
            Me.txtGF2GrossOrdered.Left = 8.386001!
            Me.txtGF2GrossOrdered.Name = "txtGF2GrossOrdered"
            Me.txtGF2GrossOrdered.OutputFormat = "n"
            Me.txtGF2GrossOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2GrossOrdered.SummaryGroup = "GroupHeader2"
            Me.txtGF2GrossOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF2GrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2GrossOrdered.Text = Nothing
            Me.txtGF2GrossOrdered.Top = 0.015!
            Me.txtGF2GrossOrdered.Width = 0.816!
            '
            'txtGF2GrossInvoiced
            '
            Me.txtGF2GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2GrossInvoiced.DataField = "GrossInvoiced"
            Me.txtGF2GrossInvoiced.Height = 0.1979167!
            Me.txtGF2GrossInvoiced.Left = 9.202001!
            Me.txtGF2GrossInvoiced.Name = "txtGF2GrossInvoiced"
            Me.txtGF2GrossInvoiced.OutputFormat = "n"
            Me.txtGF2GrossInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2GrossInvoiced.SummaryGroup = "GroupHeader2"
            Me.txtGF2GrossInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF2GrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2GrossInvoiced.Text = Nothing
            Me.txtGF2GrossInvoiced.Top = 0.015!
            Me.txtGF2GrossInvoiced.Width = 0.816!
            '
            'txtGF2GrossDifference
            '
            Me.txtGF2GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2GrossDifference.DataField = "GrossDifference"
            Me.txtGF2GrossDifference.Height = 0.1979167!
            Me.txtGF2GrossDifference.Left = 10.012!
            Me.txtGF2GrossDifference.Name = "txtGF2GrossDifference"
            Me.txtGF2GrossDifference.OutputFormat = "n"
            Me.txtGF2GrossDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2GrossDifference.SummaryGroup = "GroupHeader2"
            Me.txtGF2GrossDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF2GrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2GrossDifference.Text = Nothing
            Me.txtGF2GrossDifference.Top = 0.015!
            Me.txtGF2GrossDifference.Width = 0.816!
            '
            'txtFooter2
            '
            Me.txtFooter2.Height = 0.198!
            Me.txtFooter2.Left = 0!
            Me.txtFooter2.Name = "txtFooter2"
            Me.txtFooter2.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
                "e-space: nowrap; ddo-char-set: 1"
            Me.txtFooter2.Text = Nothing
            Me.txtFooter2.Top = 0.015!
            Me.txtFooter2.Width = 4.895833!
            '
            'txtGrp2NetInvoices
            '
            Me.txtGrp2NetInvoices.Height = 0.198!
            Me.txtGrp2NetInvoices.Left = 7.670001!
            Me.txtGrp2NetInvoices.Name = "txtGrp2NetInvoices"
            Me.txtGrp2NetInvoices.Style = "font-size: 8pt; text-align: right; vertical-align: top"
            Me.txtGrp2NetInvoices.Text = Nothing
            Me.txtGrp2NetInvoices.Top = 0.015!
            Me.txtGrp2NetInvoices.Width = 0.7160007!
            '
            'txtGrp2GrsInvoices
            '
            Me.txtGrp2GrsInvoices.Height = 0.198!
            Me.txtGrp2GrsInvoices.Left = 10.834!
            Me.txtGrp2GrsInvoices.Name = "txtGrp2GrsInvoices"
            Me.txtGrp2GrsInvoices.Style = "font-size: 8pt; text-align: right; vertical-align: top"
            Me.txtGrp2GrsInvoices.Text = Nothing
            Me.txtGrp2GrsInvoices.Top = 0.015!
            Me.txtGrp2GrsInvoices.Width = 0.7160007!
            '
            'GroupHeader3
            '
            Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
            Me.GroupHeader3.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
            Me.GroupHeader3.Height = 0.165!
            Me.GroupHeader3.Name = "GroupHeader3"
            '
            'txtHeader3
            '
            Me.txtHeader3.Height = 0.156!
            Me.txtHeader3.Left = 0!
            Me.txtHeader3.Name = "txtHeader3"
            Me.txtHeader3.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
                "e-space: nowrap; ddo-char-set: 1"
            Me.txtHeader3.Text = Nothing
            Me.txtHeader3.Top = 0!
            Me.txtHeader3.Width = 4.895833!
            '
            'GroupFooter3
            '
            Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF3NetOrdered, Me.txtGF3NetInvoiced, Me.txtGF3NetDifference, Me.txtGF3GrossOrdered, Me.txtGF3GrossInvoiced, Me.txtGF3GrossDifference, Me.txtFooter3, Me.txtGrp3NetInvoices, Me.txtGrp3GrsInvoices})
            Me.GroupFooter3.Height = 0.4805!
            Me.GroupFooter3.Name = "GroupFooter3"
            '
            'txtGF3NetOrdered
            '
            Me.txtGF3NetOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF3NetOrdered.DataField = "NetOrdered"
            Me.txtGF3NetOrdered.Height = 0.1979167!
            Me.txtGF3NetOrdered.Left = 5.21!
            Me.txtGF3NetOrdered.Name = "txtGF3NetOrdered"
            Me.txtGF3NetOrdered.OutputFormat = "n"
            Me.txtGF3NetOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF3NetOrdered.SummaryGroup = "GroupHeader3"
            Me.txtGF3NetOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF3NetOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF3NetOrdered.Text = Nothing
            Me.txtGF3NetOrdered.Top = 0.02!
            Me.txtGF3NetOrdered.Width = 0.824!
            '
            'txtGF3NetInvoiced
            '
            Me.txtGF3NetInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF3NetInvoiced.DataField = "NetInvoiced"
            Me.txtGF3NetInvoiced.Height = 0.1979167!
            Me.txtGF3NetInvoiced.Left = 6.038!
            Me.txtGF3NetInvoiced.Name = "txtGF3NetInvoiced"
            Me.txtGF3NetInvoiced.OutputFormat = "n"
            Me.txtGF3NetInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF3NetInvoiced.SummaryGroup = "GroupHeader3"
            Me.txtGF3NetInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF3NetInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF3NetInvoiced.Text = Nothing
            Me.txtGF3NetInvoiced.Top = 0.02!
            Me.txtGF3NetInvoiced.Width = 0.816!
            '
            'txtGF3NetDifference
            '
            Me.txtGF3NetDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF3NetDifference.DataField = "NetDifference"
            Me.txtGF3NetDifference.Height = 0.1979167!
            Me.txtGF3NetDifference.Left = 6.854!
            Me.txtGF3NetDifference.Name = "txtGF3NetDifference"
            Me.txtGF3NetDifference.OutputFormat = "n"
            Me.txtGF3NetDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF3NetDifference.SummaryGroup = "GroupHeader3"
            Me.txtGF3NetDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF3NetDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF3NetDifference.Text = Nothing
            Me.txtGF3NetDifference.Top = 0.02!
            Me.txtGF3NetDifference.Width = 0.816!
            '
            'txtGF3GrossOrdered
            '
            Me.txtGF3GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF3GrossOrdered.DataField = "GrossOrdered"
            Me.txtGF3GrossOrdered.Height = 0.1979167!
            Me.txtGF3GrossOrdered.Left = 8.386001!
            Me.txtGF3GrossOrdered.Name = "txtGF3GrossOrdered"
            Me.txtGF3GrossOrdered.OutputFormat = "n"
            Me.txtGF3GrossOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF3GrossOrdered.SummaryGroup = "GroupHeader3"
            Me.txtGF3GrossOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF3GrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF3GrossOrdered.Text = Nothing
            Me.txtGF3GrossOrdered.Top = 0.02!
            Me.txtGF3GrossOrdered.Width = 0.816!
            '
            'txtGF3GrossInvoiced
            '
            Me.txtGF3GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF3GrossInvoiced.DataField = "GrossInvoiced"
            Me.txtGF3GrossInvoiced.Height = 0.1979167!
            Me.txtGF3GrossInvoiced.Left = 9.202001!
            Me.txtGF3GrossInvoiced.Name = "txtGF3GrossInvoiced"
            Me.txtGF3GrossInvoiced.OutputFormat = "n"
            Me.txtGF3GrossInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF3GrossInvoiced.SummaryGroup = "GroupHeader3"
            Me.txtGF3GrossInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF3GrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF3GrossInvoiced.Text = Nothing
            Me.txtGF3GrossInvoiced.Top = 0.02!
            Me.txtGF3GrossInvoiced.Width = 0.816!
            '
            'txtGF3GrossDifference
            '
            Me.txtGF3GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF3GrossDifference.DataField = "GrossDifference"
            Me.txtGF3GrossDifference.Height = 0.1979167!
            Me.txtGF3GrossDifference.Left = 10.012!
            Me.txtGF3GrossDifference.Name = "txtGF3GrossDifference"
            Me.txtGF3GrossDifference.OutputFormat = "n"
            Me.txtGF3GrossDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtGF3GrossDifference.SummaryGroup = "GroupHeader3"
            Me.txtGF3GrossDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.txtGF3GrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF3GrossDifference.Text = Nothing
            Me.txtGF3GrossDifference.Top = 0.02!
            Me.txtGF3GrossDifference.Width = 0.816!
            '
            'txtFooter3
            '
            Me.txtFooter3.Height = 0.198!
            Me.txtFooter3.Left = 0!
            Me.txtFooter3.Name = "txtFooter3"
            Me.txtFooter3.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
                "e-space: nowrap; ddo-char-set: 1"
            Me.txtFooter3.Text = Nothing
            Me.txtFooter3.Top = 0.02!
            Me.txtFooter3.Width = 4.895833!
            '
            'txtGrp3NetInvoices
            '
            Me.txtGrp3NetInvoices.Height = 0.198!
            Me.txtGrp3NetInvoices.Left = 7.668!
            Me.txtGrp3NetInvoices.Name = "txtGrp3NetInvoices"
            Me.txtGrp3NetInvoices.Style = "font-size: 8pt; text-align: right; vertical-align: top"
            Me.txtGrp3NetInvoices.Text = Nothing
            Me.txtGrp3NetInvoices.Top = 0.02!
            Me.txtGrp3NetInvoices.Width = 0.7160007!
            '
            'txtGrp3GrsInvoices
            '
            Me.txtGrp3GrsInvoices.Height = 0.198!
            Me.txtGrp3GrsInvoices.Left = 10.834!
            Me.txtGrp3GrsInvoices.Name = "txtGrp3GrsInvoices"
            Me.txtGrp3GrsInvoices.Style = "font-size: 8pt; text-align: right; vertical-align: top"
            Me.txtGrp3GrsInvoices.Text = Nothing
            Me.txtGrp3GrsInvoices.Top = 0.02000001!
            Me.txtGrp3GrsInvoices.Width = 0.7160007!
            '
            'Label1
            '
            Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label1.Height = 0.15625!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 4.107!
            Me.Label1.Name = "Label1"
            Me.Label1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" &
                ": middle; ddo-char-set: 1"
            Me.Label1.Text = "Plan ID"
            Me.Label1.Top = 0.817!
            Me.Label1.Width = 0.4569998!
            '
            'Label2
            '
            Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label2.Height = 0.15625!
            Me.Label2.HyperLink = Nothing
            Me.Label2.Left = 4.564!
            Me.Label2.Name = "Label2"
            Me.Label2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
                "n: middle; ddo-char-set: 1"
            Me.Label2.Text = "Plan Name"
            Me.Label2.Top = 0.817!
            Me.Label2.Width = 0.6459999!
            '
            'TextBox2
            '
            Me.TextBox2.DataField = "PlanID"
            Me.TextBox2.Height = 0.15625!
            Me.TextBox2.Left = 4.107!
            Me.TextBox2.Name = "TextBox2"
            Me.TextBox2.Style = "font-size: 8.25pt"
            Me.TextBox2.Top = 0.0003334284!
            Me.TextBox2.Width = 0.4569998!
            '
            'TextBox3
            '
            Me.TextBox3.DataField = "PlanName"
            Me.TextBox3.Height = 0.15625!
            Me.TextBox3.Left = 4.564!
            Me.TextBox3.Name = "TextBox3"
            Me.TextBox3.Style = "font-size: 8.25pt"
            Me.TextBox3.Top = 0.0003334284!
            Me.TextBox3.Width = 0.6459999!
            '
            'rptMediaDiscrpency
            '
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 11.80367!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.GroupHeader2)
            Me.Sections.Add(Me.GroupHeader3)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter3)
            Me.Sections.Add(Me.GroupFooter2)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
                "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
                "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
                "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            CType(Me.txtPurchaseOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtShortDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNameDetail, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAcctMgr, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTNetOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTNetInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTNetDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTGrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTGrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTGrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblNetOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblNetInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblNetDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblNet, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGross, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblNetInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGrossInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblStartDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblEndDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1NetOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1NetInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1NetDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1GrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1GrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1GrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrp1NetInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrp1GrsInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2NetOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2NetInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2NetDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2GrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2GrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2GrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrp2NetInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrp2GrsInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF3NetOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF3NetInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF3NetDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF3GrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF3GrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF3GrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrp3NetInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrp3GrsInvoices, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

#End Region
    End Class
End Namespace
