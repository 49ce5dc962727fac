' Prints a general journal as a portrait section report. Rows are grouped first by Entity and then
' by EntityKey, and each EntityKey group prints a bold header with the transaction's date, entity,
' reference and company name. Under that header, each detail row shows an account, memo, debit and
' credit, followed by a light grey rule. The constructor builds the layout and then loads the
' heading translations. ReportStart optionally swaps the logo and applies the localized title
' through setLayout, and Detail_Format builds the account text for each row. The OLE DB source
' created in InitializeComponent has an empty connection string and query.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
''' <summary>
''' Journal report with two group levels, Entity outside EntityKey, so rows must arrive sorted by
''' those columns for each transaction to print as one group.
''' </summary>
Public Class rptGLGeneralJournal
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	''' <summary>
	''' An empty value keeps the base report's logo; ReportStart replaces it only when this is
	''' non-empty.
	''' </summary>
	Public msGLCompanyLogo As String = String.Empty
	''' <summary>
	''' Sections are added in the order PageHeader, GroupHeader2, GroupHeader1, Detail,
	''' GroupFooter1, GroupFooter2, PageFooter, which nests the EntityKey group inside the Entity
	''' group.
	''' </summary>
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
	''' <summary>
	''' Bound to Entity with zero height, as are GroupFooter2 and PageFooter, so it only marks group
	''' breaks and prints nothing.
	''' </summary>
	Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	''' <summary>
	''' Keyed on EntityKey. It repeats at the top of each new page and stays with its first detail
	''' row, so a transaction header is not left alone at a page bottom.
	''' </summary>
	Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
	''' <summary>
	''' Headings sit in two rows: Top 0 lines up with the group header fields, Top 0.1875 with the
	''' detail columns.
	''' </summary>
	Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field37 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Field17, Field39, Field40 and txtComments form the group header row, bound to
	''' TransactionDate, Entity, Reference and CompanyName.
	''' </summary>
	Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Bound to Debit; txtBalance is bound to Credit and txtPlanStart to Memo.
	''' </summary>
	Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Has no DataField, so Detail_Format is the only place its text is set.
	''' </summary>
	Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' A grey (224,224,224) rule across the full 7.46875 width at the bottom of each detail row;
	''' Line2 draws the same kind of rule in GroupFooter1 after each transaction.
	''' </summary>
	Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
	Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing

    ''' <summary>
    ''' InitializeComponent runs first, so the controls named in the translation keys already exist
    ''' when loadLanguage receives them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys are control names; empty entries are data-bound and stay untranslated. S_35928
        ' pairs with the title key localized in ReportStart.
        loadLanguage("{'txtComments':{},'txtBalance':{},'txtAmount':{},'txtAccountName':{},'Field17':{},'Field28':{'FR':'Référence','stringKey':34147,'text':'Reference','ES':'Referencia','DE':'Verweis'},'Field40':{},'Field29':{'FR':'Mémo','stringKey':34148,'text':'Memo','ES':'memorándum','DE':'Memo'},'Field39':{},'txtPlanStart':{},'lblTask':{'FR':'Type','stringKey':34150,'text':'Type','ES':'Tipo','DE':'Typ'},'Field38':{'FR':'Compte','stringKey':34149,'text':'Account','ES':'Cuenta','DE':'Konto'},'S_35928':{'text':'General Journal','DE':'General Journal','stringKey':35928,'ES':'Diario General','FR':'Journal général'},'Field35':{'FR':'Débit','stringKey':34151,'text':'Debit','ES':'Débito','DE':'Debit'},'Field37':{'FR':'Crédit','stringKey':34152,'text':'Credit','ES':'Crédito','DE':'Kredit'},'Field36':{'FR':'Date','stringKey':34153,'text':'Date','ES':'Fecha','DE':'Datum'},'Field31':{'FR':'Nom','stringKey':34154,'text':'Name','ES':'Nombre','DE':'Namen'}}")
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources = New System.ComponentModel.ComponentResourceManager(GetType(rptGLGeneralJournal))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmount, Me.txtPlanStart, Me.txtAccountName, Me.txtBalance, Me.Line1})
        Me.Detail.Height = 0.1979167!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtAmount
        '
        Me.txtAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.DataField = "Debit"
        Me.txtAmount.Height = 0.125!
        Me.txtAmount.Left = 5.53125!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtAmount.Tag = "detail"
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0.03125!
        Me.txtAmount.Width = 0.96875!
        '
        'txtPlanStart
        '
        Me.txtPlanStart.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.Border.RightColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.Border.TopColor = System.Drawing.Color.Black
        Me.txtPlanStart.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPlanStart.DataField = "Memo"
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 2.40625!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPlanStart.Tag = "detail"
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0.03125!
        Me.txtPlanStart.Width = 3.125!
        '
        'txtAccountName
        '
        Me.txtAccountName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAccountName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAccountName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountName.Border.RightColor = System.Drawing.Color.Black
        Me.txtAccountName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountName.Border.TopColor = System.Drawing.Color.Black
        Me.txtAccountName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountName.Height = 0.125!
        Me.txtAccountName.Left = 0.03125!
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtAccountName.Tag = "detail"
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.03125!
        Me.txtAccountName.Width = 2.375!
        '
        'txtBalance
        '
        Me.txtBalance.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBalance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBalance.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBalance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBalance.Border.RightColor = System.Drawing.Color.Black
        Me.txtBalance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBalance.Border.TopColor = System.Drawing.Color.Black
        Me.txtBalance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBalance.DataField = "Credit"
        Me.txtBalance.Height = 0.125!
        Me.txtBalance.Left = 6.5!
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.OutputFormat = resources.GetString("txtBalance.OutputFormat")
        Me.txtBalance.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtBalance.Tag = "detail"
        Me.txtBalance.Text = Nothing
        Me.txtBalance.Top = 0.03125!
        Me.txtBalance.Width = 0.96875!
        '
        'Line1
        '
        Me.Line1.Border.BottomColor = System.Drawing.Color.Black
        Me.Line1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.LeftColor = System.Drawing.Color.Black
        Me.Line1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.RightColor = System.Drawing.Color.Black
        Me.Line1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.TopColor = System.Drawing.Color.Black
        Me.Line1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.0!
        Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Tag = "detail"
        Me.Line1.Top = 0.1875!
        Me.Line1.Width = 7.46875!
        Me.Line1.X1 = 0.0!
        Me.Line1.X2 = 7.46875!
        Me.Line1.Y1 = 0.1875!
        Me.Line1.Y2 = 0.1875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Field28, Me.Field29, Me.Field31, Me.Field35, Me.Field36, Me.Field37, Me.Field38})
        Me.PageHeader.Height = 0.34375!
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
        Me.lblTask.Left = 0.75!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.lblTask.Tag = "heading"
        Me.lblTask.Text = "Type"
        Me.lblTask.Top = 0.0!
        Me.lblTask.Width = 0.71875!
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
        Me.Field28.Left = 1.5!
        Me.Field28.Name = "Field28"
        Me.Field28.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.Field28.Tag = "heading"
        Me.Field28.Text = "Reference"
        Me.Field28.Top = 0.0!
        Me.Field28.Width = 1.34375!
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
        Me.Field29.Left = 2.375!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.Field29.Tag = "heading"
        Me.Field29.Text = "Memo"
        Me.Field29.Top = 0.1875!
        Me.Field29.Width = 3.125!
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
        Me.Field31.Left = 2.875!
        Me.Field31.Name = "Field31"
        Me.Field31.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.Field31.Tag = "heading"
        Me.Field31.Text = "Name"
        Me.Field31.Top = 0.0!
        Me.Field31.Width = 2.15625!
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
        Me.Field35.Left = 5.5!
        Me.Field35.Name = "Field35"
        Me.Field35.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.Field35.Tag = "heading"
        Me.Field35.Text = "Debit"
        Me.Field35.Top = 0.1875!
        Me.Field35.Width = 0.96875!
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
        Me.Field36.Left = 0.0!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.Field36.Tag = "heading"
        Me.Field36.Text = "Date"
        Me.Field36.Top = 0.0!
        Me.Field36.Width = 0.75!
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
        Me.Field37.Left = 6.5!
        Me.Field37.Name = "Field37"
        Me.Field37.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.Field37.Tag = "heading"
        Me.Field37.Text = "Credit"
        Me.Field37.Top = 0.1875!
        Me.Field37.Width = 0.96875!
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
        Me.Field38.Left = 0.0!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align" &
    ": middle; "
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "Account"
        Me.Field38.Top = 0.1875!
        Me.Field38.Width = 2.375!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.DataField = "Entity"
        Me.GroupHeader2.Height = 0.0!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field17, Me.Field39, Me.Field40, Me.txtComments})
        Me.GroupHeader1.DataField = "EntityKey"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        '
        'Field17
        '
        Me.Field17.Border.BottomColor = System.Drawing.Color.Black
        Me.Field17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.LeftColor = System.Drawing.Color.Black
        Me.Field17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.RightColor = System.Drawing.Color.Black
        Me.Field17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.TopColor = System.Drawing.Color.Black
        Me.Field17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.DataField = "TransactionDate"
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 0.03125!
        Me.Field17.Name = "Field17"
        Me.Field17.OutputFormat = resources.GetString("Field17.OutputFormat")
        Me.Field17.Style = "ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; "
        Me.Field17.Text = Nothing
        Me.Field17.Top = 0.03125!
        Me.Field17.Width = 0.75!
        '
        'Field39
        '
        Me.Field39.Border.BottomColor = System.Drawing.Color.Black
        Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field39.Border.LeftColor = System.Drawing.Color.Black
        Me.Field39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field39.Border.RightColor = System.Drawing.Color.Black
        Me.Field39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field39.Border.TopColor = System.Drawing.Color.Black
        Me.Field39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field39.DataField = "Entity"
        Me.Field39.Height = 0.15625!
        Me.Field39.Left = 0.78125!
        Me.Field39.Name = "Field39"
        Me.Field39.Style = "ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; "
        Me.Field39.Text = Nothing
        Me.Field39.Top = 0.03125!
        Me.Field39.Width = 0.71875!
        '
        'Field40
        '
        Me.Field40.Border.BottomColor = System.Drawing.Color.Black
        Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field40.Border.LeftColor = System.Drawing.Color.Black
        Me.Field40.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field40.Border.RightColor = System.Drawing.Color.Black
        Me.Field40.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field40.Border.TopColor = System.Drawing.Color.Black
        Me.Field40.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field40.DataField = "Reference"
        Me.Field40.Height = 0.15625!
        Me.Field40.Left = 1.5!
        Me.Field40.Name = "Field40"
        Me.Field40.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; "
        Me.Field40.Text = Nothing
        Me.Field40.Top = 0.03125!
        Me.Field40.Width = 1.34375!
        '
        'txtComments
        '
        Me.txtComments.Border.BottomColor = System.Drawing.Color.Black
        Me.txtComments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.LeftColor = System.Drawing.Color.Black
        Me.txtComments.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.RightColor = System.Drawing.Color.Black
        Me.txtComments.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.TopColor = System.Drawing.Color.Black
        Me.txtComments.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.DataField = "CompanyName"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 2.84375!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; "
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.03125!
        Me.txtComments.Width = 2.1875!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line2})
        Me.GroupFooter1.Height = 0.02083333!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Line2
        '
        Me.Line2.Border.BottomColor = System.Drawing.Color.Black
        Me.Line2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.LeftColor = System.Drawing.Color.Black
        Me.Line2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.RightColor = System.Drawing.Color.Black
        Me.Line2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.TopColor = System.Drawing.Color.Black
        Me.Line2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 0.03125!
        Me.Line2.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.0!
        Me.Line2.Width = 7.4375!
        Me.Line2.X1 = 0.03125!
        Me.Line2.X2 = 7.46875!
        Me.Line2.Y1 = 0.0!
        Me.Line2.Y2 = 0.0!
        '
        'rptGLGeneralJournal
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
        Me.PrintWidth = 7.489583!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

	Private Sub rptGLGeneralJournal_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportStart

		' lets change the logo.
		If msGLCompanyLogo.Length > 0 Then
			' The replacement happens before setLayout is called, so any use of reportLogo inside
			' that call sees the chosen logo.
			reportLogo = msGLCompanyLogo
		End If
		' load the report layout
		setLayout(Me, localize("|35928|General Journal|"), 1, "", 1, Nothing, "")

	End Sub
	'called when formatting each detail section
	Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
		' txtAccountName has no DataField, so this is its only text. Example: "1000 " and " Cash"
		' give "1000 - Cash".
		Me.txtAccountName.Text = Me.Fields("AccountNumber").Value.ToString.Trim + " - " + Me.Fields("AccountName").Value.ToString.Trim

	End Sub

End Class
End Namespace
