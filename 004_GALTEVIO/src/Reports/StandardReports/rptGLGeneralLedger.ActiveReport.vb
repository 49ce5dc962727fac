' Prints general ledger transactions grouped by GLAccountKey: a page heading row, the account
' name, a beginning balance, one line per transaction, and debit and credit subtotals for each
' account. The running balance lives in mcBalance. FetchData loads it from StartingBal when the
' account key changes, GroupHeader2_Format shows it, and Detail_Format adds each row's Amount and
' prints the result. ReportStart runs before any data and sets the logo, the optional column order
' and the title. The per-account order matters: FetchData must load the new balance before the
' group header and first detail row of that account are formatted.
Imports WJFramework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System

Namespace Reports.StandardReports
Public Class rptGLGeneralLedger
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' loadLanguage runs after InitializeComponent, so every control named in its table already
    ''' exists when the text is applied.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The keys are control names from InitializeComponent. Renaming a control changes which
        ' entry it matches.
        loadLanguage("{'txtComments':{},'txtBalance':{},'txtAmount':{},'txtStatus':{},'txtAccountName':{},'TextBox4':{},'TextBox3':{},'Debit1':{},'txtTask':{},'txtStartingBal':{},'TextBox1':{'FR':'Débit','stringKey':34156,'text':'Debit','ES':'Débito','DE':'Debit'},'txtAssignedTo':{},'S_35929':{'text':'General Ledger','DE':'Hauptbuch','stringKey':35929,'ES':'Contabilidad','FR':'Grand livre'},'Field37':{'FR':'Ballance','stringKey':34161,'text':'Balance','ES':'equilibrar','DE':'Gleichgewicht'},'txtPlanStart':{},'Field29':{'FR':'Mémo','stringKey':34157,'text':'Memo','ES':'memorándum','DE':'Memo'},'Field28':{'FR':'Référence','stringKey':34159,'text':'Reference','ES':'Referencia','DE':'Verweis'},'lblTask':{'FR':'Type','stringKey':34158,'text':'Type','ES':'Tipo','DE':'Typ'},'Field35':{'FR':'Montant','stringKey':34160,'text':'Amount','ES':'Cantidad','DE':'Menge'},'Credit1':{},'TextBox2':{'FR':'Crédit','stringKey':34162,'text':'Credit','ES':'Crédito','DE':'Kredit'},'Field36':{'FR':'Date','stringKey':34155,'text':'Date','ES':'Fecha','DE':'Datum'},'Field31':{'FR':'Nom','stringKey':34163,'text':'Name','ES':'Nombre','DE':'Namen'}}")
    End Sub

    Public sConditions As String
    ''' <summary>
    ''' Read by Detail_Format on every row. True sets NoWrap on the five text columns and false sets
    ''' WordWrap, so it must be set before the report runs.
    ''' </summary>
    Public notToWrap As Boolean
    ''' <summary>
    ''' Running balance for the current account. FetchData resets it and Detail_Format adds to it.
    ''' </summary>
    Private mcBalance As Double
    ''' <summary>
    ''' Starts at 0, so the first row with any other account key loads a starting balance.
    ''' </summary>
    Private lCurAcctKey As Long = 0
    Private cCurBal As Long
    ''' <summary>
    ''' When true, Detail_Format adds the voucher ID under the reference in each row where it is not
    ''' blank.
    ''' </summary>
    Public AutoNbrVisible As Boolean
    ''' <summary>
    ''' When true, ReportStart swaps the Debit, Credit and Balance columns; it must be set before
    ''' the report starts.
    ''' </summary>
    Public hasZALNETIACustomization As Boolean

    ''' <summary>
    ''' Read only once, in ReportStart, so a value set after the report has started is not used.
    ''' </summary>
    Public msGLCompanyLogo As String = String.Empty
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Breaks on GLAccountKey and uses RepeatStyle.All, so the account name is repeated at the top
    ''' of each page that the account continues onto.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Breaks on the same GLAccountKey as GroupHeader1 but does not repeat, so the beginning
    ''' balance prints once per account.
    ''' </summary>
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause of Detail_Format attaches to the section that
    ''' InitializeComponent assigns here.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

