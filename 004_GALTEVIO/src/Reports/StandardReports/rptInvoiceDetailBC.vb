' Builds the broadcast-order detail sub-report at run time from the posted settings in moFlds,
' then lets ActiveReports print it from a DataView. ReportStart drives the setup. It copies fonts
' from the parent report and picks either order grouping or up to five packed group slots. It then
' assembles the DataView sort string through FormatGroup, BuildSort and AppendSort, and places up
' to eight detail columns left to right through FormatColumn and SetColumnProps. Month groupings
' first add derived month columns to the underlying table, so the sort and the group breaks can
' use them. While details print, FetchData builds the date text for each record into the shared
' field sStartEndDate, and Detail_Format copies it into whichever detail box received the
' StartEndDate column.
Imports GALTEVIO.Framework

Namespace Reports.StandardReports

''' <summary>
''' This sub-report lists broadcast orders with up to five packed groupings and up to eight detail
''' columns laid out at run time from the posted fields.
''' </summary>
Public Class rptInvoiceDetailBC
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Web Form Designer Generated Code "
  Public miDetailsHeaderBorder As Integer
  ''' <summary>
  ''' Session that GetColumnInfo uses to fetch UserDate headings through LangS. It is public so a
  ''' caller can assign one, and ReportStart replaces it whenever mlUserKey is positive.
  ''' </summary>
  Public s As DBSession
  ''' <summary>
  ''' Posted settings read by key: BCHideDetails, BCGroupByOrder, BCGroup1 to BCGroup5, BCTotal1 to
  ''' BCTotal5, BCCol1 to BCCol8 and BCColWidth1 to BCColWidth8. ReportStart reads it with no null
  ''' check, so it must be assigned before the report runs.
  ''' </summary>
  Public moFlds As Hashtable
  ''' <summary>
  ''' These counters and the column position only grow, so ReportStart expects a single run per
  ''' instance.
  ''' </summary>
  Private miGroupCnt As Integer = 0
  ''' <summary>
  ''' Counted before any FormatGroup call, so each slot can compare its own position with this total
  ''' and know whether it is the innermost group.
  ''' </summary>
  Private miGroupMax As Integer = 0
  ''' <summary>
  ''' Number of FormatColumn calls so far. It picks the slot for the next column, and a value of
  ''' zero after the posted columns makes ReportStart fall back to the default column set.
  ''' </summary>
  Private miColumnCnt As Integer = 0
  ''' <summary>
  ''' Left edge, in inches, for the next detail column. SetColumnProps advances it by each column's
  ''' width, and nothing resets it.
  ''' </summary>
  Private mdColumnLocX As Double = 0
  ''' <summary>
  ''' The report's DataSource viewed as a DataView. ReportStart sets its Sort once, and every group
  ''' break depends on that order.
  ''' </summary>
  Private moDV As DataView
  ''' <summary>
  ''' This sort is used unless a group selection or order grouping replaces it.
  ''' </summary>
  Private msSort As String = "ClientDivision,ClientProduct,EstimateName,MarketName,StationName,DetailOrderDate"
  ''' <summary>
  ''' Detail box that received the StartEndDate column. It is Nothing when that column is not shown,
  ''' and Detail_Format then changes no box.
  ''' </summary>
  Private moStartEndDateCtrl As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Carries the formatted date text from FetchData to Detail_Format for the current record. It
  ''' keeps the previous value whenever FetchData exits early.
  ''' </summary>
  Private sStartEndDate As String
  ''' <summary>
  ''' Posted flag. A value of 1 suppresses the Detail section and moves rollup amounts into the
  ''' group headers, and 0 prints detail rows. Order grouping forces it to 0.
  ''' </summary>
  Private miHideDetails As Integer = 0
  ''' <summary>
  ''' Posted flag. Only a value of exactly 1 sorts by PurchaseOrderNumber and hides all five group
  ''' sections.
  ''' </summary>
  Private miGroupByOrder As Integer = 0
  ''' <summary>
  ''' Set by the caller. When True, ReportStart ends by turning every "c" format on this report's
  ''' TextBoxes into "n".
  ''' </summary>
  Public mbRemoveCurrencyFormats As Boolean
  ''' <summary>
  ''' When this is greater than zero, ReportStart creates and loads its own session for this user
  ''' key.
  ''' </summary>
  Public mlUserKey As Long

  ''' <summary>
  ''' Sections nest in the order InitializeComponent adds them: InvoiceLineHeader outermost, then
  ''' GroupHeader1 to GroupHeader5, Detail, GroupFooter5 back to GroupFooter1, and InvoiceLineFooter
  ''' last.
  ''' </summary>
  Private WithEvents InvoiceLineHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents GroupHeader4 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents GroupHeader5 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
  Private WithEvents GroupFooter5 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  Private WithEvents GroupFooter4 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  Private WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  ''' <summary>
  ''' Its amount box sums pAmountBilled over the InvoiceLineHeader group. SetColumnProps moves that
  ''' box under the pAmountBilled column when that column is shown.
  ''' </summary>
  Public WithEvents InvoiceLineFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
  Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  ''' <summary>
  ''' Heading boxes for the eight column slots. Each stays hidden until SetColumnProps gives it
  ''' text, position and width.
  ''' </summary>
  Private txtColHeading1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtColHeading2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtColHeading3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtColHeading4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtColHeading5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtColHeading6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtColHeading7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtColHeading8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  ''' <summary>
  ''' Each group slot N has a label box txtGroupHeaderN, bound to the display column, and an amount
  ''' box txtGroupHeaderN2, bound to a rollup field. The amount box shows only when details are
  ''' hidden and the slot holds the innermost chosen group.
  ''' </summary>
  Private txtGroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader42 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtGroupHeader52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  ''' <summary>
  ''' Detail boxes for the eight column slots. All start hidden at Left 0, and only slots filled
  ''' through FormatColumn become visible.
  ''' </summary>
  Private txtDetail1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  ''' <summary>
  ''' Footer box N sums pAmountBilled over GroupHeaderN. Its section shows only when the BCTotal
  ''' value for the group placed in slot N is 1.
  ''' </summary>
  Private txtGroupFooter5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblGroupFooter5 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtGroupFooter4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblGroupFooter4 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtGroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblGroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtGroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblGroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtGroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblGroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtInvoiceGroupFooter As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblInvoiceGroupFooter As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

  ''' <summary>
  ''' The loadLanguage call passes a map keyed by control name, and in it only lblInvoiceGroupFooter
  ''' carries text entries.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    'This call is required by the Web Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    Me.loadLanguage("{'txtGroupHeader3':{},'txtGroupHeader2':{},'txtGroupHeader5':{},'txtGroupHeader4':{},'txtInvoiceGroupFooter':{},'txtGroupFooter1':{},'txtGroupFooter3':{},'txtGroupFooter2':{},'txtGroupFooter5':{},'txtGroupFooter4':{},'txtColHeading8':{},'txtGroupHeader12':{},'txtGroupHeader32':{},'txtGroupHeader22':{},'txtGroupHeader52':{},'txtGroupHeader42':{},'txtColHeading4':{},'txtColHeading5':{},'txtColHeading7':{},'txtDetail5':{},'txtDetail4':{},'txtDetail3':{},'txtColHeading3':{},'txtColHeading1':{},'txtColHeading6':{},'txtDetail7':{},'txtDetail6':{},'lblInvoiceGroupFooter':{'FR':'Ordonnance de diffusion Subtotal:','stringKey':34250,'text':'Broadcast Order Subtotal:','ES':'Subtotal de orden de difusión:','DE':'Broadcast Order Zwischensumme:'},'txtColHeading2':{},'txtDetail1':{},'txtDetail2':{},'txtGroupHeader1':{},'txtDetail8':{}}")

  End Sub

  'NOTE: The following procedure is required by the Web Form Designer
  'It can be modified using the Web Form Designer.
  'Do not modify it using the code editor.
  Private Sub InitializeComponent()
    Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptInvoiceDetailBC))
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.txtDetail1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDetail2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDetail3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDetail4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDetail5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDetail6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDetail7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDetail8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.InvoiceLineHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.txtColHeading1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtColHeading2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtColHeading3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtColHeading4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtColHeading5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtColHeading6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtColHeading7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtColHeading8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.InvoiceLineFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.txtInvoiceGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblInvoiceGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.txtGroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtGroupHeader12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.txtGroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblGroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.txtGroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtGroupHeader22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.txtGroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblGroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.txtGroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtGroupHeader32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.txtGroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblGroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.GroupHeader4 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.txtGroupHeader4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtGroupHeader42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupFooter4 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.txtGroupFooter4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblGroupFooter4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.GroupHeader5 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.txtGroupHeader5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtGroupHeader52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupFooter5 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.txtGroupFooter5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblGroupFooter5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    CType(Me.txtDetail1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail7, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail8, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading7, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtColHeading8, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtInvoiceGroupFooter, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblInvoiceGroupFooter, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader12, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblGroupFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader22, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblGroupFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader32, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblGroupFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader42, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupFooter4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblGroupFooter4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupHeader52, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroupFooter5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblGroupFooter5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.CanShrink = True
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail1, Me.txtDetail2, Me.txtDetail3, Me.txtDetail4, Me.txtDetail5, Me.txtDetail6, Me.txtDetail7, Me.txtDetail8})
    Me.Detail.Height = 0.2076389!
    Me.Detail.KeepTogether = True
    Me.Detail.Name = "Detail"
    '
    'txtDetail1
    '
    Me.txtDetail1.ClassName = "Details"
    Me.txtDetail1.Height = 0.15625!
    Me.txtDetail1.Left = 0!
    Me.txtDetail1.Name = "txtDetail1"
    Me.txtDetail1.Text = Nothing
    Me.txtDetail1.Top = 0!
    Me.txtDetail1.Visible = False
    Me.txtDetail1.Width = 2.78125!
    '
    'txtDetail2
    '
    Me.txtDetail2.ClassName = "Details"
    Me.txtDetail2.Height = 0.15625!
    Me.txtDetail2.Left = 0!
    Me.txtDetail2.Name = "txtDetail2"
    Me.txtDetail2.Text = Nothing
    Me.txtDetail2.Top = 0!
    Me.txtDetail2.Visible = False
    Me.txtDetail2.Width = 2.78125!
    '
    'txtDetail3
    '
    Me.txtDetail3.ClassName = "Details"
    Me.txtDetail3.Height = 0.15625!
    Me.txtDetail3.Left = 0!
    Me.txtDetail3.Name = "txtDetail3"
    Me.txtDetail3.Text = Nothing
    Me.txtDetail3.Top = 0!
    Me.txtDetail3.Visible = False
    Me.txtDetail3.Width = 2.78125!
    '
    'txtDetail4
    '
    Me.txtDetail4.ClassName = "Details"
    Me.txtDetail4.Height = 0.15625!
    Me.txtDetail4.Left = 0!
    Me.txtDetail4.Name = "txtDetail4"
    Me.txtDetail4.Text = Nothing
    Me.txtDetail4.Top = 0!
    Me.txtDetail4.Visible = False
    Me.txtDetail4.Width = 2.78125!
    '
    'txtDetail5
    '
    Me.txtDetail5.ClassName = "Details"
    Me.txtDetail5.Height = 0.15625!
    Me.txtDetail5.Left = 0!
    Me.txtDetail5.Name = "txtDetail5"
    Me.txtDetail5.Text = Nothing
    Me.txtDetail5.Top = 0!
    Me.txtDetail5.Visible = False
    Me.txtDetail5.Width = 2.78125!
    '
    'txtDetail6
    '
    Me.txtDetail6.ClassName = "Details"
    Me.txtDetail6.Height = 0.15625!
    Me.txtDetail6.Left = 0!
    Me.txtDetail6.Name = "txtDetail6"
    Me.txtDetail6.Text = Nothing
    Me.txtDetail6.Top = 0!
    Me.txtDetail6.Visible = False
    Me.txtDetail6.Width = 2.78125!
    '
    'txtDetail7
    '
    Me.txtDetail7.ClassName = "Details"
    Me.txtDetail7.Height = 0.15625!
    Me.txtDetail7.Left = 0!
    Me.txtDetail7.Name = "txtDetail7"
    Me.txtDetail7.Text = Nothing
    Me.txtDetail7.Top = 0!
    Me.txtDetail7.Visible = False
    Me.txtDetail7.Width = 2.78125!
    '
    'txtDetail8
    '
    Me.txtDetail8.ClassName = "Details"
    Me.txtDetail8.Height = 0.156!
    Me.txtDetail8.Left = 0!
    Me.txtDetail8.Name = "txtDetail8"
    Me.txtDetail8.Text = Nothing
    Me.txtDetail8.Top = 0!
    Me.txtDetail8.Visible = False
    Me.txtDetail8.Width = 2.781!
    '
    'InvoiceLineHeader
    '
    Me.InvoiceLineHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label6, Me.txtColHeading1, Me.txtColHeading2, Me.txtColHeading3, Me.txtColHeading4, Me.txtColHeading5, Me.txtColHeading6, Me.txtColHeading7, Me.txtColHeading8})
    Me.InvoiceLineHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
    Me.InvoiceLineHeader.Height = 0.4270833!
    Me.InvoiceLineHeader.KeepTogether = True
    Me.InvoiceLineHeader.Name = "InvoiceLineHeader"
    '
    'Label6
    '
    Me.Label6.ClassName = "DetailsHeader"
    Me.Label6.Height = 0.2!
    Me.Label6.HyperLink = Nothing
    Me.Label6.Left = 0!
    Me.Label6.Name = "Label6"
    Me.Label6.Style = ""
    Me.Label6.Text = "Broadcast Orders"
    Me.Label6.Top = 0!
    Me.Label6.Width = 7.03125!
    '
    'txtColHeading1
    '
    Me.txtColHeading1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading1.ClassName = "DetailsHeader"
    Me.txtColHeading1.Height = 0.2!
    Me.txtColHeading1.Left = 0!
    Me.txtColHeading1.Name = "txtColHeading1"
    Me.txtColHeading1.Style = "text-align: center"
    Me.txtColHeading1.Text = Nothing
    Me.txtColHeading1.Top = 0.2!
    Me.txtColHeading1.Visible = False
    Me.txtColHeading1.Width = 2.78125!
    '
    'txtColHeading2
    '
    Me.txtColHeading2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading2.ClassName = "DetailsHeader"
    Me.txtColHeading2.Height = 0.2!
    Me.txtColHeading2.Left = 0!
    Me.txtColHeading2.Name = "txtColHeading2"
    Me.txtColHeading2.Style = "text-align: center"
    Me.txtColHeading2.Text = Nothing
    Me.txtColHeading2.Top = 0.2!
    Me.txtColHeading2.Visible = False
    Me.txtColHeading2.Width = 2.78125!
    '
    'txtColHeading3
    '
    Me.txtColHeading3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading3.ClassName = "DetailsHeader"
    Me.txtColHeading3.Height = 0.2!
    Me.txtColHeading3.Left = 0!
    Me.txtColHeading3.Name = "txtColHeading3"
    Me.txtColHeading3.Style = "text-align: center"
    Me.txtColHeading3.Text = Nothing
    Me.txtColHeading3.Top = 0.2!
    Me.txtColHeading3.Visible = False
    Me.txtColHeading3.Width = 2.78125!
    '
    'txtColHeading4
    '
    Me.txtColHeading4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading4.ClassName = "DetailsHeader"
    Me.txtColHeading4.Height = 0.2!
    Me.txtColHeading4.Left = 0!
    Me.txtColHeading4.Name = "txtColHeading4"
    Me.txtColHeading4.Style = "text-align: center"
    Me.txtColHeading4.Text = Nothing
    Me.txtColHeading4.Top = 0.2!
    Me.txtColHeading4.Visible = False
    Me.txtColHeading4.Width = 2.78125!
    '
    'txtColHeading5
    '
    Me.txtColHeading5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading5.ClassName = "DetailsHeader"
    Me.txtColHeading5.Height = 0.2!
    Me.txtColHeading5.Left = 0!
    Me.txtColHeading5.Name = "txtColHeading5"
    Me.txtColHeading5.Style = "text-align: center"
    Me.txtColHeading5.Text = Nothing
    Me.txtColHeading5.Top = 0.2!
    Me.txtColHeading5.Visible = False
    Me.txtColHeading5.Width = 2.78125!
    '
    'txtColHeading6
    '
    Me.txtColHeading6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading6.ClassName = "DetailsHeader"
    Me.txtColHeading6.Height = 0.2!
    Me.txtColHeading6.Left = 0!
    Me.txtColHeading6.Name = "txtColHeading6"
    Me.txtColHeading6.Style = "text-align: center"
    Me.txtColHeading6.Text = Nothing
    Me.txtColHeading6.Top = 0.2!
    Me.txtColHeading6.Visible = False
    Me.txtColHeading6.Width = 2.78125!
    '
    'txtColHeading7
    '
    Me.txtColHeading7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading7.ClassName = "DetailsHeader"
    Me.txtColHeading7.Height = 0.2!
    Me.txtColHeading7.Left = 0!
    Me.txtColHeading7.Name = "txtColHeading7"
    Me.txtColHeading7.Style = "text-align: center"
    Me.txtColHeading7.Text = Nothing
    Me.txtColHeading7.Top = 0.2!
    Me.txtColHeading7.Visible = False
    Me.txtColHeading7.Width = 2.78125!
    '
    'txtColHeading8
    '
    Me.txtColHeading8.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtColHeading8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtColHeading8.ClassName = "DetailsHeader"
    Me.txtColHeading8.Height = 0.2!
    Me.txtColHeading8.Left = 0!
    Me.txtColHeading8.Name = "txtColHeading8"
    Me.txtColHeading8.Style = "color: Black; text-align: center"
    Me.txtColHeading8.Text = Nothing
    Me.txtColHeading8.Top = 0.2!
    Me.txtColHeading8.Visible = False
    Me.txtColHeading8.Width = 2.78125!
    '
    'InvoiceLineFooter
    '
    Me.InvoiceLineFooter.CanGrow = False
    Me.InvoiceLineFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtInvoiceGroupFooter, Me.lblInvoiceGroupFooter})
    Me.InvoiceLineFooter.Height = 0.5!
    Me.InvoiceLineFooter.KeepTogether = True
    Me.InvoiceLineFooter.Name = "InvoiceLineFooter"
    '
    'txtInvoiceGroupFooter
    '
    Me.txtInvoiceGroupFooter.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtInvoiceGroupFooter.CanGrow = False
    Me.txtInvoiceGroupFooter.ClassName = "Details"
    Me.txtInvoiceGroupFooter.DataField = "pAmountBilled"
    Me.txtInvoiceGroupFooter.Height = 0.2!
    Me.txtInvoiceGroupFooter.Left = 6.010417!
    Me.txtInvoiceGroupFooter.Name = "txtInvoiceGroupFooter"
    Me.txtInvoiceGroupFooter.OutputFormat = "c"
    Me.txtInvoiceGroupFooter.Style = "text-align: right"
    Me.txtInvoiceGroupFooter.SummaryGroup = "InvoiceLineHeader"
    Me.txtInvoiceGroupFooter.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtInvoiceGroupFooter.Text = Nothing
    Me.txtInvoiceGroupFooter.Top = 0!
    Me.txtInvoiceGroupFooter.Width = 1.0!
    '
    'lblInvoiceGroupFooter
    '
    Me.lblInvoiceGroupFooter.CanGrow = False
    Me.lblInvoiceGroupFooter.ClassName = "Details"
    Me.lblInvoiceGroupFooter.Height = 0.1875!
    Me.lblInvoiceGroupFooter.Left = 3.9375!
    Me.lblInvoiceGroupFooter.Name = "lblInvoiceGroupFooter"
    Me.lblInvoiceGroupFooter.Style = "text-align: right"
    Me.lblInvoiceGroupFooter.Text = "Broadcast Order Subtotal:"
    Me.lblInvoiceGroupFooter.Top = 0!
    Me.lblInvoiceGroupFooter.Width = 2.041667!
    '
    'GroupHeader1
    '
    Me.GroupHeader1.CanGrow = False
    Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader1, Me.txtGroupHeader12})
    Me.GroupHeader1.DataField = ""
    Me.GroupHeader1.Height = 0.1875!
    Me.GroupHeader1.Name = "GroupHeader1"
    Me.GroupHeader1.Visible = False
    '
    'txtGroupHeader1
    '
    Me.txtGroupHeader1.ClassName = "DetailsHeader"
    Me.txtGroupHeader1.Height = 0.15625!
    Me.txtGroupHeader1.Left = 0!
    Me.txtGroupHeader1.Name = "txtGroupHeader1"
    Me.txtGroupHeader1.OutputFormat = ""
    Me.txtGroupHeader1.Text = Nothing
    Me.txtGroupHeader1.Top = 0!
    Me.txtGroupHeader1.Width = 4.739583!
    '
    'txtGroupHeader12
    '
    Me.txtGroupHeader12.ClassName = "Details"
    Me.txtGroupHeader12.Height = 0.16!
    Me.txtGroupHeader12.Left = 6.01!
    Me.txtGroupHeader12.Name = "txtGroupHeader12"
    Me.txtGroupHeader12.OutputFormat = "c"
    Me.txtGroupHeader12.Style = "text-align: right"
    Me.txtGroupHeader12.Text = Nothing
    Me.txtGroupHeader12.Top = 0!
    Me.txtGroupHeader12.Width = 1.0!
    '
    'GroupFooter1
    '
    Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupFooter1, Me.lblGroupFooter1})
    Me.GroupFooter1.Height = 0.275!
    Me.GroupFooter1.KeepTogether = True
    Me.GroupFooter1.Name = "GroupFooter1"
    Me.GroupFooter1.Visible = False
    '
    'txtGroupFooter1
    '
    Me.txtGroupFooter1.ClassName = "Details"
    Me.txtGroupFooter1.DataField = "pAmountBilled"
    Me.txtGroupFooter1.Height = 0.2!
    Me.txtGroupFooter1.Left = 6.010417!
    Me.txtGroupFooter1.Name = "txtGroupFooter1"
    Me.txtGroupFooter1.OutputFormat = "c"
    Me.txtGroupFooter1.Style = "text-align: right"
    Me.txtGroupFooter1.SummaryGroup = "GroupHeader1"
    Me.txtGroupFooter1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGroupFooter1.Text = Nothing
    Me.txtGroupFooter1.Top = 0.03750001!
    Me.txtGroupFooter1.Width = 1.0!
    '
    'lblGroupFooter1
    '
    Me.lblGroupFooter1.ClassName = "Details"
    Me.lblGroupFooter1.Height = 0.2!
    Me.lblGroupFooter1.HyperLink = Nothing
    Me.lblGroupFooter1.Left = 4.979167!
    Me.lblGroupFooter1.Name = "lblGroupFooter1"
    Me.lblGroupFooter1.Style = "text-align: right"
    Me.lblGroupFooter1.Text = "Total:"
    Me.lblGroupFooter1.Top = 0.03750001!
    Me.lblGroupFooter1.Width = 1.0!
    '
    'GroupHeader2
    '
    Me.GroupHeader2.CanGrow = False
    Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader2, Me.txtGroupHeader22})
    Me.GroupHeader2.DataField = ""
    Me.GroupHeader2.Height = 0.1875!
    Me.GroupHeader2.Name = "GroupHeader2"
    Me.GroupHeader2.Visible = False
    '
    'txtGroupHeader2
    '
    Me.txtGroupHeader2.ClassName = "DetailsHeader"
    Me.txtGroupHeader2.Height = 0.15625!
    Me.txtGroupHeader2.Left = 0!
    Me.txtGroupHeader2.Name = "txtGroupHeader2"
    Me.txtGroupHeader2.OutputFormat = ""
    Me.txtGroupHeader2.Text = Nothing
    Me.txtGroupHeader2.Top = 0!
    Me.txtGroupHeader2.Width = 4.739583!
    '
    'txtGroupHeader22
    '
    Me.txtGroupHeader22.ClassName = "Details"
    Me.txtGroupHeader22.Height = 0.16!
    Me.txtGroupHeader22.Left = 6.010417!
    Me.txtGroupHeader22.Name = "txtGroupHeader22"
    Me.txtGroupHeader22.OutputFormat = "c"
    Me.txtGroupHeader22.Style = "text-align: right"
    Me.txtGroupHeader22.Text = Nothing
    Me.txtGroupHeader22.Top = 0!
    Me.txtGroupHeader22.Width = 1.0!
    '
    'GroupFooter2
    '
    Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupFooter2, Me.lblGroupFooter2})
    Me.GroupFooter2.Height = 0.275!
    Me.GroupFooter2.KeepTogether = True
    Me.GroupFooter2.Name = "GroupFooter2"
    Me.GroupFooter2.Visible = False
    '
    'txtGroupFooter2
    '
    Me.txtGroupFooter2.ClassName = "Details"
    Me.txtGroupFooter2.DataField = "pAmountBilled"
    Me.txtGroupFooter2.Height = 0.2!
    Me.txtGroupFooter2.Left = 6.010417!
    Me.txtGroupFooter2.Name = "txtGroupFooter2"
    Me.txtGroupFooter2.OutputFormat = "c"
    Me.txtGroupFooter2.Style = "text-align: right"
    Me.txtGroupFooter2.SummaryGroup = "GroupHeader2"
    Me.txtGroupFooter2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGroupFooter2.Text = Nothing
    Me.txtGroupFooter2.Top = 0.03750001!
    Me.txtGroupFooter2.Width = 1.0!
    '
    'lblGroupFooter2
    '
    Me.lblGroupFooter2.ClassName = "Details"
    Me.lblGroupFooter2.Height = 0.2!
    Me.lblGroupFooter2.HyperLink = Nothing
    Me.lblGroupFooter2.Left = 4.979167!
    Me.lblGroupFooter2.Name = "lblGroupFooter2"
    Me.lblGroupFooter2.Style = "text-align: right"
    Me.lblGroupFooter2.Text = "Total:"
    Me.lblGroupFooter2.Top = 0.03750001!
    Me.lblGroupFooter2.Width = 1.0!
    '
    'GroupHeader3
    '
    Me.GroupHeader3.CanGrow = False
    Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader3, Me.txtGroupHeader32})
    Me.GroupHeader3.DataField = ""
    Me.GroupHeader3.Height = 0.1875!
    Me.GroupHeader3.Name = "GroupHeader3"
    Me.GroupHeader3.Visible = False
    '
    'txtGroupHeader3
    '
    Me.txtGroupHeader3.ClassName = "DetailsHeader"
    Me.txtGroupHeader3.Height = 0.15625!
    Me.txtGroupHeader3.Left = 0!
    Me.txtGroupHeader3.Name = "txtGroupHeader3"
    Me.txtGroupHeader3.OutputFormat = ""
    Me.txtGroupHeader3.Text = Nothing
    Me.txtGroupHeader3.Top = 0!
    Me.txtGroupHeader3.Width = 4.739583!
    '
    'txtGroupHeader32
    '
    Me.txtGroupHeader32.ClassName = "Details"
    Me.txtGroupHeader32.Height = 0.16!
    Me.txtGroupHeader32.Left = 6.010417!
    Me.txtGroupHeader32.Name = "txtGroupHeader32"
    Me.txtGroupHeader32.OutputFormat = "c"
    Me.txtGroupHeader32.Style = "text-align: right"
    Me.txtGroupHeader32.Text = Nothing
    Me.txtGroupHeader32.Top = 0!
    Me.txtGroupHeader32.Width = 1.0!
    '
    'GroupFooter3
    '
    Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupFooter3, Me.lblGroupFooter3})
    Me.GroupFooter3.Height = 0.275!
    Me.GroupFooter3.KeepTogether = True
    Me.GroupFooter3.Name = "GroupFooter3"
    Me.GroupFooter3.Visible = False
    '
    'txtGroupFooter3
    '
    Me.txtGroupFooter3.ClassName = "Details"
    Me.txtGroupFooter3.DataField = "pAmountBilled"
    Me.txtGroupFooter3.Height = 0.2!
    Me.txtGroupFooter3.Left = 6.020833!
    Me.txtGroupFooter3.Name = "txtGroupFooter3"
    Me.txtGroupFooter3.OutputFormat = "c"
    Me.txtGroupFooter3.Style = "text-align: right"
    Me.txtGroupFooter3.SummaryGroup = "GroupHeader3"
    Me.txtGroupFooter3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGroupFooter3.Text = Nothing
    Me.txtGroupFooter3.Top = 0.03750001!
    Me.txtGroupFooter3.Width = 1.0!
    '
    'lblGroupFooter3
    '
    Me.lblGroupFooter3.ClassName = "Details"
    Me.lblGroupFooter3.Height = 0.2!
    Me.lblGroupFooter3.HyperLink = Nothing
    Me.lblGroupFooter3.Left = 4.979167!
    Me.lblGroupFooter3.Name = "lblGroupFooter3"
    Me.lblGroupFooter3.Style = "text-align: right"
    Me.lblGroupFooter3.Text = "Total:"
    Me.lblGroupFooter3.Top = 0.03750001!
    Me.lblGroupFooter3.Width = 1.0!
    '
    'GroupHeader4
    '
    Me.GroupHeader4.CanGrow = False
    Me.GroupHeader4.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader4, Me.txtGroupHeader42})
    Me.GroupHeader4.DataField = ""
    Me.GroupHeader4.Height = 0.1875!
    Me.GroupHeader4.Name = "GroupHeader4"
    Me.GroupHeader4.Visible = False
    '
    'txtGroupHeader4
    '
    Me.txtGroupHeader4.ClassName = "DetailsHeader"
    Me.txtGroupHeader4.Height = 0.15625!
    Me.txtGroupHeader4.Left = 0!
    Me.txtGroupHeader4.Name = "txtGroupHeader4"
    Me.txtGroupHeader4.OutputFormat = ""
    Me.txtGroupHeader4.Text = Nothing
    Me.txtGroupHeader4.Top = 0!
    Me.txtGroupHeader4.Width = 4.739583!
    '
    'txtGroupHeader42
    '
    Me.txtGroupHeader42.ClassName = "Details"
    Me.txtGroupHeader42.Height = 0.16!
    Me.txtGroupHeader42.Left = 6.010417!
    Me.txtGroupHeader42.Name = "txtGroupHeader42"
    Me.txtGroupHeader42.OutputFormat = "c"
    Me.txtGroupHeader42.Style = "text-align: right"
    Me.txtGroupHeader42.Text = Nothing
    Me.txtGroupHeader42.Top = 0!
    Me.txtGroupHeader42.Width = 1.0!
    '
    'GroupFooter4
    '
    Me.GroupFooter4.CanGrow = False
    Me.GroupFooter4.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupFooter4, Me.lblGroupFooter4})
    Me.GroupFooter4.Height = 0.2708333!
    Me.GroupFooter4.KeepTogether = True
    Me.GroupFooter4.Name = "GroupFooter4"
    Me.GroupFooter4.Visible = False
    '
    'txtGroupFooter4
    '
    Me.txtGroupFooter4.ClassName = "Details"
    Me.txtGroupFooter4.DataField = "pAmountBilled"
    Me.txtGroupFooter4.Height = 0.2!
    Me.txtGroupFooter4.Left = 6.020833!
    Me.txtGroupFooter4.Name = "txtGroupFooter4"
    Me.txtGroupFooter4.OutputFormat = "c"
    Me.txtGroupFooter4.Style = "text-align: right"
    Me.txtGroupFooter4.SummaryGroup = "GroupHeader4"
    Me.txtGroupFooter4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGroupFooter4.Text = Nothing
    Me.txtGroupFooter4.Top = 0.03750001!
    Me.txtGroupFooter4.Width = 1.0!
    '
    'lblGroupFooter4
    '
    Me.lblGroupFooter4.ClassName = "Details"
    Me.lblGroupFooter4.Height = 0.2!
    Me.lblGroupFooter4.HyperLink = Nothing
    Me.lblGroupFooter4.Left = 4.96875!
    Me.lblGroupFooter4.Name = "lblGroupFooter4"
    Me.lblGroupFooter4.Style = "text-align: right"
    Me.lblGroupFooter4.Text = "Total:"
    Me.lblGroupFooter4.Top = 0.03750001!
    Me.lblGroupFooter4.Width = 1.0!
    '
    'GroupHeader5
    '
    Me.GroupHeader5.CanGrow = False
    Me.GroupHeader5.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader5, Me.txtGroupHeader52})
    Me.GroupHeader5.DataField = ""
    Me.GroupHeader5.Height = 0.1875!
    Me.GroupHeader5.Name = "GroupHeader5"
    Me.GroupHeader5.Visible = False
    '
    'txtGroupHeader5
    '
    Me.txtGroupHeader5.ClassName = "DetailsHeader"
    Me.txtGroupHeader5.Height = 0.15625!
    Me.txtGroupHeader5.Left = 0!
    Me.txtGroupHeader5.Name = "txtGroupHeader5"
    Me.txtGroupHeader5.OutputFormat = ""
    Me.txtGroupHeader5.Text = Nothing
    Me.txtGroupHeader5.Top = 0!
    Me.txtGroupHeader5.Width = 4.739583!
    '
    'txtGroupHeader52
    '
    Me.txtGroupHeader52.ClassName = "Details"
    Me.txtGroupHeader52.Height = 0.16!
    Me.txtGroupHeader52.Left = 6.010417!
    Me.txtGroupHeader52.Name = "txtGroupHeader52"
    Me.txtGroupHeader52.OutputFormat = "c"
    Me.txtGroupHeader52.Style = "text-align: right"
    Me.txtGroupHeader52.Text = Nothing
    Me.txtGroupHeader52.Top = 0!
    Me.txtGroupHeader52.Width = 1.0!
    '
    'GroupFooter5
    '
    Me.GroupFooter5.CanGrow = False
    Me.GroupFooter5.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupFooter5, Me.lblGroupFooter5})
    Me.GroupFooter5.Height = 0.275!
    Me.GroupFooter5.KeepTogether = True
    Me.GroupFooter5.Name = "GroupFooter5"
    Me.GroupFooter5.Visible = False
    '
    'txtGroupFooter5
    '
    Me.txtGroupFooter5.ClassName = "Details"
    Me.txtGroupFooter5.DataField = "pAmountBilled"
    Me.txtGroupFooter5.Height = 0.2!
    Me.txtGroupFooter5.Left = 6.020833!
    Me.txtGroupFooter5.Name = "txtGroupFooter5"
    Me.txtGroupFooter5.OutputFormat = "c"
    Me.txtGroupFooter5.Style = "text-align: right"
    Me.txtGroupFooter5.SummaryGroup = "GroupHeader5"
    Me.txtGroupFooter5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGroupFooter5.Text = Nothing
    Me.txtGroupFooter5.Top = 0.03750001!
    Me.txtGroupFooter5.Width = 1.0!
    '
    'lblGroupFooter5
    '
    Me.lblGroupFooter5.ClassName = "Details"
    Me.lblGroupFooter5.Height = 0.2!
    Me.lblGroupFooter5.HyperLink = Nothing
    Me.lblGroupFooter5.Left = 4.96875!
    Me.lblGroupFooter5.Name = "lblGroupFooter5"
    Me.lblGroupFooter5.Style = "text-align: right"
    Me.lblGroupFooter5.Text = "Total:"
    Me.lblGroupFooter5.Top = 0.03750001!
    Me.lblGroupFooter5.Width = 1.0!
    '
    'rptInvoiceDetailBC
    '
    OleDBDataSource1.ConnectionString = ""
    OleDBDataSource1.SQL = ""
    Me.DataSource = OleDBDataSource1
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 7.01!
    Me.Sections.Add(Me.InvoiceLineHeader)
    Me.Sections.Add(Me.GroupHeader1)
    Me.Sections.Add(Me.GroupHeader2)
    Me.Sections.Add(Me.GroupHeader3)
    Me.Sections.Add(Me.GroupHeader4)
    Me.Sections.Add(Me.GroupHeader5)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.GroupFooter5)
    Me.Sections.Add(Me.GroupFooter4)
    Me.Sections.Add(Me.GroupFooter3)
    Me.Sections.Add(Me.GroupFooter2)
    Me.Sections.Add(Me.GroupFooter1)
    Me.Sections.Add(Me.InvoiceLineFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryLine", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDesc", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailLine", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailDesc", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailsHeader", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Details", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold", "Label", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
    CType(Me.txtDetail1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail7, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail8, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading7, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtColHeading8, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtInvoiceGroupFooter, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblInvoiceGroupFooter, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader12, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupFooter1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblGroupFooter1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader22, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupFooter2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblGroupFooter2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader32, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupFooter3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblGroupFooter3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader42, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupFooter4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblGroupFooter4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupHeader52, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroupFooter5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblGroupFooter5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub


#End Region

  ''' <summary>
  ''' Runs once, before data is read, and does all the layout in this order: styles, posted flags,
  ''' session, grouping choice and sort, DataView sort, detail columns, and finally currency
  ''' formats. The sort string must be complete before moDV.Sort is set. The columns must be placed
  ''' before removeCurrencyFormats scans them.
  ''' </summary>
  Private Sub rptExpenseDetail_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportStart

    Dim i As Short

    ' Fonts are copied from ParentReport for every style. This report must therefore run as a
    ' subreport whose parent defines the same style names.
    For i = 0 To Me.StyleSheet.Count - 1
      SetStyle(Me.StyleSheet(i).Name)

    Next


    'Get the fields posted to the report
    miHideDetails = OverrideNull(moFlds.Item("BCHideDetails"), 0)
    miGroupByOrder = OverrideNull(moFlds.Item("BCGroupByOrder"), 0)


    ' UserDate columns read their headings through s. Either this branch or the caller must supply
    ' s before such a column is formatted.
    If mlUserKey > 0 Then
      ' Any session the caller stored in s is replaced here.
      s = New DBSession
      s.LoadUser(mlUserKey, False)
    End If


    ' Grouping by order ignores every group selection and always shows the detail rows.
    If miGroupByOrder = 1 Then
      ' Order mode adds no group, so the sort is this single key and DetailOrderDate is not
      ' appended.
      msSort = "PurchaseOrderNumber"
      ' Resetting the flag lets FetchData build the date text and lets the detail columns be
      ' formatted below.
      miHideDetails = 0
      ' These sections already start hidden from InitializeComponent. Hiding them again here keeps
      ' order mode free of any group break.
      Me.GroupHeader1.Visible = False
      Me.GroupHeader2.Visible = False
      Me.GroupHeader3.Visible = False
      Me.GroupHeader4.Visible = False
      Me.GroupHeader5.Visible = False
      Me.GroupFooter1.Visible = False
      Me.GroupFooter2.Visible = False
      Me.GroupFooter3.Visible = False
      Me.GroupFooter4.Visible = False
      Me.GroupFooter5.Visible = False
      Me.Detail.Visible = True
    Else

      ' Do the detail grouping
      If miHideDetails = 1 Then
        ' All five rollup boxes are shown first. FormatGroup then hides the ones in outer slots,
        ' leaving only the innermost amount visible.
        txtGroupHeader12.Visible = True
        txtGroupHeader22.Visible = True
        txtGroupHeader32.Visible = True
        txtGroupHeader42.Visible = True
        txtGroupHeader52.Visible = True
        Detail.Visible = False
        ' With no detail rows, there is nothing for the header to be kept with, so keep-together
        ' is cleared.
        InvoiceLineHeader.KeepTogether = False
        InvoiceLineHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.None
      Else
        txtGroupHeader12.Visible = False
        txtGroupHeader22.Visible = False
        txtGroupHeader32.Visible = False
        txtGroupHeader42.Visible = False
        txtGroupHeader52.Visible = False
        Detail.Visible = True
      End If

      ' miGroupMax is the count of groups chosen. FormatGroup packs
      ' the chosen groups into GroupHeader1 upward, skipping empty slots.
      If OverrideNull(moFlds.Item("BCGroup1"), 0) > 0 Then miGroupMax = miGroupMax + 1
      ' For example, BCGroup1 = 3, BCGroup2 = 0 and BCGroup3 = 8 give miGroupMax = 2, and the two
      ' groups land in slots 1 and 2.
      If OverrideNull(moFlds.Item("BCGroup2"), 0) > 0 Then miGroupMax = miGroupMax + 1
      If OverrideNull(moFlds.Item("BCGroup3"), 0) > 0 Then miGroupMax = miGroupMax + 1
      If OverrideNull(moFlds.Item("BCGroup4"), 0) > 0 Then miGroupMax = miGroupMax + 1
      If OverrideNull(moFlds.Item("BCGroup5"), 0) > 0 Then miGroupMax = miGroupMax + 1
      ' The month columns must exist in the table before FormatGroup adds them to msSort and
      ' before moDV.Sort is set below. Setting a DataView sort on a column the table lacks throws.
      If UsesMonthGrouping() Then EnsureDetailOrderMonthGroupingFields()

      ' Each chosen group is packed into the next free slot, but its rollup field name follows the
      ' posted slot. With BCGroup1 = 0 and BCGroup2 = 4, the market group fills GroupHeader1 while
      ' its header amount binds to aRollup2.
      If OverrideNull(moFlds.Item("BCGroup1"), 0) > 0 Then FormatGroup(Convert.ToInt32(moFlds.Item("BCGroup1")), OverrideNull(moFlds.Item("BCTotal1"), 0), "aRollup1")
      If OverrideNull(moFlds.Item("BCGroup2"), 0) > 0 Then FormatGroup(Convert.ToInt32(moFlds.Item("BCGroup2")), OverrideNull(moFlds.Item("BCTotal2"), 0), "aRollup2")
      If OverrideNull(moFlds.Item("BCGroup3"), 0) > 0 Then FormatGroup(Convert.ToInt32(moFlds.Item("BCGroup3")), OverrideNull(moFlds.Item("BCTotal3"), 0), "aRollup3")
      If OverrideNull(moFlds.Item("BCGroup4"), 0) > 0 Then FormatGroup(Convert.ToInt32(moFlds.Item("BCGroup4")), OverrideNull(moFlds.Item("BCTotal4"), 0), "aRollup4")
      If OverrideNull(moFlds.Item("BCGroup5"), 0) > 0 Then FormatGroup(Convert.ToInt32(moFlds.Item("BCGroup5")), OverrideNull(moFlds.Item("BCTotal5"), 0), "aRollup5")

      ' DetailOrderDate is appended only after at least one group has been added. With no groups,
      ' the default sort already ends with it.
      AddDetailDateSort()
    End If

    ' DataSource must be a DataView here. EnsureDetailOrderMonthGroupingFields silently skips any
    ' other source.
    moDV = Me.DataSource
    ' This one sort string orders the rows for every group break. For groups Market then Month, it
    ' is MarketName,DetailOrderMonthSort,DetailOrderDate.
    moDV.Sort = msSort

    ' Detail columns are configured only when detail rows will print.
    If miHideDetails = 0 Then
      ' Format each  column
      If Len(OverrideNull(moFlds.Item("BCCol1"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol1"), OverrideNull(moFlds.Item("BCColWidth1"), 1, 2))
      ' Posted columns take slots in the order BCCol1 to BCCol8, skipping empty names. So an empty
      ' BCCol1 and a set BCCol2 put that column in slot 1 at Left 0.
      If Len(OverrideNull(moFlds.Item("BCCol2"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol2"), OverrideNull(moFlds.Item("BCColWidth2"), 1, 2))
      If Len(OverrideNull(moFlds.Item("BCCol3"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol3"), OverrideNull(moFlds.Item("BCColWidth3"), 1, 2))
      If Len(OverrideNull(moFlds.Item("BCCol4"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol4"), OverrideNull(moFlds.Item("BCColWidth4"), 1, 2))
      If Len(OverrideNull(moFlds.Item("BCCol5"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol5"), OverrideNull(moFlds.Item("BCColWidth5"), 1, 2))
      If Len(OverrideNull(moFlds.Item("BCCol6"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol6"), OverrideNull(moFlds.Item("BCColWidth6"), 1, 2))
      If Len(OverrideNull(moFlds.Item("BCCol7"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol7"), OverrideNull(moFlds.Item("BCColWidth7"), 1, 2))
      If Len(OverrideNull(moFlds.Item("BCCol8"), "")) > 0 Then FormatColumn(moFlds.Item("BCCol8"), OverrideNull(moFlds.Item("BCColWidth8"), 1, 2))

      ' With no columns chosen, the defaults fill 1.2 + 0.7 + 0.7 + 1.9 + 0.8 + 0.7 + 1.0 = 7.0
      ' inches, which fits within PrintWidth 7.01.
      If miColumnCnt = 0 Then

        ' The defaults go through the same FormatColumn path, so StartEndDate still becomes
        ' moStartEndDateCtrl and pAmountBilled still moves the footer totals.
        FormatColumn("StartEndDate", 1.2)
        FormatColumn("OrderDays", 0.7)
        FormatColumn("OrderTime", 0.7)
        FormatColumn("ShortDescription", 1.9)
        FormatColumn("PurchaseOrderNumber", 0.8)
        FormatColumn("pQuantity", 0.7)
        ' This column starts at 1.2 + 0.7 + 0.7 + 1.9 + 0.8 + 0.7 = 6.0, so each 1.8-wide group
        ' footer label spans 4.2 to 6.0.
        FormatColumn("pAmountBilled", 1.0)
        ' Defaults
      End If
      ' Else = no complex grids - just the default fields
    End If

    ' This must run after all columns are formatted, because FormatColumn can set "c" on a detail
    ' box. It changes only "c" to "n" and leaves "d" and "0" formats alone.
    If mbRemoveCurrencyFormats Then removeCurrencyFormats(Me)

  End Sub

  ''' <summary>
  ''' Walks every section of rpt and changes only TextBox formats, because the TypeOf test skips
  ''' Labels. A Nothing argument falls back to this report.
  ''' </summary>
  Private Sub removeCurrencyFormats(ByVal rpt As GrapeCity.ActiveReports.SectionReport)
    If rpt Is Nothing Then rpt = Me
    For Each sect As GrapeCity.ActiveReports.SectionReportModel.Section In rpt.Sections
      For Each itm As Object In sect.Controls
        If TypeOf itm Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
          ' itm is late-bound here, so OutputFormat is resolved at run time on each TextBox.
          If itm.OutputFormat = "c" Then
            itm.OutputFormat = "n"
          End If
        End If
      Next
    Next
  End Sub

  ''' <summary>
  ''' This fills the next free group slot with the chosen grouping, its sort key, rollup field and
  ''' subtotal label, and shows the footer only when totals are requested.
  ''' </summary>
  Private Sub FormatGroup(ByVal groupByIdx As Integer, ByVal showTotals As Integer, ByVal sRollupField As String)
    Dim sGroupByColumn As String = ""
    Dim sGroupByDisplayColumn As String = ""
    Dim sGroupBySortColumn As String = ""
    Dim bShowTotals As Boolean = False
    Dim sSubtotalLabel As String = ""

    ' Raised before BuildSort and the Select below, both of which read it as the slot number for
    ' this group.
    miGroupCnt = miGroupCnt + 1

    ' For an index outside 1 to 9, both names stay empty strings.
    GetGroupByInfo(groupByIdx, sGroupByColumn, sGroupByDisplayColumn)
    ' Rows are sorted by the display name so groups appear alphabetically, while the header still
    ' breaks on the key column. Months sort on their numeric column, so January comes before April
    ' rather than after it.
    sGroupBySortColumn = GetGroupBySortColumn(groupByIdx, sGroupByColumn, sGroupByDisplayColumn)
    ' Only a BCTotal value of 1 shows the group footer; any other value leaves it hidden.
    bShowTotals = showTotals = 1
    ' This label replaces the designed "Total:" text in the footer of the slot being filled.
    sSubtotalLabel = GetGroupSubtotalLabel(groupByIdx)

    BuildSort(sGroupBySortColumn)
    Select Case miGroupCnt
      Case 1
        ' Set up group 1
        Me.GroupHeader1.Visible = True
        ' The header breaks on the key column, so two rows with the same display name but
        ' different keys start separate groups.
        Me.GroupHeader1.DataField = sGroupByColumn
        txtGroupHeader1.DataField = sGroupByDisplayColumn ' labelID
        txtGroupHeader1.Style = txtGroupHeader1.Style
        ' The rollup field name comes from the caller and binds the amount box in this slot's
        ' header.
        txtGroupHeader12.DataField = sRollupField
        lblGroupFooter1.Text = sSubtotalLabel
        ' Footers start hidden from InitializeComponent, so a slot without totals prints no
        ' footer.
        If bShowTotals Then Me.GroupFooter1.Visible = True
        ' When details are hidden, only the innermost group shows its rollup amount in the header.
        ' Outer headers show just their label.
        If miGroupCnt < miGroupMax Then Me.txtGroupHeader12.Visible = False
      Case 2
        ' Set up group 2
        Me.GroupHeader2.Visible = True
        Me.GroupHeader2.DataField = sGroupByColumn
        txtGroupHeader2.DataField = sGroupByDisplayColumn ' labelID
        txtGroupHeader2.Style = txtGroupHeader2.Style
        txtGroupHeader22.DataField = sRollupField
        lblGroupFooter2.Text = sSubtotalLabel
        If bShowTotals Then Me.GroupFooter2.Visible = True
        If miGroupCnt < miGroupMax Then Me.txtGroupHeader22.Visible = False
      Case 3
        ' Set up group 3
        Me.GroupHeader3.Visible = True
        Me.GroupHeader3.DataField = sGroupByColumn
        txtGroupHeader3.DataField = sGroupByDisplayColumn ' labelID
        txtGroupHeader3.Style = txtGroupHeader3.Style
        txtGroupHeader32.DataField = sRollupField
        lblGroupFooter3.Text = sSubtotalLabel
        If bShowTotals Then Me.GroupFooter3.Visible = True
        If miGroupCnt < miGroupMax Then Me.txtGroupHeader32.Visible = False
      Case 4
        ' Set up group 4
        Me.GroupHeader4.Visible = True
        Me.GroupHeader4.DataField = sGroupByColumn
        txtGroupHeader4.DataField = sGroupByDisplayColumn ' labelID
        txtGroupHeader4.Style = txtGroupHeader4.Style
        txtGroupHeader42.DataField = sRollupField
        lblGroupFooter4.Text = sSubtotalLabel
        If bShowTotals Then Me.GroupFooter4.Visible = True
        If miGroupCnt < miGroupMax Then Me.txtGroupHeader42.Visible = False
      Case 5
        ' Set up group 5
        Me.GroupHeader5.Visible = True
        Me.GroupHeader5.DataField = sGroupByColumn
        txtGroupHeader5.DataField = sGroupByDisplayColumn ' labelID
        txtGroupHeader5.Style = txtGroupHeader5.Style
        txtGroupHeader52.DataField = sRollupField
        lblGroupFooter5.Text = sSubtotalLabel
        If bShowTotals Then Me.GroupFooter5.Visible = True
        If miGroupCnt < miGroupMax Then Me.txtGroupHeader52.Visible = False
      ' A sixth slot has no sections, so such a group would add only its sort key, which BuildSort
      ' has already appended.
      Case Else
        Exit Sub
    End Select
  End Sub

  ''' <summary>
  ''' For example, groups Division then Station give ClientDivision,StationName, and
  ''' AddDetailDateSort then adds DetailOrderDate.
  ''' </summary>
  Private Sub BuildSort(ByVal column As String)
    ' The first group replaces the default sort, and each later group appends its key. The sort
    ' order then matches the header nesting, and each group header relies on that nesting to break
    ' only when its value changes.
    If miGroupCnt = 1 Then msSort = ""
    AppendSort(column)
  End Sub

  ''' <summary>
  ''' Keeps msSort as the comma-separated list that DataView.Sort accepts. An empty msSort takes the
  ''' column alone, with no leading comma.
  ''' </summary>
  Private Sub AppendSort(ByVal column As String)
    If Len(Me.msSort) > 0 Then
      msSort = msSort & "," & column

    Else
      msSort = column
    End If
  End Sub

  ''' <summary>
  ''' Makes DetailOrderDate the last sort key, so rows inside the innermost group come in date
  ''' order.
  ''' </summary>
  Private Sub AddDetailDateSort()
    If miGroupCnt > 0 Then
      AppendSort("DetailOrderDate")
    End If
  End Sub

  ''' <summary>
  ''' Reads the five posted slots directly rather than the packed ones, so a month choice is found
  ''' in any slot.
  ''' </summary>
  Private Function UsesMonthGrouping() As Boolean
    ' Choices 8 and 9 are the month and month-and-year groupings defined in GetGroupByInfo.
    Return OverrideNull(moFlds.Item("BCGroup1"), 0) = 8 OrElse _
           OverrideNull(moFlds.Item("BCGroup1"), 0) = 9 OrElse _
           OverrideNull(moFlds.Item("BCGroup2"), 0) = 8 OrElse _
           OverrideNull(moFlds.Item("BCGroup2"), 0) = 9 OrElse _
           OverrideNull(moFlds.Item("BCGroup3"), 0) = 8 OrElse _
           OverrideNull(moFlds.Item("BCGroup3"), 0) = 9 OrElse _
           OverrideNull(moFlds.Item("BCGroup4"), 0) = 8 OrElse _
           OverrideNull(moFlds.Item("BCGroup4"), 0) = 9 OrElse _
           OverrideNull(moFlds.Item("BCGroup5"), 0) = 8 OrElse _
           OverrideNull(moFlds.Item("BCGroup5"), 0) = 9
  End Function

  ''' <summary>
  ''' Month groups use the same numeric column here and as their break key in GetGroupByInfo, so the
  ''' sort and the breaks agree.
  ''' </summary>
  Private Function GetGroupBySortColumn(ByVal groupByIdx As Integer, ByVal groupByColumn As String, ByVal groupByDisplayColumn As String) As String
    Select Case groupByIdx
      Case 8
        ' Month groups sort on the numeric column so their order follows the calendar rather than
        ' the spelling.
        Return "DetailOrderMonthSort"
      Case 9
        Return "DetailOrderMonthYearSort"
      Case Else
        Return groupByDisplayColumn
    End Select
  End Function

  ''' <summary>
  ''' The indexes match GetGroupByInfo. These labels are English literals set at run time.
  ''' </summary>
  Private Function GetGroupSubtotalLabel(ByVal groupByIdx As Integer) As String
    Select Case groupByIdx
      Case 1
        Return "Division Subtotal:"
      Case 2
        Return "Product Subtotal:"
      Case 3
        Return "Estimate Subtotal:"
      Case 4
        Return "Market Subtotal:"
      Case 5
        Return "Station Subtotal:"
      Case 6
        Return "Vendor Subtotal:"
      Case 7
        Return "Item Subtotal:"
      Case 8
        Return "Month Subtotal:"
      Case 9
        Return "Month and Year Subtotal:"
      Case Else
        Return "Subtotal:"
    End Select
  End Function

  ''' <summary>
  ''' This adds month and month-and-year columns, derived from DetailOrderDate, to the underlying
  ''' table so they can be used for sorting and grouping.
  ''' </summary>
  Private Sub EnsureDetailOrderMonthGroupingFields()
    ' TryCast yields Nothing for any source that is not a DataView, and the method then returns
    ' with no change.
    Dim dv As DataView = TryCast(Me.DataSource, DataView)
    Dim dt As DataTable = Nothing

    If Not dv Is Nothing Then dt = dv.Table
    If dt Is Nothing Then Exit Sub

    ' The columns are added to the table once. The values below are recomputed on every call.
    If Not dt.Columns.Contains("DetailOrderMonthSort") Then dt.Columns.Add("DetailOrderMonthSort", GetType(Integer))
    If Not dt.Columns.Contains("DetailOrderMonthDisplay") Then dt.Columns.Add("DetailOrderMonthDisplay", GetType(String))
    If Not dt.Columns.Contains("DetailOrderMonthYearSort") Then dt.Columns.Add("DetailOrderMonthYearSort", GetType(Integer))
    If Not dt.Columns.Contains("DetailOrderMonthYearDisplay") Then dt.Columns.Add("DetailOrderMonthYearDisplay", GetType(String))

    ' Values are written for every row in the table, including any rows the DataView filters out.
    For Each row As DataRow In dt.Rows
      ' Rows without an order date get null month values, so they sort and group together.
      If row.IsNull("DetailOrderDate") Then
        row("DetailOrderMonthSort") = DBNull.Value
        row("DetailOrderMonthDisplay") = DBNull.Value
        row("DetailOrderMonthYearSort") = DBNull.Value
        row("DetailOrderMonthYearDisplay") = DBNull.Value
      Else
        ' Convert.ToDateTime throws if the stored value cannot be turned into a date.
        Dim dOrderDate As Date = Convert.ToDateTime(row("DetailOrderDate"))

        ' This holds only the month number, 1 to 12. Grouping by month therefore puts the same
        ' month of different years into one group.
        row("DetailOrderMonthSort") = dOrderDate.Month
        ' MonthName returns the name for the current culture, so the display text can vary by
        ' machine while the sort column does not.
        row("DetailOrderMonthDisplay") = MonthName(dOrderDate.Month)
        ' Year times 100 plus month gives one integer that sorts in calendar order across years.
        ' For example, March 2024 becomes 202403 and sorts before January 2025, which becomes
        ' 202501.
        row("DetailOrderMonthYearSort") = (dOrderDate.Year * 100) + dOrderDate.Month
        ' The display is the month name, a space, then the year digits.
        row("DetailOrderMonthYearDisplay") = MonthName(dOrderDate.Month) & " " & dOrderDate.Year.ToString()
      End If
    Next
  End Sub

  ''' <summary>
  ''' Sets the break key and the display column through ByRef. Indexes 1 to 7 break on a key column,
  ''' and 8 and 9 break on the derived numeric month columns. Any other index leaves both arguments
  ''' as passed in.
  ''' </summary>
  Private Sub GetGroupByInfo(ByVal groupByIdx As Integer, ByRef groupByColumn As String, ByRef groupByDisplayColumn As String)
    Select Case groupByIdx
      Case 1
        groupByColumn = "ClientDivisionKey"
        groupByDisplayColumn = "ClientDivision"
      Case 2
        groupByColumn = "ClientProductKey"
        groupByDisplayColumn = "ClientProduct"
      Case 3
        groupByColumn = "MediaEstimateKey"
        groupByDisplayColumn = "EstimateName"
      Case 4
        groupByColumn = "MediaMarketKey"
        groupByDisplayColumn = "MarketName"
      Case 5
        groupByColumn = "CompanyMediaKey"
        groupByDisplayColumn = "StationName"
      Case 6
        groupByColumn = "VendorKey"
        groupByDisplayColumn = "VendorName"
      Case 7
        groupByColumn = "ItemKey"
        groupByDisplayColumn = "ItemName"
      Case 8
        groupByColumn = "DetailOrderMonthSort"
        groupByDisplayColumn = "DetailOrderMonthDisplay"
      Case 9
        groupByColumn = "DetailOrderMonthYearSort"
        groupByDisplayColumn = "DetailOrderMonthYearDisplay"
    End Select
  End Sub

  ''' <summary>
  ''' Every call uses up a slot, including calls for names that GetColumnInfo does not list.
  ''' </summary>
  Private Sub FormatColumn(ByVal columnName As String, ByVal columnWidth As Double)
    ' A column name not listed in GetColumnInfo keeps these defaults: an empty heading, an empty
    ' format and alignment 0.
    Dim columnAlignment As GrapeCity.ActiveReports.Document.Section.TextAlignment = 0
    Dim columnOutputFormat As String = ""
    Dim Heading As String = ""
    Dim headingAlignment As GrapeCity.ActiveReports.Document.Section.TextAlignment = 0

    ' The counter advances even past eight, but only slots 1 to 8 receive a column, and later
    ' columns are dropped.
    miColumnCnt = miColumnCnt + 1
    GetColumnInfo(columnName, columnAlignment, columnOutputFormat, Heading, headingAlignment)
    Select Case miColumnCnt
      Case 1
        SetColumnProps(txtDetail1, txtColHeading1, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case 2
        SetColumnProps(txtDetail2, txtColHeading2, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case 3
        SetColumnProps(txtDetail3, txtColHeading3, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case 4
        SetColumnProps(txtDetail4, txtColHeading4, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case 5
        SetColumnProps(txtDetail5, txtColHeading5, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case 6
        SetColumnProps(txtDetail6, txtColHeading6, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case 7
        SetColumnProps(txtDetail7, txtColHeading7, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case 8
        SetColumnProps(txtDetail8, txtColHeading8, columnName, columnOutputFormat, columnAlignment, columnWidth, Heading, headingAlignment)
      Case Else
        Exit Sub
    End Select
  End Sub

  ''' <summary>
  ''' Fills the ByRef arguments from a fixed table keyed by column name. UserDate1 to UserDate6 read
  ''' their headings through s, so s must be set before those columns are formatted.
  ''' </summary>
  Private Sub GetColumnInfo(ByVal columnName As String, ByRef columnAlignment As GrapeCity.ActiveReports.Document.Section.TextAlignment, ByRef columnOutputFormat As String, ByRef Heading As String, ByRef headingAlignment As GrapeCity.ActiveReports.Document.Section.TextAlignment)

    ' The format strings are .NET ones: "d" for a short date, "0" for a whole number, "n" for a
    ' number with separators, and "c" for currency.
    Select Case columnName
      ' Headings are in US English
      ' Headings are carefully chosen to to be too long and compatible with the column layout
      Case "PurchaseOrderNumber"
        Heading = "Order"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "EstimateName"
        Heading = "Estimate"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "StationID"
        Heading = "Station"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "VendorID"
        Heading = "Vendor"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "VendorName"
        Heading = "Vendor"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "VendorNameID"
        Heading = "Vendor"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "StartEndDate"
        Heading = "Date"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = "d"

      Case "ShortDescription"
        Heading = "Program"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "OrderDays"
        Heading = "Days"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "OrderTime"
        Heading = "Time" ' Italian = ORE 
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "OrderLength"
        Heading = "Length"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
        columnOutputFormat = ""

      Case "pQuantity"
        ' The custom format "0" prints a whole number with no separators or decimals.
        Heading = "# Spots"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
        columnOutputFormat = "0"

      Case "pUnitCost"
        Heading = "Cost Per Spot"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
        columnOutputFormat = "n"

      Case "pAmountBilled"
        Heading = "Total Cost"
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
        ' This is the only column format set to currency, so removeCurrencyFormats affects it
        ' along with the designed header and footer amount boxes.
        columnOutputFormat = "c"


      Case "UserDate1"
        Heading = s.LangS("MediaBroadcast1")
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        columnOutputFormat = "d"

      Case "UserDate2"
        Heading = s.LangS("MediaBroadcast2")
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        columnOutputFormat = "d"

      Case "UserDate3"
        Heading = s.LangS("MediaBroadcast3")
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        columnOutputFormat = "d"

      Case "UserDate4"
        Heading = s.LangS("MediaBroadcast4")
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        columnOutputFormat = "d"

      Case "UserDate5"
        Heading = s.LangS("MediaBroadcast5")
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        columnOutputFormat = "d"


      Case "UserDate6"
        Heading = s.LangS("MediaBroadcast6")
        columnAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        headingAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
        columnOutputFormat = "d"


    End Select

  End Sub

  ''' <summary>
  ''' This places one detail box and its heading at the current position and advances the position
  ''' by the column width.
  ''' </summary>
  Private Sub SetColumnProps(ByRef txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByRef txtHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByVal columnName As String, ByVal columnOutputFormat As String, ByVal columnAlignment As GrapeCity.ActiveReports.Document.Section.TextAlignment, ByVal columnWidth As Double, ByVal Heading As String, ByVal HeadingAlignment As GrapeCity.ActiveReports.Document.Section.TextAlignment)
    ' Both boxes are passed ByRef, but only their properties change, and moStartEndDateCtrl keeps
    ' a reference to the box. The two branches differ only in how DataField is set and in storing
    ' that reference.
    Select Case columnName
      Case "StartEndDate"
        ' This column has no DataField. Its text is assigned per row in Detail_Format from the
        ' value FetchData builds.
        moStartEndDateCtrl = txtDetail
        txtDetail.Visible = True
        txtDetail.DataField = ""
        ' Columns are laid out left to right in call order, and mdColumnLocX holds the next free
        ' position. With widths 1.2 then 0.7, the second column starts at 1.2 and the third at
        ' 1.9.
        txtDetail.Left = CType(mdColumnLocX, Single)
        mdColumnLocX = mdColumnLocX + columnWidth
        txtDetail.Width = CType(columnWidth, Single)
        txtDetail.Alignment = columnAlignment
        txtDetail.OutputFormat = columnOutputFormat
      Case Else
        txtDetail.Visible = True
        ' Binding DataField lets ActiveReports fill the box from this column for each record.
        txtDetail.DataField = columnName
        txtDetail.Left = CType(mdColumnLocX, Single)
        mdColumnLocX = mdColumnLocX + columnWidth
        txtDetail.Width = CType(columnWidth, Single)
        txtDetail.Alignment = columnAlignment
        txtDetail.OutputFormat = columnOutputFormat
    End Select

    ' The heading is placed from txtDetail.Left after that value is set, so the heading and its
    ' column share a left edge and a width.
    txtHeading.Visible = True
    txtHeading.Text = Heading
    txtHeading.Left = txtDetail.Left
    txtHeading.Width = CType(columnWidth, Single)
    txtHeading.Alignment = HeadingAlignment


    ' The subtotal boxes are placed under the pAmountBilled column, with each 1.8-wide label
    ' ending where the box starts. For example, a column at Left 5.0 puts labels from 3.2 to 5.0.
    ' The invoice footer label keeps its designed width.
    If columnName = "pAmountBilled" Then
      lblGroupFooter1.Width = 1.8
      lblGroupFooter2.Width = 1.8
      lblGroupFooter3.Width = 1.8
      lblGroupFooter4.Width = 1.8
      lblGroupFooter5.Width = 1.8

      txtGroupFooter1.Left = txtDetail.Left
      txtGroupFooter1.Width = txtDetail.Width
      lblGroupFooter1.Left = txtGroupFooter1.Left - lblGroupFooter1.Width
      txtGroupFooter2.Left = txtDetail.Left
      txtGroupFooter2.Width = txtDetail.Width
      lblGroupFooter2.Left = txtGroupFooter2.Left - lblGroupFooter2.Width
      txtGroupFooter3.Left = txtDetail.Left
      txtGroupFooter3.Width = txtDetail.Width
      lblGroupFooter3.Left = txtGroupFooter3.Left - lblGroupFooter3.Width
      txtGroupFooter4.Left = txtDetail.Left
      txtGroupFooter4.Width = txtDetail.Width
      lblGroupFooter4.Left = txtGroupFooter4.Left - lblGroupFooter4.Width
      txtGroupFooter5.Left = txtDetail.Left
      txtGroupFooter5.Width = txtDetail.Width
      lblGroupFooter5.Left = txtGroupFooter5.Left - lblGroupFooter5.Width
      txtInvoiceGroupFooter.Left = txtDetail.Left
      txtInvoiceGroupFooter.Width = txtDetail.Width
      ' The invoice label keeps its width of 2.041667. With pAmountBilled at 6.0, it starts at 6.0
      ' - 2.041667 = 3.958333.
      lblInvoiceGroupFooter.Left = txtInvoiceGroupFooter.Left - lblInvoiceGroupFooter.Width
    End If
  End Sub

  ''' <summary>
  ''' Copies only font name, size, bold and italic from the parent's style of the same name. Other
  ''' style parts stay as this report defines them.
  ''' </summary>
  Private Sub SetStyle(ByVal StyleName As String)

    Me.StyleSheet.Item(StyleName).FontName = Me.ParentReport.StyleSheet.Item(StyleName).FontName
    Me.StyleSheet.Item(StyleName).FontSize = Me.ParentReport.StyleSheet.Item(StyleName).FontSize
    Me.StyleSheet.Item(StyleName).FontBold = Me.ParentReport.StyleSheet.Item(StyleName).FontBold
    Me.StyleSheet.Item(StyleName).FontItalic = Me.ParentReport.StyleSheet.Item(StyleName).FontItalic

  End Sub

  ''' <summary>
  ''' This applies the start and end date text that FetchData built for the current record.
  ''' </summary>
  Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
    ' FetchData runs for a record before its Detail section formats, so this text belongs to the
    ' record being printed.
    If Not Me.moStartEndDateCtrl Is Nothing Then
      moStartEndDateCtrl.Text = sStartEndDate
    End If
  End Sub

  ''' <summary>
  ''' Compares start and end through OverrideNull with one argument, then formats each date with the
  ''' report's culture. The result waits in sStartEndDate for Detail_Format.
  ''' </summary>
  Private Sub rptInvoiceDetailBC_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles MyBase.FetchData

    ' No detail row is printed when details are hidden, so the date text is not needed.
    If miHideDetails = 1 Then Exit Sub

    ' The date prints once when start and end are equal, and as "start - end" otherwise.
    If OverrideNull(Me.Fields.Item("DetailOrderDate").Value) = OverrideNull(Me.Fields.Item("DetailOrderEndDate").Value) Then
      sStartEndDate = FormatDate(Me.Fields.Item("DetailOrderDate").Value, Me.culture, 0)
    Else

      sStartEndDate = FormatDate(Me.Fields.Item("DetailOrderDate").Value, Me.culture, 0) & " - " & FormatDate(Me.Fields.Item("DetailOrderEndDate").Value, Me.culture, 0)

    End If
  End Sub

End Class
End Namespace
