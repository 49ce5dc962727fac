' Prints vendor invoice lines as a nested report: rows are grouped first by VendorID, then by
' VoucherKey within each vendor, and report-footer grand totals follow. InitializeComponent builds
' every section and control and binds most boxes to data fields by name. The constructor then
' loads the per-control translation table. While the report runs, ReportStart applies the layout
' and the auto-number visibility, and VoucherHeader_Format shows or hides the due date for each
' invoice. Detail_Format composes the account, project and task texts and adds each line's
' currency to htPCurrencyID, whose count ReportFooter_Format later reads. The designer data source
' has an empty connection string and SQL, so the caller must supply the data before running.
Imports WJFramework
Imports WJFramework.Utils
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Html
Imports System.Web


Namespace Reports.StandardReports
''' <summary>
''' Vendor invoice detail report, grouped by vendor and then by invoice key, with grand totals of
''' net cost and gross amount in the report footer.
''' </summary>
Public Class rptVoucher : Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Private WithEvents txtUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Shows the raw PCurrencyID of each detail row, right after the gross amount column; the same
    ''' field, trimmed, is what Detail_Format records in htPCurrencyID.
    ''' </summary>
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Read only in ReportStart, so it must be set before the report runs. It shows or hides the
    ''' auto number caption and value together.
    ''' </summary>
    Public AutoNbrVisible As Boolean
    ''' <summary>
    ''' Overwritten by every invoice header, so after a run it holds the value for the last invoice
    ''' formatted.
    ''' </summary>
    Public isCreditCard As Boolean
    ''' <summary>
    ''' lblDueDate and txtDueDate sit in the invoice header and are switched together by
    ''' VoucherHeader_Format.
    ''' </summary>
    Private WithEvents lblDueDate As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtDueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Collects the distinct trimmed currency IDs seen across all detail rows. The report footer
    ''' uses the count to decide whether the billable grand total can be shown.
    ''' </summary>
    Private htPCurrencyID As New Hashtable

    ''' <summary>
    ''' Sections are added in the order report header, page header, vendor header, invoice header,
    ''' detail, invoice footer, vendor footer, page footer, then report footer. A group breaks
    ''' whenever its key field changes, so rows must arrive sorted by VendorID and then VoucherKey,
    ''' or the same vendor or invoice prints as several groups.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Keyed on VendorID with a grey band. RepeatStyle.All reprints the vendor name on each page
    ''' the group spans, and FirstDetail keeps the header with at least its first row.
    ''' </summary>
    Private WithEvents VendorHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Keyed on VoucherKey. KeepTogether and GroupKeepTogether.All try to keep an invoice's header,
    ''' lines and closing rule on one page.
    ''' </summary>
    Private WithEvents VoucherHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents VoucherFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents VendorFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' Column captions, all tagged "heading", in two rows. The top row holds Expense Account,
    ''' Project and Task above the three composed detail texts. The second row lines up roughly with
    ''' the amount columns of the detail's second row.
    ''' </summary>
    Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field37 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field41 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field42 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field44 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Caption for the DatePaidByClient column, which TextBox2 shows at the right edge of each
    ''' detail row.
    ''' </summary>
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to VendorFullName and shown once per vendor group.
    ''' </summary>
    Private txtVendorName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Label and value pairs of the invoice header: Field22 shows InvoiceNumber, txtAPAccount shows
    ''' APAccountFullName and Field47 shows VoucherTotal on the left, while Field48 shows
    ''' InvoiceDate and Field49 shows DiscountDate on the right.
    ''' </summary>
    Private Label25 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAPAccount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label36 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field47 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label37 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label38 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field48 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field49 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label39 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Has no DataField; Detail_Format fills it. CanGrow and MultiLine are off, so a long account
    ''' text is cut to one line rather than growing the row.
    ''' </summary>
    Private txtExpenseNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Third line of each detail row, bound to ShortDescription and spanning the full print width.
    ''' </summary>
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to POTotalCost and placed under the "PO Original Amt" caption; the task text itself
    ''' goes in txtTaskID.
    ''' </summary>
    Private TaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field26 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to BillingInvoiceNumber and placed under the "Billed On" caption.
    ''' </summary>
    Private Project As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' txtProjectName and txtTaskID, like txtExpenseNumber, are unbound single-line boxes filled by
    ''' Detail_Format.
    ''' </summary>
    Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Field51 shows BillableCost under "Gross Amount" and Field52 shows TotalCost under "Net
    ''' Cost". Each has the same Left and Width as its grand total box in the report footer, so the
    ''' totals line up under the columns.
    ''' </summary>
    Private Field51 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' Report-footer boxes with SummaryType.GrandTotal, summing TotalCost and BillableCost over
    ''' every detail row of the run. ReportFooter_Format may hide only the BillableCost one.
    ''' </summary>
    Private TotalCost1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private BillableCost1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to VoucherID and drawn just below its caption, txtUniqueAutoNbr, near the right of the
    ''' invoice header.
    ''' </summary>
    Private WithEvents nbrUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Fixed "Totals" caption to the left of the two grand totals; its text is among the translated
    ''' entries.
    ''' </summary>
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' Builds the layout first, then passes the translation table to loadLanguage. Entries with
    ''' empty braces, mostly data-bound boxes, carry no text to translate.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The keys in this JSON match the control names declared above, so a renamed control needs
        ' its key renamed as well.
        loadLanguage("{'Field37':{'FR':'Facturé sur','stringKey':34832,'text':'Billed On','ES':'Facturado','DE':'Billed On'},'Field40':{'FR':'Quantité','stringKey':34836,'text':'Quantity','ES':'Cantidad','DE':'Menge'},'Field43':{'FR':'Coût net','stringKey':34834,'text':'Net Cost','ES':'Coste neto','DE':'Nettokosten'},'Field42':{'FR':'UOM (UOM)','stringKey':34835,'text':'UOM','ES':'Uom','DE':'UOM'},'Field33':{},'txtAPAccount':{},'nbrUniqueAutoNbr':{},'Field22':{},'TextBox1':{'FR':'Payé par le client','stringKey':34837,'text':'Paid By Client','ES':'Pagado por el cliente','DE':'Bezahlt vom Kunden'},'TextBox2':{},'TextBox3':{'FR':'Totaux','stringKey':34838,'text':'Totals','ES':'Totales','DE':'Summen'},'Field36':{'FR':'Numéro PO','stringKey':34833,'text':'PO Number','ES':'Número de pedido','DE':'PO-Nummer'},'Field52':{},'txtUniqueAutoNbr':{'FR':'Numéro auto unique','stringKey':34839,'text':'Unique Auto Number','ES':'Número automático único','DE':'Eindeutige Autonummer'},'txtTaskID':{},'BillableCost1':{},'Field47':{},'txtDueDate':{},'TextBox4':{},'TotalCost1':{},'TaskID':{},'Field10':{},'S_36101':{'text':'Vendor Invoice Detail','DE':'Kreditorenrechnungsdetails','stringKey':36101,'ES':'Detalle de la factura del proveedor','FR':'Détail de la facture du fournisseur'},'Field19':{},'txtProjectName':{},'txtExpenseNumber':{},'Field26':{},'Project':{},'Field20':{},'Field51':{},'Field13':{'FR':'Compte de dépenses','stringKey':34840,'text':'Expense Account','ES':'Cuenta de gastos','DE':'Spesenkonto'},'txtComments':{},'Field41':{'FR':'Coût unitaire','stringKey':34841,'text':'Unit Cost','ES':'Costo unitario','DE':'Stückkosten'},'txtVendorName':{},'Field49':{},'Field48':{},'Field39':{'FR':'Appliqué à PO','stringKey':34842,'text':'Applied to PO','ES':'Aplicado a PO','DE':'Angewendet auf PO'},'Field38':{'FR':'PO Original Amt','stringKey':34843,'text':'PO Original Amt','ES':'PO Original Amt','DE':'PO Original Amt'},'Field44':{'FR':'Montant brut','stringKey':34844,'text':'Gross Amount','ES':'Importe bruto','DE':'Bruttobetrag'},'Field35':{'FR':'Tâche','stringKey':34845,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'Field34':{'FR':'Projet','stringKey':34846,'text':'Project','ES':'Proyecto','DE':'Projekt'}}")
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptVoucher))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtExpenseNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Project = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field51 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.TotalCost1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.BillableCost1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.VendorHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtVendorName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.VendorFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.VoucherHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Label25 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAPAccount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label36 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field47 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label37 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label38 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field48 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field49 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label39 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.nbrUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.VoucherFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.lblDueDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtExpenseNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaskID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BillableCost1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAPAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field49, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtExpenseNumber, Me.Field10, Me.txtComments, Me.TaskID, Me.Field19, Me.Field20, Me.Field26, Me.Project, Me.Field33, Me.Line3, Me.txtProjectName, Me.txtTaskID, Me.Field51, Me.Field52, Me.TextBox2, Me.TextBox4})
        Me.Detail.Height = 0.5194445!
        Me.Detail.Name = "Detail"
        '
        'txtExpenseNumber
        '
        Me.txtExpenseNumber.CanGrow = False
        Me.txtExpenseNumber.Height = 0.15625!
        Me.txtExpenseNumber.Left = 0!
        Me.txtExpenseNumber.MultiLine = False
        Me.txtExpenseNumber.Name = "txtExpenseNumber"
        Me.txtExpenseNumber.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtExpenseNumber.Tag = "detail"
        Me.txtExpenseNumber.Text = Nothing
        Me.txtExpenseNumber.Top = 0.03125!
        Me.txtExpenseNumber.Width = 2.5!
        '
        'Field10
        '
        Me.Field10.DataField = "UnitDescription"
        Me.Field10.Height = 0.15625!
        Me.Field10.Left = 3.635417!
        Me.Field10.Name = "Field10"
        Me.Field10.OutputFormat = resources.GetString("Field10.OutputFormat")
        Me.Field10.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field10.Tag = "detail"
        Me.Field10.Text = Nothing
        Me.Field10.Top = 0.1875!
        Me.Field10.Width = 0.59375!
        '
        'txtComments
        '
        Me.txtComments.CanShrink = True
        Me.txtComments.DataField = "ShortDescription"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 0!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtComments.Tag = "detail"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.34375!
        Me.txtComments.Width = 7.91!
        '
        'TaskID
        '
        Me.TaskID.DataField = "POTotalCost"
        Me.TaskID.Height = 0.15625!
        Me.TaskID.Left = 0.6458333!
        Me.TaskID.Name = "TaskID"
        Me.TaskID.OutputFormat = resources.GetString("TaskID.OutputFormat")
        Me.TaskID.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TaskID.Tag = "detail"
        Me.TaskID.Text = Nothing
        Me.TaskID.Top = 0.1875!
        Me.TaskID.Width = 0.8541667!
        '
        'Field19
        '
        Me.Field19.DataField = "UnitCost"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 2.895833!
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field19.Tag = "detail"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.1875!
        Me.Field19.Width = 0.7395833!
        '
        'Field20
        '
        Me.Field20.DataField = "Quantity"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 2.239583!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.1875!
        Me.Field20.Width = 0.65625!
        '
        'Field26
        '
        Me.Field26.DataField = "PurchaseOrderNumber"
        Me.Field26.Height = 0.15625!
        Me.Field26.Left = 0!
        Me.Field26.Name = "Field26"
        Me.Field26.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field26.Tag = "detail"
        Me.Field26.Text = Nothing
        Me.Field26.Top = 0.1875!
        Me.Field26.Width = 0.6458333!
        '
        'Project
        '
        Me.Project.DataField = "BillingInvoiceNumber"
        Me.Project.Height = 0.15625!
        Me.Project.Left = 6.338!
        Me.Project.Name = "Project"
        Me.Project.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Project.Tag = "detail"
        Me.Project.Text = Nothing
        Me.Project.Top = 0.187!
        Me.Project.Width = 0.8125!
        '
        'Field33
        '
        Me.Field33.DataField = "POAppliedCost"
        Me.Field33.Height = 0.15625!
        Me.Field33.Left = 1.5!
        Me.Field33.Name = "Field33"
        Me.Field33.OutputFormat = resources.GetString("Field33.OutputFormat")
        Me.Field33.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field33.Tag = "detail"
        Me.Field33.Text = Nothing
        Me.Field33.Top = 0.1875!
        Me.Field33.Width = 0.7395833!
        '
        'Line3
        '
        Me.Line3.Height = 0!
        Me.Line3.Left = 0!
        Me.Line3.LineColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.01!
        Me.Line3.Width = 7.91!
        Me.Line3.X1 = 0!
        Me.Line3.X2 = 7.91!
        Me.Line3.Y1 = 0.01!
        Me.Line3.Y2 = 0.01!
        '
        'txtProjectName
        '
        Me.txtProjectName.CanGrow = False
        Me.txtProjectName.Height = 0.15625!
        Me.txtProjectName.Left = 2.5!
        Me.txtProjectName.MultiLine = False
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtProjectName.Tag = "detail"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.03125!
        Me.txtProjectName.Width = 2.53125!
        '
        'txtTaskID
        '
        Me.txtTaskID.CanGrow = False
        Me.txtTaskID.Height = 0.15625!
        Me.txtTaskID.Left = 5.03125!
        Me.txtTaskID.MultiLine = False
        Me.txtTaskID.Name = "txtTaskID"
        Me.txtTaskID.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtTaskID.Tag = "detail"
        Me.txtTaskID.Text = Nothing
        Me.txtTaskID.Top = 0.03125!
        Me.txtTaskID.Width = 2.87875!
        '
        'Field51
        '
        Me.Field51.DataField = "BillableCost"
        Me.Field51.Height = 0.15625!
        Me.Field51.Left = 5.09375!
        Me.Field51.Name = "Field51"
        Me.Field51.OutputFormat = resources.GetString("Field51.OutputFormat")
        Me.Field51.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field51.Tag = "detail"
        Me.Field51.Text = Nothing
        Me.Field51.Top = 0.1875!
        Me.Field51.Width = 0.84375!
        '
        'Field52
        '
        Me.Field52.DataField = "TotalCost"
        Me.Field52.Height = 0.15625!
        Me.Field52.Left = 4.229167!
        Me.Field52.Name = "Field52"
        Me.Field52.OutputFormat = resources.GetString("Field52.OutputFormat")
        Me.Field52.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field52.Tag = "detail"
        Me.Field52.Text = Nothing
        Me.Field52.Top = 0.1875!
        Me.Field52.Width = 0.8645833!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "DatePaidByClient"
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 7.16!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox2.Tag = "detail"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.187!
        Me.TextBox2.Width = 0.75!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "PCurrencyID"
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 5.937!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox4.Tag = "detail"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.187!
        Me.TextBox4.Width = 0.401!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TotalCost1, Me.BillableCost1, Me.TextBox3})
        Me.ReportFooter.Height = 0.2909722!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TotalCost1
        '
        Me.TotalCost1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TotalCost1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalCost1.DataField = "TotalCost"
        Me.TotalCost1.Height = 0.15625!
        Me.TotalCost1.Left = 4.229167!
        Me.TotalCost1.Name = "TotalCost1"
        Me.TotalCost1.OutputFormat = resources.GetString("TotalCost1.OutputFormat")
        Me.TotalCost1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TotalCost1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TotalCost1.Text = Nothing
        Me.TotalCost1.Top = 0.0625!
        Me.TotalCost1.Width = 0.8645833!
        '
        'BillableCost1
        '
        Me.BillableCost1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.BillableCost1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.BillableCost1.DataField = "BillableCost"
        Me.BillableCost1.Height = 0.15625!
        Me.BillableCost1.Left = 5.09375!
        Me.BillableCost1.Name = "BillableCost1"
        Me.BillableCost1.OutputFormat = resources.GetString("BillableCost1.OutputFormat")
        Me.BillableCost1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.BillableCost1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.BillableCost1.Text = Nothing
        Me.BillableCost1.Top = 0.0625!
        Me.BillableCost1.Width = 0.84375!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 3.447917!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertica" & _
    "l-align: middle; ddo-char-set: 1"
        Me.TextBox3.Text = "Totals"
        Me.TextBox3.Top = 0.0625!
        Me.TextBox3.Width = 0.7395833!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field13, Me.Field34, Me.Field35, Me.Field36, Me.Field37, Me.Field38, Me.Field39, Me.Field40, Me.Field41, Me.Field42, Me.Field43, Me.Field44, Me.TextBox1})
        Me.PageHeader.Height = 0.375!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field13
        '
        Me.Field13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Height = 0.15625!
        Me.Field13.Left = 0!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field13.Tag = "heading"
        Me.Field13.Text = "Expense Account"
        Me.Field13.Top = 0!
        Me.Field13.Width = 2.5!
        '
        'Field34
        '
        Me.Field34.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field34.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.Height = 0.15625!
        Me.Field34.Left = 2.5!
        Me.Field34.Name = "Field34"
        Me.Field34.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field34.Tag = "heading"
        Me.Field34.Text = "Project"
        Me.Field34.Top = 0!
        Me.Field34.Width = 2.53125!
        '
        'Field35
        '
        Me.Field35.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Height = 0.15625!
        Me.Field35.Left = 5.0!
        Me.Field35.Name = "Field35"
        Me.Field35.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field35.Tag = "heading"
        Me.Field35.Text = "Task"
        Me.Field35.Top = 0!
        Me.Field35.Width = 2.46875!
        '
        'Field36
        '
        Me.Field36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Height = 0.15625!
        Me.Field36.Left = 0!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field36.Tag = "heading"
        Me.Field36.Text = "PO Number"
        Me.Field36.Top = 0.1875!
        Me.Field36.Width = 0.6458333!
        '
        'Field37
        '
        Me.Field37.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Height = 0.15625!
        Me.Field37.Left = 6.298!
        Me.Field37.Name = "Field37"
        Me.Field37.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field37.Tag = "heading"
        Me.Field37.Text = "Billed On"
        Me.Field37.Top = 0.187!
        Me.Field37.Width = 0.8125!
        '
        'Field38
        '
        Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Height = 0.15625!
        Me.Field38.Left = 0.625!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "PO Original Amt"
        Me.Field38.Top = 0.1875!
        Me.Field38.Width = 0.8541667!
        '
        'Field39
        '
        Me.Field39.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Height = 0.15625!
        Me.Field39.Left = 1.5!
        Me.Field39.Name = "Field39"
        Me.Field39.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field39.Tag = "heading"
        Me.Field39.Text = "Applied to PO"
        Me.Field39.Top = 0.1875!
        Me.Field39.Width = 0.7395833!
        '
        'Field40
        '
        Me.Field40.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Height = 0.15625!
        Me.Field40.Left = 2.25!
        Me.Field40.Name = "Field40"
        Me.Field40.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field40.Tag = "heading"
        Me.Field40.Text = "Quantity"
        Me.Field40.Top = 0.1875!
        Me.Field40.Width = 0.65625!
        '
        'Field41
        '
        Me.Field41.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Height = 0.15625!
        Me.Field41.Left = 2.875!
        Me.Field41.Name = "Field41"
        Me.Field41.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field41.Tag = "heading"
        Me.Field41.Text = "Unit Cost"
        Me.Field41.Top = 0.1875!
        Me.Field41.Width = 0.7395833!
        '
        'Field42
        '
        Me.Field42.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field42.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field42.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field42.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field42.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field42.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field42.Height = 0.15625!
        Me.Field42.Left = 3.625!
        Me.Field42.Name = "Field42"
        Me.Field42.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field42.Tag = "heading"
        Me.Field42.Text = "UOM"
        Me.Field42.Top = 0.1875!
        Me.Field42.Width = 0.59375!
        '
        'Field43
        '
        Me.Field43.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.Height = 0.15625!
        Me.Field43.Left = 4.25!
        Me.Field43.Name = "Field43"
        Me.Field43.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field43.Tag = "heading"
        Me.Field43.Text = "Net Cost"
        Me.Field43.Top = 0.1875!
        Me.Field43.Width = 0.8645833!
        '
        'Field44
        '
        Me.Field44.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Height = 0.15625!
        Me.Field44.Left = 5.125!
        Me.Field44.Name = "Field44"
        Me.Field44.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.Field44.Tag = "heading"
        Me.Field44.Text = "Gross Amount"
        Me.Field44.Top = 0.1875!
        Me.Field44.Width = 0.84375!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 7.1105!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Paid By Client"
        Me.TextBox1.Top = 0.187!
        Me.TextBox1.Width = 0.75!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'VendorHeader
        '
        Me.VendorHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.VendorHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtVendorName})
        Me.VendorHeader.DataField = "VendorID"
        Me.VendorHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.VendorHeader.Height = 0.21875!
        Me.VendorHeader.Name = "VendorHeader"
        Me.VendorHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtVendorName
        '
        Me.txtVendorName.DataField = "VendorFullName"
        Me.txtVendorName.Height = 0.15625!
        Me.txtVendorName.Left = 0!
        Me.txtVendorName.Name = "txtVendorName"
        Me.txtVendorName.Style = "font-size: 8pt; font-weight: bold; vertical-align: middle; ddo-char-set: 1"
        Me.txtVendorName.Text = Nothing
        Me.txtVendorName.Top = 0.03125!
        Me.txtVendorName.Width = 6.8125!
        '
        'VendorFooter
        '
        Me.VendorFooter.Height = 0!
        Me.VendorFooter.Name = "VendorFooter"
        '
        'VoucherHeader
        '
        Me.VoucherHeader.CanShrink = True
        Me.VoucherHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label25, Me.Field22, Me.txtAPAccount, Me.Label36, Me.Field47, Me.Label37, Me.Label38, Me.Field48, Me.Field49, Me.Label39, Me.nbrUniqueAutoNbr, Me.txtUniqueAutoNbr, Me.lblDueDate, Me.txtDueDate})
        Me.VoucherHeader.DataField = "VoucherKey"
        Me.VoucherHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
        Me.VoucherHeader.Height = 0.6041667!
        Me.VoucherHeader.KeepTogether = True
        Me.VoucherHeader.Name = "VoucherHeader"
        Me.VoucherHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'Label25
        '
        Me.Label25.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label25.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label25.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label25.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label25.Height = 0.15625!
        Me.Label25.HyperLink = Nothing
        Me.Label25.Left = 0.0625!
        Me.Label25.Name = "Label25"
        Me.Label25.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-" & _
    "set: 1"
        Me.Label25.Text = "Invoice Number"
        Me.Label25.Top = 0.03125!
        Me.Label25.Width = 0.96875!
        '
        'Field22
        '
        Me.Field22.DataField = "InvoiceNumber"
        Me.Field22.Height = 0.15625!
        Me.Field22.Left = 1.0625!
        Me.Field22.Name = "Field22"
        Me.Field22.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.Field22.Text = Nothing
        Me.Field22.Top = 0.03125!
        Me.Field22.Width = 2.3125!
        '
        'txtAPAccount
        '
        Me.txtAPAccount.DataField = "APAccountFullName"
        Me.txtAPAccount.Height = 0.15625!
        Me.txtAPAccount.Left = 1.0625!
        Me.txtAPAccount.Name = "txtAPAccount"
        Me.txtAPAccount.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtAPAccount.Text = Nothing
        Me.txtAPAccount.Top = 0.21875!
        Me.txtAPAccount.Width = 2.65625!
        '
        'Label36
        '
        Me.Label36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label36.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label36.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label36.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label36.Height = 0.15625!
        Me.Label36.HyperLink = Nothing
        Me.Label36.Left = 0.0625!
        Me.Label36.Name = "Label36"
        Me.Label36.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-" & _
    "set: 1"
        Me.Label36.Text = "AP Account"
        Me.Label36.Top = 0.21875!
        Me.Label36.Width = 0.9375!
        '
        'Field47
        '
        Me.Field47.DataField = "VoucherTotal"
        Me.Field47.Height = 0.15625!
        Me.Field47.Left = 1.0625!
        Me.Field47.Name = "Field47"
        Me.Field47.OutputFormat = resources.GetString("Field47.OutputFormat")
        Me.Field47.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Field47.Text = Nothing
        Me.Field47.Top = 0.40625!
        Me.Field47.Width = 1.4375!
        '
        'Label37
        '
        Me.Label37.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label37.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label37.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label37.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label37.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label37.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label37.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label37.Height = 0.15625!
        Me.Label37.HyperLink = Nothing
        Me.Label37.Left = 0.0625!
        Me.Label37.Name = "Label37"
        Me.Label37.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-" & _
    "set: 1"
        Me.Label37.Text = "Invoice Total"
        Me.Label37.Top = 0.40625!
        Me.Label37.Width = 0.9375!
        '
        'Label38
        '
        Me.Label38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label38.Height = 0.15625!
        Me.Label38.HyperLink = Nothing
        Me.Label38.Left = 3.875!
        Me.Label38.Name = "Label38"
        Me.Label38.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-" & _
    "set: 1"
        Me.Label38.Text = "Invoice Date"
        Me.Label38.Top = 0.03125!
        Me.Label38.Width = 0.96875!
        '
        'Field48
        '
        Me.Field48.DataField = "InvoiceDate"
        Me.Field48.Height = 0.15625!
        Me.Field48.Left = 4.875!
        Me.Field48.Name = "Field48"
        Me.Field48.OutputFormat = resources.GetString("Field48.OutputFormat")
        Me.Field48.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field48.Text = Nothing
        Me.Field48.Top = 0.03125!
        Me.Field48.Width = 1.15625!
        '
        'Field49
        '
        Me.Field49.DataField = "DiscountDate"
        Me.Field49.Height = 0.15625!
        Me.Field49.Left = 4.875!
        Me.Field49.Name = "Field49"
        Me.Field49.OutputFormat = resources.GetString("Field49.OutputFormat")
        Me.Field49.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Field49.Text = Nothing
        Me.Field49.Top = 0.21875!
        Me.Field49.Width = 1.15625!
        '
        'Label39
        '
        Me.Label39.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label39.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label39.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label39.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label39.Height = 0.15625!
        Me.Label39.HyperLink = Nothing
        Me.Label39.Left = 3.875!
        Me.Label39.Name = "Label39"
        Me.Label39.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-" & _
    "set: 1"
        Me.Label39.Text = "Discount Date"
        Me.Label39.Top = 0.21875!
        Me.Label39.Width = 0.9375!
        '
        'nbrUniqueAutoNbr
        '
        Me.nbrUniqueAutoNbr.DataField = "VoucherID"
        Me.nbrUniqueAutoNbr.Height = 0.15625!
        Me.nbrUniqueAutoNbr.Left = 6.408!
        Me.nbrUniqueAutoNbr.Name = "nbrUniqueAutoNbr"
        Me.nbrUniqueAutoNbr.OutputFormat = resources.GetString("nbrUniqueAutoNbr.OutputFormat")
        Me.nbrUniqueAutoNbr.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.nbrUniqueAutoNbr.Text = Nothing
        Me.nbrUniqueAutoNbr.Top = 0.219!
        Me.nbrUniqueAutoNbr.Width = 0.5210004!
        '
        'txtUniqueAutoNbr
        '
        Me.txtUniqueAutoNbr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Height = 0.15625!
        Me.txtUniqueAutoNbr.Left = 6.196!
        Me.txtUniqueAutoNbr.Name = "txtUniqueAutoNbr"
        Me.txtUniqueAutoNbr.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-a" & _
    "lign: middle; ddo-char-set: 1"
        Me.txtUniqueAutoNbr.Tag = "heading"
        Me.txtUniqueAutoNbr.Text = "Unique Auto Number"
        Me.txtUniqueAutoNbr.Top = 0.031!
        Me.txtUniqueAutoNbr.Width = 1.075!
        '
        'VoucherFooter
        '
        Me.VoucherFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line4})
        Me.VoucherFooter.Height = 0.04166668!
        Me.VoucherFooter.KeepTogether = True
        Me.VoucherFooter.Name = "VoucherFooter"
        '
        'Line4
        '
        Me.Line4.Height = 0!
        Me.Line4.Left = 0!
        Me.Line4.LineWeight = 3.0!
        Me.Line4.Name = "Line4"
        Me.Line4.Top = 0.01!
        Me.Line4.Width = 7.91!
        Me.Line4.X1 = 0!
        Me.Line4.X2 = 7.91!
        Me.Line4.Y1 = 0.01!
        Me.Line4.Y2 = 0.01!
        '
        'lblDueDate
        '
        Me.lblDueDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDueDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDueDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDueDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDueDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDueDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDueDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDueDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDueDate.Height = 0.15625!
        Me.lblDueDate.HyperLink = Nothing
        Me.lblDueDate.Left = 3.875!
        Me.lblDueDate.Name = "lblDueDate"
        Me.lblDueDate.Style = "background-color: rgb(255,255,255); font-size: 8pt; font-weight: bold; ddo-char-" & _
    "set: 1"
        Me.lblDueDate.Text = "Due Date"
        Me.lblDueDate.Top = 0.406!
        Me.lblDueDate.Width = 0.9375!
        '
        'txtDueDate
        '
        Me.txtDueDate.DataField = "DueDate"
        Me.txtDueDate.Height = 0.15625!
        Me.txtDueDate.Left = 4.875!
        Me.txtDueDate.Name = "txtDueDate"
        Me.txtDueDate.OutputFormat = resources.GetString("txtDueDate.OutputFormat")
        Me.txtDueDate.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtDueDate.Text = Nothing
        Me.txtDueDate.Top = 0.406!
        Me.txtDueDate.Width = 1.15625!
        '
        'rptVoucher
        '
        Me.MasterReport = False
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
        Me.PrintWidth = 7.947917!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.VendorHeader)
        Me.Sections.Add(Me.VoucherHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.VoucherFooter)
        Me.Sections.Add(Me.VendorFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size" & _
                    ": 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" & _
                    "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size" & _
                    ": 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtExpenseNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTaskID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BillableCost1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAPAccount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field49, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptVoucher_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' The title is passed through localize with its string key 36101, the same key the JSON
        ' table above lists for this title.
        setLayout(Me, localize("|36101|Vendor Invoice Detail|"), 1, "", 1, Nothing, "")
        ' Applied once per run rather than per invoice, so every invoice header in one output
        ' shows the auto number, or none does.
        Me.txtUniqueAutoNbr.Visible = AutoNbrVisible
        Me.nbrUniqueAutoNbr.Visible = AutoNbrVisible
    End Sub


    ''' <summary>
    ''' Runs once per invoice line. It builds the "number - name" columns and records the line's
    ''' currency.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' A DBNull field converts to an empty string through ToString, so missing parts simply
        ' drop out. For example, number "6100 " and name " Travel" give "6100 - Travel".
        txtExpenseNumber.Text = Me.Fields("ExpenseAccountNumber").Value.ToString.Trim & " - " & Me.Fields("ExpenseAccountName").Value.ToString.Trim
        txtProjectName.Text = Me.Fields("ProjectNumber").Value.ToString.Trim & " - " & Me.Fields("ProjectName").Value.ToString.Trim
        txtTaskID.Text = Me.Fields("TaskID").Value.ToString.Trim & " - " & Me.Fields("TaskName").Value.ToString.Trim
        ' When both the number and the name trim to nothing, the joined text is exactly " - ", so
        ' it is blanked. A line with only one part still shows the dash, for example "P100 - ".
        ' The expense account column is never blanked this way.
        If txtProjectName.Text = " - " Then txtProjectName.Text = ""
        If txtTaskID.Text = " - " Then txtTaskID.Text = ""
        ' Trimmed so that IDs differing only by padding count as one currency.
        Dim PCurrencyID As String = Me.Fields("PCurrencyID").Value.ToString.Trim
        ' Only the key set matters here; the value is never read.
        If Not htPCurrencyID.ContainsKey(PCurrencyID) Then htPCurrencyID.Add(PCurrencyID, PCurrencyID)
    End Sub

    Private Sub rptVoucher_ReportEnd(sender As Object, e As EventArgs) Handles Me.ReportEnd

    End Sub


    ''' <summary>
    ''' The report footer formats after every detail row, so the currency set is complete by this
    ''' point.
    ''' </summary>
    Private Sub ReportFooter_Format(sender As Object, e As EventArgs) Handles ReportFooter.Format
        ' The billable grand total adds BillableCost across all rows regardless of currency. With
        ' two or more currencies that sum mixes units, so it is hidden. The net cost total is
        ' always shown.
        If htPCurrencyID.Count > 1 Then BillableCost1.Visible = False
    End Sub

    ''' <summary>
    ''' Formats at the start of each VoucherKey group, before that invoice's detail rows, so the
    ''' visibility set here applies to the invoice whose rows follow.
    ''' </summary>
    Private Sub VoucherHeader_Format(sender As Object, e As EventArgs) Handles VoucherHeader.Format
        ' Only a value equal to 1 marks a credit card invoice. Any other value shows the due date.
        If Me.Fields("CreditCard").Value = 1 Then isCreditCard = True Else isCreditCard = False
        ' Visibility is set on every invoice header, so a credit card invoice does not leave the
        ' due date hidden for the next one.
        txtDueDate.Visible = Not isCreditCard
        ' The caption is hidden with the value, so a credit card invoice shows no "Due Date" label
        ' with an empty space beside it.
        lblDueDate.Visible = Not isCreditCard
    End Sub
End Class
End Namespace