#Region " ActiveReports Designer generated code "


    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field37 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStartingBal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Bound to the Amount field. Detail_Format adds its value to mcBalance, so the running balance
    ''' depends on this binding.
    ''' </summary>
    Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Has no DataField and no summary, so its value comes only from Detail_Format.
    ''' </summary>
    Private txtBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Debit1 and Credit1 are SubTotals over GroupHeader2, so their sums restart for each account.
    ''' </summary>
    Private Debit1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Credit1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLGeneralLedger))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtStartingBal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Debit1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Credit1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartingBal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Debit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Credit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmount, Me.txtPlanStart, Me.txtAssignedTo, Me.txtTask, Me.txtStatus, Me.txtComments, Me.txtBalance, Me.Line1, Me.TextBox3, Me.TextBox4})
        Me.Detail.Height = 0.1666667!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtAmount
        '
        Me.txtAmount.DataField = "Amount"
        Me.txtAmount.Height = 0.125!
        Me.txtAmount.Left = 5.657!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtAmount.Tag = "detail"
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0.0!
        Me.txtAmount.Width = 0.94!
        '
        'txtPlanStart
        '
        Me.txtPlanStart.DataField = "Memo"
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 3.751!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPlanStart.Tag = "detail"
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0.0!
        Me.txtPlanStart.Width = 1.90625!
        '
        'txtAssignedTo
        '
        Me.txtAssignedTo.Height = 0.125!
        Me.txtAssignedTo.Left = 1.41!
        Me.txtAssignedTo.Name = "txtAssignedTo"
        Me.txtAssignedTo.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtAssignedTo.Tag = "detail"
        Me.txtAssignedTo.Text = Nothing
        Me.txtAssignedTo.Top = 0.0!
        Me.txtAssignedTo.Width = 0.78125!
        '
        'txtTask
        '
        Me.txtTask.DataField = "Entity"
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0.0!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtTask.Tag = "detail"
        Me.txtTask.Text = Nothing
        Me.txtTask.Top = 0.0!
        Me.txtTask.Width = 0.706!
        '
        'txtStatus
        '
        Me.txtStatus.DataField = "TransactionDate"
        Me.txtStatus.Height = 0.125!
        Me.txtStatus.Left = 0.706!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.OutputFormat = resources.GetString("txtStatus.OutputFormat")
        Me.txtStatus.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtStatus.Tag = "detail"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 0.0!
        Me.txtStatus.Width = 0.7040001!
        '
        'txtComments
        '
        Me.txtComments.DataField = "CompanyName"
        Me.txtComments.Height = 0.125!
        Me.txtComments.Left = 2.191!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtComments.Tag = "detail"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.0!
        Me.txtComments.Width = 1.56!
        '
        'txtBalance
        '
        Me.txtBalance.Height = 0.125!
        Me.txtBalance.Left = 6.597!
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.OutputFormat = resources.GetString("txtBalance.OutputFormat")
        Me.txtBalance.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBalance.SummaryGroup = "GroupHeader1"
        Me.txtBalance.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.None
        Me.txtBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.None
        Me.txtBalance.Tag = "detail"
        Me.txtBalance.Text = Nothing
        Me.txtBalance.Top = 0.0!
        Me.txtBalance.Width = 0.94!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.0!
        Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.15625!
        Me.Line1.Width = 9.416667!
        Me.Line1.X1 = 0.0!
        Me.Line1.X2 = 9.416667!
        Me.Line1.Y1 = 0.15625!
        Me.Line1.Y2 = 0.15625!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "Debit"
        Me.TextBox3.Height = 0.125!
        Me.TextBox3.Left = 7.537!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox3.Tag = "detail"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.0!
        Me.TextBox3.Width = 0.94!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "Credit"
        Me.TextBox4.Height = 0.125!
        Me.TextBox4.Left = 8.477!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox4.Tag = "detail"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.0!
        Me.TextBox4.Width = 0.94!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Field28, Me.Field29, Me.Field31, Me.Field35, Me.Field36, Me.Field37, Me.TextBox1, Me.TextBox2})
        Me.PageHeader.Height = 0.17725!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTask
        '
        Me.lblTask.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Height = 0.15625!
        Me.lblTask.Left = 0.0!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.lblTask.Tag = "heading"
        Me.lblTask.Text = "Type"
        Me.lblTask.Top = 0.0!
        Me.lblTask.Width = 0.706!
        '
        'Field28
        '
        Me.Field28.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Height = 0.15625!
        Me.Field28.Left = 1.41!
        Me.Field28.Name = "Field28"
        Me.Field28.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.Field28.Tag = "heading"
        Me.Field28.Text = "Reference"
        Me.Field28.Top = 0.0!
        Me.Field28.Width = 0.78125!
        '
        'Field29
        '
        Me.Field29.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Height = 0.15625!
        Me.Field29.Left = 3.751!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.Field29.Tag = "heading"
        Me.Field29.Text = "Memo"
        Me.Field29.Top = 0.0!
        Me.Field29.Width = 1.90625!
        '
        'Field31
        '
        Me.Field31.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Height = 0.15625!
        Me.Field31.Left = 2.191!
        Me.Field31.Name = "Field31"
        Me.Field31.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.Field31.Tag = "heading"
        Me.Field31.Text = "Name"
        Me.Field31.Top = 0.0!
        Me.Field31.Width = 1.56!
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
        Me.Field35.Left = 5.657!
        Me.Field35.Name = "Field35"
        Me.Field35.Style = "color: Black; font-size: 7pt; text-align: right; vertical-align: middle; ddo-cha" &
    "r-set: 1"
        Me.Field35.Tag = "heading"
        Me.Field35.Text = "Amount"
        Me.Field35.Top = 0.0!
        Me.Field35.Width = 0.94!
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
        Me.Field36.Left = 0.706!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.Field36.Tag = "heading"
        Me.Field36.Text = "Date"
        Me.Field36.Top = 0.0!
        Me.Field36.Width = 0.7040001!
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
        Me.Field37.Left = 6.597!
        Me.Field37.Name = "Field37"
        Me.Field37.Style = "color: Black; font-size: 7pt; text-align: right; vertical-align: middle; ddo-cha" &
    "r-set: 1"
        Me.Field37.Tag = "heading"
        Me.Field37.Text = "Balance"
        Me.Field37.Top = 0.0!
        Me.Field37.Width = 0.94!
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
        Me.TextBox1.Left = 7.537!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Debit"
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 0.94!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 8.477!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Credit"
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 0.94!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountName})
        Me.GroupHeader1.DataField = "GLAccountKey"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.21875!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtAccountName
        '
        Me.txtAccountName.DataField = "AccountFullName"
        Me.txtAccountName.Height = 0.15625!
        Me.txtAccountName.Left = 0.0!
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.OutputFormat = resources.GetString("txtAccountName.OutputFormat")
        Me.txtAccountName.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.0625!
        Me.txtAccountName.Width = 5.657!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtStartingBal, Me.Label20})
        Me.GroupHeader2.DataField = "GLAccountKey"
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtStartingBal
        '
        Me.txtStartingBal.Height = 0.15625!
        Me.txtStartingBal.Left = 6.597!
        Me.txtStartingBal.Name = "txtStartingBal"
        Me.txtStartingBal.OutputFormat = resources.GetString("txtStartingBal.OutputFormat")
        Me.txtStartingBal.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtStartingBal.Text = Nothing
        Me.txtStartingBal.Top = 0.078!
        Me.txtStartingBal.Width = 0.94!
        '
        'Label20
        '
        Me.Label20.Height = 0.171875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 3.751!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.Label20.Text = "Beginning Balance:"
        Me.Label20.Top = 0.078!
        Me.Label20.Width = 2.846!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Debit1, Me.Credit1})
        Me.GroupFooter2.Height = 0.2909722!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'Debit1
        '
        Me.Debit1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Debit1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Debit1.DataField = "Debit"
        Me.Debit1.Height = 0.1875!
        Me.Debit1.Left = 7.537!
        Me.Debit1.Name = "Debit1"
        Me.Debit1.OutputFormat = resources.GetString("Debit1.OutputFormat")
        Me.Debit1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Debit1.SummaryGroup = "GroupHeader2"
        Me.Debit1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Debit1.Text = Nothing
        Me.Debit1.Top = 0.062!
        Me.Debit1.Width = 0.94!
        '
        'Credit1
        '
        Me.Credit1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Credit1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Credit1.DataField = "Credit"
        Me.Credit1.Height = 0.1875!
        Me.Credit1.Left = 8.477!
        Me.Credit1.Name = "Credit1"
        Me.Credit1.OutputFormat = resources.GetString("Credit1.OutputFormat")
        Me.Credit1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Credit1.SummaryGroup = "GroupHeader2"
        Me.Credit1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Credit1.Text = Nothing
        Me.Credit1.Top = 0.062!
        Me.Credit1.Width = 0.94!
        '
        'rptGLGeneralLedger
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.46875!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartingBal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Debit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Credit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    Private Sub rptGLGeneralLedger_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' An empty logo path leaves reportLogo unchanged.
        If (msGLCompanyLogo.Length > 0) Then
            reportLogo = Me.msGLCompanyLogo
        End If
        ' Moves Debit and Credit into the two columns after Amount and puts Balance last.
        ' Headings, detail fields and footer totals use the same Left values, so they must move
        ' together to stay lined up.
        If hasZALNETIACustomization Then
            ' All three columns are 0.94 wide, so the new Left values move each one column over.
            ' Debit goes from 7.537 to 6.597, Credit from 8.477 to 7.537, and Balance from 6.597
            ' to the last column at 8.477.
            Me.TextBox3.Left = 6.597
            Me.TextBox4.Left = 7.537
            Me.txtBalance.Left = 8.477
            Me.TextBox1.Left = 6.597
            Me.TextBox2.Left = 7.537
            Me.Field37.Left = 8.477
            Me.txtStartingBal.Left = 8.477
            Me.Debit1.Left = 6.597
            Me.Credit1.Left = 7.537
        End If
        ' Called after the columns have been moved. The key 35929 in the title matches the S_35929
        ' entry in the constructor's language table.
        setLayout(Me, localize("|35929|General Ledger|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' Adds the amount before showing the balance, so each row shows the balance after its own
        ' amount. For example, a start of 100 with amounts 25 and -10 shows 125, then 115.
        mcBalance = mcBalance + txtAmount.Value
        ' mcBalance still holds the balance from earlier rows, so a row that is formatted again
        ' would be added twice.
        txtBalance.Value = mcBalance
        ' Turns "&apos;" back into an apostrophe before the HTML is stripped, and sets the text
        ' from the Memo field each row.
        Dim sm As String = StripHTML(Replace(OverrideBlank(Fields.Item("Memo").Value), "&apos;", "'"), True, True)
        ' Setting Text here replaces the raw value from the Memo binding with the cleaned text.
        txtPlanStart.Text = sm
        ' Set on every row so that the notToWrap flag governs all five text columns.
        If notToWrap Then
            txtAssignedTo.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtComments.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtPlanStart.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtTask.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtStatus.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        Else
            txtAssignedTo.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtComments.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtPlanStart.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtTask.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtStatus.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
        End If
        ' txtAssignedTo has no DataField, so this line is its only source of text. Assigning it
        ' fresh on each row keeps voucher IDs from building up across rows.
        txtAssignedTo.Text = OverrideNull(Fields.Item("Reference").Value)
        ' Adds the voucher ID in parentheses on a second line only when AutoNbrVisible is set and
        ' the ID is not blank. For example, reference "INV-1" with voucher 42 shows "INV-1" and
        ' then "(42)".
        If AutoNbrVisible And OverrideNull(Fields.Item("VoucherID").Value) <> "" Then
            txtAssignedTo.Text += vbNewLine & "(" & OverrideNull(Fields.Item("VoucherID").Value) & ")"
        End If
    End Sub

    ''' <summary>
    ''' Shows the starting balance that FetchData has just loaded for this account, before any
    ''' detail amounts are added.
    ''' </summary>
    Private Sub GroupHeader2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.Format
        ' Any exception while setting the value is swallowed, so the header still prints.
        Try
            txtStartingBal.Value = mcBalance
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Each account's running balance starts from the StartingBal of its first row. It is loaded
    ''' here, when GLAccountKey changes, so that GroupHeader2 and the first detail row already see
    ''' the new account's balance. A null StartingBal counts as 0.
    ''' </summary>
    Private Sub rptGLGeneralLedger_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        ' A null key maps to -1. A run of null-key rows therefore loads its starting balance only
        ' at the first row of the run.
        If lCurAcctKey <> OverrideNull(Fields.Item("GLAccountKey").Value, -1L) Then
            lCurAcctKey = OverrideNull(Fields.Item("GLAccountKey").Value, -1L)
            ' The previous account's total is discarded here. For example, if account 10 ends at
            ' 115 and account 11 has StartingBal 50, account 11's header shows 50 and its first
            ' amount of 5 shows 55.
            mcBalance = OverrideNull(Fields.Item("StartingBal").Value, 0.0#, 2)
        End If
    End Sub

End Class
End Namespace
