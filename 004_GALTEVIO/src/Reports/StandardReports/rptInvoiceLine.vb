' Renders invoice lines inside a parent report. ReportStart runs once to copy the parent's fonts
' and, if asked, to strip currency symbols. For each record, FetchData fills private fields that
' Detail_Format then reads. Detail_Format takes one of two paths: summary lines (LineType 1) or
' detail lines. Either path can build a new rptInvoiceDetailSR, filled with time, expense and two
' kinds of order views through the shared DAL d. Detail lines can also get an rptInvoiceCF for
' custom fields through GetCF. Afterwards, one top-down pass places the visible blocks using the
' running total mdTop.
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.ComponentModel

Imports GALTEVIO.Framework
Imports System.Collections.Generic

Namespace Reports.StandardReports
    ''' <summary>
    ''' Subreport that lays out one invoice line per record. FetchData reads and scales the record's
    ''' values, then Detail_Format sets visibility, text and positions. Settings come in through the
    ''' public fields.
    ''' </summary>
    Public Class rptInvoiceLine
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Public Properties"
        ''' <summary>
        ''' Per-record values after the split percentage is applied.
        ''' </summary>
        Private mdHours As Double
        ''' <summary>
        ''' Labor and expense use the same split-scaled values as hours, and the quantity text in
        ''' Detail_Format is built only from these three.
        ''' </summary>
        Private mdLabor As Double
        Private mdExpense As Double
        ''' <summary>
        ''' Compared with mlLineInvoiceKey in FetchData to choose where the tax mark comes from.
        ''' </summary>
        Public mlInvoiceKey As Int64
        ''' <summary>
        ''' Set by the caller for each line. When it equals mlInvoiceKey, the line belongs to the
        ''' invoice being printed and its own three tax fields decide the mark.
        ''' </summary>
        Public mlLineInvoiceKey As Int64
        Private mlInvoiceLineKey As Int64
        ''' <summary>
        ''' One DAL object serves every query in this report and is also handed to each nested
        ''' detail report. Its parameter list is shared, so each query starts with RemoveParameters.
        ''' </summary>
        Public d As GALTEVIO.Framework.DAL
        Public s As GALTEVIO.Framework.DBSession
        ''' <summary>
        ''' Not read here. It is passed unchanged to each rptInvoiceDetailSR built in Detail_Format.
        ''' </summary>
        Public moFlds As Hashtable
        ''' <summary>
        ''' The mi flags below are compared only with 1 or 0 in the shown code, so any other value
        ''' acts like "off" where the test is "= 1".
        ''' </summary>
        Public miShowAmountsAtSummary As Short
        Public miShowDetailLines As Short
        Public miQtyDescription As Short
        Public miShowProjectNumber As Short
        Public miShowClientProjectNumber As Short
        Public miShowProjectCustomFlds As Short
        Public miShowProjectDescription As Integer
        Public msClientProjectNumberLabel As String
        Public mbShowProjectOnLines As Boolean
        Public miShowAE As Short
        Public miShowPM As Short
        Public miShowTime As Short
        Public miShowExpenses As Short
        Public miShowComments As Short
        Public miTimeSummaryLevel As Short
        Public mdPercentageSplit As Double
        Dim sLineDescription As String
        Private msProjectDescription As String
        Public miDetailsHeaderBorder As Integer
        ''' <summary>
        ''' Defaults to 0, which keeps the quantity and unit amount columns hidden and the subject
        ''' and description at their full indented width.
        ''' </summary>
        Public miShowLineQuantityRate As Short = 0
        Public ClientLabel As String
        Public mlUserKey As Int64

        Private iShowDetail As Integer
        Private iShowQuantity As Integer
        Private iLineType As Integer
        ''' <summary>
        ''' Base left edge and width for subject and description. They are reset for each record
        ''' before the LineLevel indent is applied.
        ''' </summary>
        Private lLeft As Double
        Private lWidth As Double
        ''' <summary>
        ''' Nesting level of the line, read from LineLevel and used for indenting.
        ''' </summary>
        Private lBump As Double
        Private lAmtLeft As Double
        ''' <summary>
        ''' Built fresh for every record from hours, labor and expense, then shown in
        ''' QtyDescription.
        ''' </summary>
        Private sQty As String = ""
        ''' <summary>
        ''' Detail_Format prints the tax mark only when this is exactly 1. A ChildTaxable value of
        ''' 2, for example, prints no mark.
        ''' </summary>
        Private iTaxable As Short
        Private lCustomFieldKey As Int64
        Private msClientProjectNumber As String
        Private lProjectKey As Int64
        Private sProjectName As String
        Private sAE As String
        ''' <summary>
        ''' Running vertical position, in inches, used to stack the visible blocks under the
        ''' subject.
        ''' </summary>
        Private mdTop As Double
        Private lParentLineKey As Int64
        Private iBillFrom As Integer
        Public miShowLaborHrs As Integer
        Public miShowLaborRate As Integer
        Public miShowTitle As Integer
        Public miGroupLaborDetailBy As Integer
        Public miShowExpDate As Integer
        Public miShowExpDescription As Integer
        Public miShowExpComments As Integer
        Public miShowExpItemDesc As Integer
        Public miShowExpQty As Integer
        Public miShowExpRate As Integer
        Public miShowExpNet As Integer
        Public miShowExpMarkup As Integer
        Public miShowExpGross As Integer
        Public miSortExpBy As Integer
        Public miGroupExpByItem As Integer
        Public miBCHideDetails As Integer
        Public miIOHideDetails As Integer
        Public miBCGroupByOrder As Integer
        Public miIOGroupByOrder As Integer
        ''' <summary>
        ''' Public, but FetchData overwrites it for every record from SummarySubCount. On summary
        ''' lines it decides whether detail can attach when detail lines are shown.
        ''' </summary>
        Public miSummarySubCount As Integer
        ''' <summary>
        ''' Copied into each nested detail report, because removeCurrencyFormats here only walks
        ''' this report's own sections.
        ''' </summary>
        Public mbRemoveCurrencyFormats As Boolean

#End Region

#Region " ActiveReports Designer generated code "

        ''' <summary>
        ''' InitializeComponent runs before loadLanguage. The language table's keys match the
        ''' control names that InitializeComponent creates.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the ActiveReports Designer
            InitializeComponent()
            ' Entries keyed S_ plus a number hold the translations for the localize calls below
            ' that quote the same number.
            loadLanguage("{'txtQuantity':{},'txtUnitAmount':{},'txtAE':{},'txtProjectDescription':{},'lblAE':{},'txtBilledTotalAmount2':{},'txtLineDesc':{},'S_35964':{'text':' per hour. Labor: ','DE':' pro Stunde. Arbeit: ','stringKey':35964,'ES':' por hora. Trabajo: ','FR':' par heure. Travail: '},'QtyDescription':{},'S_35965':{'text':'Expenses: ','DE':'Aufwendungen: ','stringKey':35965,'ES':'Gastos: ','FR':'Dépenses: '},'S_35963':{'text':' Hours at ','DE':' Stunden bei ','stringKey':35963,'ES':' Horas en ','FR':' Heures à '},'txtBilledTotalAmount':{},'txtClientProject':{},'txtLineSubject':{'FR':'X','stringKey':34252,'text':'X','ES':'X','DE':'X'},'S_35966':{'text':'Project','DE':'Projekt','stringKey':35966,'ES':'Proyecto','FR':'Projet'},'txtTaxable':{},'txtProject':{},'lblClientProject':{},'S_35968':{'text':' Project Number','DE':' Projektnummer','stringKey':35968,'ES':' Número de proyecto','FR':' Numéro de projet'},'S_35967':{'text':'AE','DE':'Ae','stringKey':35967,'ES':'Ae','FR':'Ae'},'lblProject':{}}")
        End Sub

        'NOTE: The following procedure is required by the ActiveReports Designer
        'It can be modified using the ActiveReports Designer
        'Do not modify it using the code editor.
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource

        ''' <summary>
        ''' Bound to LineSubject. Its Left and Width are changed per record for indenting and for
        ''' the quantity column.
        ''' </summary>
        Private txtLineSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Both this and txtBilledTotalAmount2 are bound to pTotalAmount. On detail lines exactly
        ''' one of them is made visible. This one sits on the subject row.
        ''' </summary>
        Private txtBilledTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Bound to Taxable, but Detail_Format assigns its Text as "*" or an empty string from
        ''' iTaxable for every record.
        ''' </summary>
        Private txtTaxable As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Has a solid top border and is placed below the detail subreport when that subreport has
        ''' data.
        ''' </summary>
        Private txtBilledTotalAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtLineDesc As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Receives a new rptInvoiceCF from GetCF when the line has custom field data.
        ''' </summary>
        Private CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
        Private lblClientProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtClientProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Shows the generated "hours at rate, labor, expenses" text. It is placed directly under
        ''' the subject.
        ''' </summary>
        Private QtyDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblAE As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtAE As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Holds the rptInvoiceDetailSR built for the current record. It is hidden unless a detail
        ''' report is attached.
        ''' </summary>
        Private subrptDetail As GrapeCity.ActiveReports.SectionReportModel.SubReport
        Private txtProjectDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox

        ''' <summary>
        ''' Hidden by the designer settings. Shown only when miShowLineQuantityRate is 1, on detail
        ''' lines.
        ''' </summary>
        Private txtQuantity As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtUnitAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox

        Private Sub InitializeComponent()
            Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptInvoiceLine))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtLineSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtBilledTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTaxable = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtBilledTotalAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtLineDesc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.lblClientProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtClientProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.QtyDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblAE = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtAE = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.subrptDetail = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.txtProjectDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtQuantity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtUnitAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            CType(Me.txtLineSubject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtBilledTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTaxable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtBilledTotalAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtLineDesc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblClientProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtClientProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.QtyDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblAE, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAE, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProjectDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtUnitAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0.0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtLineSubject, Me.txtBilledTotalAmount, Me.txtTaxable, Me.txtBilledTotalAmount2, Me.txtLineDesc, Me.CFSubReport, Me.lblClientProject, Me.txtClientProject, Me.txtProject, Me.lblProject, Me.QtyDescription, Me.lblAE, Me.txtAE, Me.subrptDetail, Me.txtProjectDescription, Me.txtQuantity, Me.txtUnitAmount})
            Me.Detail.Height = 1.28125!
            Me.Detail.Name = "Detail"
            '
            'txtLineSubject
            '
            Me.txtLineSubject.CanShrink = True
            Me.txtLineSubject.ClassName = "DetailLine"
            Me.txtLineSubject.DataField = "LineSubject"
            Me.txtLineSubject.Height = 0.25!
            Me.txtLineSubject.Left = 0.0625!
            Me.txtLineSubject.Name = "txtLineSubject"
            Me.txtLineSubject.Text = "X"
            Me.txtLineSubject.Top = 0.04!
            Me.txtLineSubject.Width = 6.1875!
            '
            'txtBilledTotalAmount
            '
            Me.txtBilledTotalAmount.CanShrink = True
            Me.txtBilledTotalAmount.ClassName = "DetailLine"
            Me.txtBilledTotalAmount.DataField = "pTotalAmount"
            Me.txtBilledTotalAmount.Height = 0.172!
            Me.txtBilledTotalAmount.Left = 6.26!
            Me.txtBilledTotalAmount.Name = "txtBilledTotalAmount"
            Me.txtBilledTotalAmount.OutputFormat = resources.GetString("txtBilledTotalAmount.OutputFormat")
            Me.txtBilledTotalAmount.Style = "text-align: right"
            Me.txtBilledTotalAmount.Text = Nothing
            Me.txtBilledTotalAmount.Top = 0.04166667!
            Me.txtBilledTotalAmount.Width = 1.0!
            '
            'txtTaxable
            '
            Me.txtTaxable.CanShrink = True
            Me.txtTaxable.ClassName = "DetailLine"
            Me.txtTaxable.DataField = "Taxable"
            Me.txtTaxable.Height = 0.171875!
            Me.txtTaxable.Left = 7.265625!
            Me.txtTaxable.Name = "txtTaxable"
            Me.txtTaxable.Style = "text-align: center"
            Me.txtTaxable.Text = Nothing
            Me.txtTaxable.Top = 0.04166667!
            Me.txtTaxable.Width = 0.1875!
            '
            'txtBilledTotalAmount2
            '
            Me.txtBilledTotalAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtBilledTotalAmount2.ClassName = "DetailLine"
            Me.txtBilledTotalAmount2.DataField = "pTotalAmount"
            Me.txtBilledTotalAmount2.Height = 0.2!
            Me.txtBilledTotalAmount2.Left = 6.26!
            Me.txtBilledTotalAmount2.Name = "txtBilledTotalAmount2"
            Me.txtBilledTotalAmount2.OutputFormat = resources.GetString("txtBilledTotalAmount2.OutputFormat")
            Me.txtBilledTotalAmount2.Style = "text-align: right"
            Me.txtBilledTotalAmount2.Text = Nothing
            Me.txtBilledTotalAmount2.Top = 1.0625!
            Me.txtBilledTotalAmount2.Width = 1.0!
            '
            'txtLineDesc
            '
            Me.txtLineDesc.CanShrink = True
            Me.txtLineDesc.ClassName = "DetailDesc"
            Me.txtLineDesc.Height = 0.0625!
            Me.txtLineDesc.Left = 0.0625!
            Me.txtLineDesc.Name = "txtLineDesc"
            Me.txtLineDesc.Text = Nothing
            Me.txtLineDesc.Top = 0.4114583!
            Me.txtLineDesc.Width = 7.3125!
            '
            'CFSubReport
            '
            Me.CFSubReport.CloseBorder = False
            Me.CFSubReport.Height = 0.0625!
            Me.CFSubReport.Left = 0.0625!
            Me.CFSubReport.Name = "CFSubReport"
            Me.CFSubReport.Report = Nothing
            Me.CFSubReport.Top = 0.796875!
            Me.CFSubReport.Width = 7.3125!
            '
            'lblClientProject
            '
            Me.lblClientProject.CanShrink = True
            Me.lblClientProject.ClassName = "DetailDesc"
            Me.lblClientProject.Height = 0.04166668!
            Me.lblClientProject.Left = 0.0625!
            Me.lblClientProject.Name = "lblClientProject"
            Me.lblClientProject.Text = Nothing
            Me.lblClientProject.Top = 0.5885417!
            Me.lblClientProject.Width = 1.510417!
            '
            'txtClientProject
            '
            Me.txtClientProject.CanShrink = True
            Me.txtClientProject.ClassName = "DetailDesc"
            Me.txtClientProject.Height = 0.04166668!
            Me.txtClientProject.Left = 1.614583!
            Me.txtClientProject.Name = "txtClientProject"
            Me.txtClientProject.Text = Nothing
            Me.txtClientProject.Top = 0.5885417!
            Me.txtClientProject.Width = 5.78125!
            '
            'txtProject
            '
            Me.txtProject.CanShrink = True
            Me.txtProject.ClassName = "DetailDesc"
            Me.txtProject.Height = 0.04166668!
            Me.txtProject.Left = 1.614583!
            Me.txtProject.Name = "txtProject"
            Me.txtProject.Text = Nothing
            Me.txtProject.Top = 0.5260416!
            Me.txtProject.Width = 5.78125!
            '
            'lblProject
            '
            Me.lblProject.CanShrink = True
            Me.lblProject.ClassName = "DetailDesc"
            Me.lblProject.Height = 0.04166668!
            Me.lblProject.Left = 0.0625!
            Me.lblProject.Name = "lblProject"
            Me.lblProject.Text = Nothing
            Me.lblProject.Top = 0.5260416!
            Me.lblProject.Width = 1.510417!
            '
            'QtyDescription
            '
            Me.QtyDescription.CanShrink = True
            Me.QtyDescription.ClassName = "DetailDesc"
            Me.QtyDescription.Height = 0.0625!
            Me.QtyDescription.Left = 0.0625!
            Me.QtyDescription.Name = "QtyDescription"
            Me.QtyDescription.Text = Nothing
            Me.QtyDescription.Top = 0.2864583!
            Me.QtyDescription.Width = 7.3125!
            '
            'lblAE
            '
            Me.lblAE.CanShrink = True
            Me.lblAE.ClassName = "DetailDesc"
            Me.lblAE.Height = 0.04166668!
            Me.lblAE.Left = 0.0625!
            Me.lblAE.Name = "lblAE"
            Me.lblAE.Text = Nothing
            Me.lblAE.Top = 0.6927084!
            Me.lblAE.Width = 1.510417!
            '
            'txtAE
            '
            Me.txtAE.CanShrink = True
            Me.txtAE.ClassName = "DetailDesc"
            Me.txtAE.Height = 0.04166668!
            Me.txtAE.Left = 1.614583!
            Me.txtAE.Name = "txtAE"
            Me.txtAE.Text = Nothing
            Me.txtAE.Top = 0.6927084!
            Me.txtAE.Width = 5.78125!
            '
            'subrptDetail
            '
            Me.subrptDetail.CloseBorder = False
            Me.subrptDetail.Height = 0.0625!
            Me.subrptDetail.Left = 0.0625!
            Me.subrptDetail.Name = "subrptDetail"
            Me.subrptDetail.Report = Nothing
            Me.subrptDetail.Top = 0.9635417!
            Me.subrptDetail.Width = 7.385417!
            '
            'txtProjectDescription
            '
            Me.txtProjectDescription.CanShrink = True
            Me.txtProjectDescription.ClassName = "DetailDesc"
            Me.txtProjectDescription.Height = 0.04166668!
            Me.txtProjectDescription.Left = 1.614583!
            Me.txtProjectDescription.Name = "txtProjectDescription"
            Me.txtProjectDescription.Text = Nothing
            Me.txtProjectDescription.Top = 0.8958333!
            Me.txtProjectDescription.Width = 5.78125!
            '
            'txtQuantity
            '
            Me.txtQuantity.ClassName = "Details"
            Me.txtQuantity.DataField = "Quantity"
            Me.txtQuantity.Height = 0.2!
            Me.txtQuantity.Left = 4.6875!
            Me.txtQuantity.Name = "txtQuantity"
            Me.txtQuantity.OutputFormat = resources.GetString("txtQuantity.OutputFormat")
            Me.txtQuantity.Style = "text-align: right"
            Me.txtQuantity.Text = Nothing
            Me.txtQuantity.Top = 1.0625!
            Me.txtQuantity.Visible = False
            Me.txtQuantity.Width = 0.7!
            '
            'txtUnitAmount
            '
            Me.txtUnitAmount.ClassName = "Details"
            Me.txtUnitAmount.DataField = "UnitAmount"
            Me.txtUnitAmount.Height = 0.2!
            Me.txtUnitAmount.Left = 5.375!
            Me.txtUnitAmount.Name = "txtUnitAmount"
            Me.txtUnitAmount.OutputFormat = resources.GetString("txtUnitAmount.OutputFormat")
            Me.txtUnitAmount.Style = "text-align: right"
            Me.txtUnitAmount.Text = Nothing
            Me.txtUnitAmount.Top = 1.0625!
            Me.txtUnitAmount.Visible = False
            Me.txtUnitAmount.Width = 0.875!
            '
            'rptInvoiceLine
            '
            Me.MasterReport = False
            oleDBDataSource1.ConnectionString = ""
            oleDBDataSource1.SQL = ""
            Me.DataSource = oleDBDataSource1
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.489583!
            Me.Sections.Add(Me.Detail)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
                        "lic", "Heading2", "Normal"))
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
            CType(Me.txtLineSubject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtBilledTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTaxable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtBilledTotalAmount2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtLineDesc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblClientProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtClientProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.QtyDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblAE, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAE, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProjectDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtQuantity, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtUnitAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub
#End Region

        Private Sub rptInvoiceLine_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
            ' Raw amounts are scaled by the split percentage. Hours 10, Labor 1500 and a split of
            ' 40 give 4 hours and 600 labor. With mdPercentageSplit left at its default of 0,
            ' every amount here comes out 0.
            mdHours = m.OverrideNull(Me.Fields("Hours").Value, 0.0, 3) * (mdPercentageSplit / 100)
            ' Each value becomes 0 when its field is null, before scaling. A null Labor with a
            ' split of 50 still gives 0.
            mdLabor = m.OverrideNull(Me.Fields("Labor").Value, 0.0, 2) * (mdPercentageSplit / 100)
            mdExpense = m.OverrideNull(Me.Fields("Expense").Value, 0.0, 2) * (mdPercentageSplit / 100)
            ' A null key becomes 0 and is then sent as 0 to the detail queries.
            mlInvoiceLineKey = m.OverrideNull(Me.Fields("InvoiceLineKey").Value, 0)
            miSummarySubCount = CInt(m.OverrideNull(Me.Fields("SummarySubCount").Value, 0))

            ' A null LineType defaults to 2. Every value other than 1 is laid out as a detail
            ' line.
            iLineType = CInt(m.OverrideNull(Me.Fields("LineType").Value, 2))
            ' A null LineLevel gives 0, meaning no indent. Level 3 would move the subject right by
            ' 0.6 inch.
            lBump = m.OverrideNull(Me.Fields("LineLevel").Value, 0)
            ' A line of the invoice being printed is taxable when any of its three tax fields is
            ' positive. Otherwise the single ChildTaxable value is used as it is.
            If mlInvoiceKey = mlLineInvoiceKey Then
                ' Or evaluates all three tests. Taxable 0, Taxable2 0 and Taxable3 1 give iTaxable
                ' 1.
                If m.OverrideNull(Me.Fields("Taxable").Value, 0) > 0 Or m.OverrideNull(Me.Fields("Taxable2").Value, 0) > 0 Or m.OverrideNull(Me.Fields("Taxable3").Value, 0) > 0 Then
                    iTaxable = 1
                Else
                    iTaxable = 0
                End If
            Else
                ' Taken as stored, so only a stored 1 later produces the "*" mark.
                iTaxable = CShort(m.OverrideNull(Me.Fields("ChildTaxable").Value, 0))
            End If

            ' 0 when null. A key of 0 skips the custom field block in Detail_Format.
            lCustomFieldKey = m.OverrideNull(Me.Fields("CustomFieldKey").Value, 0)
            msClientProjectNumber = m.OverrideNull(Me.Fields("ClientProjectNumber").Value.ToString.Trim)
            ' Trimmed, so a description of only spaces becomes empty and Detail_Format writes an
            ' empty string.
            sLineDescription = m.OverrideNull(Me.Fields("LineDescription").Value).Trim
            ' A key of 0 hides the whole project, AE, client project number and custom field block
            ' on detail lines.
            lProjectKey = m.OverrideNull(Me.Fields("LineProjectKey").Value, 0)
            lParentLineKey = m.OverrideNull(Me.Fields("ParentLineKey").Value, 0)
            ' Even with both fields null this yields ": ", never an empty string.
            sProjectName = m.OverrideNull(Me.Fields("ProjectNumber").Value).Trim & ": " & m.OverrideNull(Me.Fields("ProjectName").Value).Trim
            ' An empty name after trimming hides the AE row, whatever miShowAE is.
            sAE = m.OverrideNull(Me.Fields("AEName").Value).Trim
            msProjectDescription = m.OverrideNull(Me.Fields("ProjectDescription").Value).Trim
        End Sub

#Region " Shared Routines "
        ''' <summary>
        ''' Styles are matched to the parent report by name. Every style name defined here is looked
        ''' up in ParentReport's stylesheet, so this report runs only as a subreport.
        ''' </summary>
        Private Sub rptInvoiceLine_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            ' Short is enough because the stylesheet holds the fourteen rules added in
            ' InitializeComponent.
            Dim i As Short

            For i = 0 To StyleSheet.Count - 1
                ' Each rule name is passed on so SetStyle can copy the parent's font settings into
                ' this report's matching rule.
                SetStyle(StyleSheet(i).Name)
            Next i

            ' The nested detail report receives the same flag through
            ' oDetail.mbRemoveCurrencyFormats, because this pass does not reach into subreports.
            If mbRemoveCurrencyFormats Then
                ' Runs after the font copy and changes only text boxes in this report's own
                ' sections.
                removeCurrencyFormats(Me)
            End If
        End Sub

        ''' <summary>
        ''' Only font name, size, bold and italic come from the parent. Alignment and other settings
        ''' stay as defined here.
        ''' </summary>
        Private Sub SetStyle(ByVal StyleName As String)
            Dim MainStyle As GrapeCity.ActiveReports.SectionReportModel.Style
            Dim ParentStyle As GrapeCity.ActiveReports.SectionReportModel.Style

            ' The style objects are edited in place, so the controls whose ClassName names this
            ' style pick up the new font.
            MainStyle = StyleSheet(StyleName)
            ParentStyle = ParentReport.StyleSheet(StyleName)

            MainStyle.FontName = ParentStyle.FontName
            MainStyle.FontSize = ParentStyle.FontSize
            MainStyle.FontBold = ParentStyle.FontBold
            MainStyle.FontItalic = ParentStyle.FontItalic
        End Sub

        ''' <summary>
        ''' Only text boxes whose format is exactly "c" change to "n", which keeps the number format
        ''' without the currency symbol. "C" or "c2" are left alone. Only the sections of rpt are
        ''' walked, not the reports inside its subreports.
        ''' </summary>
        Private Sub removeCurrencyFormats(ByVal rpt As GrapeCity.ActiveReports.SectionReport)
            ' A Nothing argument falls back to this report, so a call with Nothing still has
            ' sections to walk.
            If rpt Is Nothing Then
                rpt = Me
            End If
            ' Only direct controls of each section are checked. A SubReport control is not a
            ' TextBox and is passed over.
            Dim secs As GrapeCity.ActiveReports.SectionCollection = rpt.Sections
            For Each sec As GrapeCity.ActiveReports.SectionReportModel.Section In secs
                ' oCtrl is Object, so OutputFormat is late-bound, which needs Option Strict Off.
                For Each oCtrl As Object In sec.Controls
                    If TypeOf oCtrl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                        If oCtrl.OutputFormat = "c" Then
                            oCtrl.OutputFormat = "n"
                        End If
                    End If
                Next
            Next
        End Sub

#End Region

#Region " Public Subs "

        ''' <summary>
        ''' The same controls are reused for every record. Each optional block is hidden first and
        ''' shown again only when this record needs it, so a previous line's project or AE does not
        ''' carry over.
        ''' </summary>
        Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
            ' Base values are set again for each record, so the indent for one line does not add
            ' to the previous line's.
            lLeft = 0.05
            lWidth = 6.31
            lAmtLeft = 6.375
            ' Each LineLevel indents by 0.2 inch and narrows by the same amount. Level 2 gives
            ' Left 0.45 and Width 5.91.
            txtLineSubject.Left = lLeft + (lBump * 0.2)
            txtLineSubject.Width = lWidth - (lBump * 0.2)
            txtLineDesc.Left = lLeft + (lBump * 0.2)
            txtLineDesc.Width = lWidth - (lBump * 0.2)
            CFSubReport.Visible = False
            txtProjectDescription.Visible = False
            lblProject.Visible = False
            txtProject.Visible = False
            subrptDetail.Visible = False
            lblClientProject.Visible = False
            txtClientProject.Visible = False
            lblAE.Visible = False
            txtAE.Visible = False
            txtQuantity.Visible = False
            txtUnitAmount.Visible = False

            ' Cleared for each record so quantity text from the previous line is not reused.
            sQty = ""

            ' LineType 1 marks a summary line. FetchData turns a null LineType into 2, so it takes
            ' the detail branch.
            If iLineType = 1 Then
                'summary lines
                If miShowAmountsAtSummary = 1 Then
                    txtBilledTotalAmount.Visible = True

                    ' With detail lines hidden, the summary amount uses the detail-line style,
                    ' while subject and description keep the summary styles.
                    If miShowDetailLines = 0 Then
                        txtLineSubject.ClassName = "SummaryLine"
                        txtLineDesc.ClassName = "SummaryDesc"
                        txtBilledTotalAmount.ClassName = "DetailLine"
                        txtBilledTotalAmount2.ClassName = "DetailLine"
                    Else
                        txtLineSubject.ClassName = "SummaryLine"
                        txtLineDesc.ClassName = "SummaryDesc"
                        txtBilledTotalAmount.ClassName = "SummaryLine"
                        txtBilledTotalAmount2.ClassName = "SummaryLine"
                    End If

                    If iTaxable = 1 Then
                        txtTaxable.Text = "*"
                    Else
                        txtTaxable.Text = ""
                    End If
                Else
                    ' No amount prints, so the tax mark is cleared too, even for a taxable line.
                    txtLineSubject.ClassName = "SummaryLine"
                    txtLineDesc.ClassName = "SummaryDesc"
                    txtBilledTotalAmount.Visible = False
                    txtTaxable.Text = ""
                End If

                ' On summary lines the quantity text appears only when amounts print at summary
                ' level and detail lines are hidden.
                If miQtyDescription = 1 And miShowAmountsAtSummary = 1 And miShowDetailLines = 0 Then
                    If mdHours > 0 Or mdLabor > 0 Then
                        ' This condition lets hours be 0 while labor is positive. With 4 hours and
                        ' 600 labor, the rate shown is 150 per hour.
                        sQty = FormatNumber(mdHours, 2) & localize("|35963| Hours at |")
                        sQty += m.FormatCurrency(m.SafeDiv(mdLabor, mdHours, 0.0), culture, 2) & localize("|35964| per hour. Labor: |")
                        ' Two trailing spaces separate the labor part from any expense text added
                        ' next.
                        sQty += m.FormatCurrency(mdLabor, culture, 2) & "  "
                    End If
                    ' Expense text is added independently. A line with no hours or labor but 50 in
                    ' expense shows only the expense part.
                    If mdExpense > 0 Then
                        sQty += localize("|35965|Expenses: |") & m.FormatCurrency(mdExpense, culture, 2)

                    End If
                    ' The box is made visible even when sQty stays empty. The stacking pass still
                    ' adds its Height below the subject.
                    QtyDescription.Visible = True
                    QtyDescription.Text = sQty
                    ' Shares the subject's indent and width, so the quantity text lines up under
                    ' the subject at every level.
                    QtyDescription.Left = txtLineSubject.Left
                    QtyDescription.Width = txtLineSubject.Width
                Else
                    QtyDescription.Visible = False
                End If

                If sLineDescription.Length > 0 Then
                    txtLineDesc.Text = sLineDescription
                Else
                    txtLineDesc.Text = ""
                End If
                ' Summary lines never use the bordered total below the detail.
                txtBilledTotalAmount2.Visible = False

                ' Hidden until SetupInvoiceDetail attaches a report. A summary line without time
                ' or expense display keeps it hidden.
                subrptDetail.Visible = False
                ' A new detail report is built for each record, so views and flags from one line
                ' are never reused for the next.
                Dim oDetail As New rptInvoiceDetailSR
                oDetail.moFlds = moFlds
                oDetail.culture = culture
                oDetail.mbRemoveCurrencyFormats = Me.mbRemoveCurrencyFormats
                oDetail.mlUserKey = Me.mlUserKey
                ' With detail lines shown, time and expense detail attaches to a summary line only
                ' when it has no sub-lines. SetupInvoiceDetail adds nothing unless time or
                ' expenses are shown.
                If miShowDetailLines = 0 Then
                    SetupInvoiceDetail(oDetail)
                End If
                ' Attaches detail only when the summary line has no sub-lines. A SummarySubCount
                ' of 3 leaves the summary line without its own detail.
                If miShowDetailLines = 1 Then
                    If miSummarySubCount = 0 Then
                        SetupInvoiceDetail(oDetail)
                    End If
                End If
            Else
                'Detail Lines
                If miQtyDescription = 1 Then
                    If mdHours > 0 Or mdLabor > 0 Then
                        sQty = FormatNumber(mdHours, 2) & localize("|35963| Hours at |")
                        sQty += m.FormatCurrency(m.SafeDiv(mdLabor, mdHours, 0.0), culture, 2) & localize("|35964| per hour. Labor: |")
                        sQty += m.FormatCurrency(mdLabor, culture, 2) & "  "
                    End If
                    If mdExpense > 0 Then
                        sQty += localize("|35965|Expenses: |") & m.FormatCurrency(mdExpense, culture, 2)
                    End If
                    QtyDescription.Visible = True
                    QtyDescription.Text = sQty
                    QtyDescription.Left = txtLineSubject.Left
                    QtyDescription.Width = txtLineSubject.Width
                Else
                    QtyDescription.Visible = False
                End If

                If sLineDescription.Length > 0 Then
                    txtLineDesc.Text = sLineDescription
                Else
                    txtLineDesc.Text = ""
                End If

                ' Both conditions must hold. A project key with mbShowProjectOnLines False hides
                ' the whole project block.
                If lProjectKey > 0 And mbShowProjectOnLines = True Then
                    If miShowProjectNumber = 1 Then
                        lblProject.Visible = True
                        txtProject.Visible = True
                        lblProject.Value = localize("|35966|Project|")
                        txtProject.Value = sProjectName
                        ' Label and value sit side by side. At level 0 the label starts at 0.05
                        ' and the value at 0.05 + 1.510417 = 1.560417.
                        lblProject.Left = txtLineDesc.Left
                        txtProject.Left = lblProject.Left + lblProject.Width
                    Else
                        lblProject.Visible = False
                        txtProject.Visible = False
                    End If

                    ' The AE row needs both a non-empty name and the flag. Either one missing
                    ' hides it.
                    If sAE.Length = 0 Or miShowAE = 0 Then
                        lblAE.Visible = False
                        txtAE.Visible = False
                    Else
                        lblAE.Visible = True
                        txtAE.Visible = True
                        lblAE.Value = localize("|35967|AE|")
                        txtAE.Value = sAE
                        lblAE.Left = txtLineDesc.Left
                        txtAE.Left = lblAE.Left + lblAE.Width
                    End If

                    ' The row is shown only when the line has a client project number and the flag
                    ' is on.
                    If msClientProjectNumber.Length = 0 Or miShowClientProjectNumber = 0 Then
                        lblClientProject.Visible = False
                        txtClientProject.Visible = False
                    Else
                        lblClientProject.Visible = True
                        txtClientProject.Visible = True
                        ' A configured label replaces the default built from ClientLabel and "
                        ' Project Number".
                        If Len(msClientProjectNumberLabel) > 0 Then
                            lblClientProject.Text = msClientProjectNumberLabel
                        Else
                            lblClientProject.Text = ClientLabel & localize("|35968| Project Number|")
                        End If
                        txtClientProject.Value = msClientProjectNumber
                        lblClientProject.Left = txtLineDesc.Left
                        txtClientProject.Left = lblClientProject.Left + lblClientProject.Width
                    End If

                    ' GetCF can still hide the subreport when the field set returns no rows. The
                    ' Left is set in either case.
                    If lCustomFieldKey > 0 And miShowProjectCustomFlds = 1 Then
                        Me.GetCF(lCustomFieldKey)
                        CFSubReport.Left = txtLineSubject.Left
                    Else
                        CFSubReport.Visible = False
                        CFSubReport.Height = 0
                    End If

                    ' Shown whenever the flag is 1, even when the trimmed description is empty.
                    If miShowProjectDescription = 1 Then
                        txtProjectDescription.Value = msProjectDescription
                        txtProjectDescription.Visible = True
                        ' Offset by the label width so the description lines up with the project
                        ' and AE values.
                        txtProjectDescription.Left = txtLineDesc.Left + lblAE.Width
                    Else
                        ' Clearing the value as well as hiding it keeps the previous line's
                        ' description out of this reused control.
                        txtProjectDescription.Value = System.DBNull.Value
                        txtProjectDescription.Visible = False
                    End If

                Else
                    ' A line with no project, or with project display turned off, hides every
                    ' project-related block.
                    lblProject.Visible = False
                    txtProject.Visible = False
                    lblAE.Visible = False
                    txtAE.Visible = False
                    lblClientProject.Visible = False
                    txtClientProject.Visible = False
                    txtProjectDescription.Visible = False
                    CFSubReport.Visible = False
                    CFSubReport.Height = 0
                End If

                ' Class names are set back to the detail styles because the summary branch changes
                ' them on these same controls.
                txtLineSubject.ClassName = "DetailLine"
                txtLineDesc.ClassName = "DetailDesc"
                txtBilledTotalAmount.ClassName = "DetailLine"
                txtBilledTotalAmount2.ClassName = "DetailLine"
                ' Shown here by default. The toggle further down decides between this total and
                ' the bordered one.
                txtBilledTotalAmount.Visible = True

                ' Same tax mark rule as the summary branch, but on detail lines it always applies
                ' because an amount always prints.
                If iTaxable = 1 Then
                    txtTaxable.Text = "*"
                Else
                    txtTaxable.Text = ""
                End If

                ' Reset before the optional detail report is attached, so a line without time or
                ' expense display leaves it hidden.
                subrptDetail.Visible = False

                ' Built for every detail record, even when nothing is attached, because the total
                ' toggle below reads its show flags.
                Dim oDetail As New rptInvoiceDetailSR
                oDetail.moFlds = moFlds
                oDetail.culture = culture
                oDetail.mbRemoveCurrencyFormats = Me.mbRemoveCurrencyFormats
                oDetail.mlUserKey = Me.mlUserKey
                ' Same loading as SetupInvoiceDetail, but always with the detail-line procedures.
                If miShowTime = 1 Or miShowExpenses = 1 Then
                    With oDetail

                        If miShowTime = 1 Then
                            ' Parameters from the previous query are cleared first, because the
                            ' DAL keeps one parameter list for all calls.
                            d.RemoveParameters(False)
                            d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                            d.AddParameter("@TimeSummaryType", miTimeSummaryLevel, 0, 0)
                            d.AddParameter("@GroupLaborDetailBy", miGroupLaborDetailBy, 0, 0)
                            ' The split percentage goes to the query, so the time rows come back
                            ' already scaled like the line's own amounts.
                            d.AddParameterDec("@Percentage", mdPercentageSplit)
                            .vTimeDetail = d.ExecuteDataView("sptInvoiceLineTimeGet")
                            ' The summary level is sent both to the query and to the detail
                            ' report, so the report can lay out the rows it receives.
                            .miTimeSummaryLevel = miTimeSummaryLevel
                            ' Each section's show flag is read from d.Populated right after its
                            ' own query, so each query and its check must stay together.
                            If d.Populated Then
                                .miShowTimeSR = 1
                            Else
                                .miShowTimeSR = 0
                            End If
                        Else
                            oDetail.miShowTimeSR = 0
                        End If
                        If miShowExpenses = 1 Then
                            d.RemoveParameters(False)
                            d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                            d.AddParameterDec("@Percentage", mdPercentageSplit)
                            ' @Mode 2 is sent when expenses are grouped by item, otherwise 1. The
                            ' same procedure serves both.
                            If miGroupExpByItem = 1 Then
                                d.AddParameter("@Mode", 2, 0, 0)
                            Else
                                d.AddParameter("@Mode", 1, 0, 0)
                            End If
                            ' Detail lines always use the non-summary expense procedure.
                            ' SetupInvoiceDetail switches to the summary one for LineType 1.
                            .vExpenseDetail = d.ExecuteDataView("sptInvoiceLineExpenseGetAll")
                            If d.Populated Then
                                .miShowExpenseSR = 1
                            Else
                                .miShowExpenseSR = 0
                            End If

                            ' The expense call's parameters, including @Mode, are cleared so they
                            ' do not reach the order procedures.
                            d.RemoveParameters(False)
                            d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                            ' The same order procedures serve both order sections. @Type 1 fills
                            ' vIODetail and @Type 2 fills vBCDetail.
                            d.AddParameter("@Type", SqlDbType.SmallInt, 16, 1, 0, 0)
                            d.AddParameterDec("@Percentage", mdPercentageSplit)
                            If miIOGroupByOrder = 1 Then
                                ' Group-by-order wins over hide-details. With neither flag set,
                                ' the full order list is loaded.
                                .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrdersByOrder")
                            Else
                                If miIOHideDetails = 1 Then
                                    .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrdersRollup")
                                Else
                                    .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrders")
                                End If
                            End If
                            If d.Populated Then
                                .miShowIO = 1
                            Else
                                .miShowIO = 0
                            End If

                            ' Same selection as the order section above, with @Type 2 and the BC
                            ' flags.
                            d.RemoveParameters(False)
                            d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                            d.AddParameter("@Type", SqlDbType.SmallInt, 16, 2, 0, 0)
                            d.AddParameterDec("@Percentage", mdPercentageSplit)
                            If miBCGroupByOrder = 1 Then
                                .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrdersByOrder")
                            Else
                                If miBCHideDetails = 1 Then
                                    .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrdersRollup")
                                Else
                                    .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrders")
                                End If
                            End If
                            If d.Populated Then
                                .miShowBC = 1
                            Else
                                .miShowBC = 0
                            End If
                        Else
                            ' Set to 0 so the total toggle below sees no expense or order
                            ' sections.
                            .miShowExpenseSR = 0
                            .miShowIO = 0
                            .miShowBC = 0
                        End If

                        ' Settings are copied to the detail report after the queries, so they are
                        ' present whether or not any query ran.
                        .mlInvoiceLineKey = mlInvoiceLineKey
                        .miShowComments = miShowComments
                        .miShowTime = miShowTime
                        .miShowExpenses = miShowExpenses
                        .miShowComments = miShowComments
                        .mdPercentageSplit = mdPercentageSplit
                        .miDetailsHeaderBorder = miDetailsHeaderBorder
                        .miShowLaborHrs = miShowLaborHrs
                        .miShowLaborRate = miShowLaborRate
                        .miShowTitle = miShowTitle
                        .miGroupLaborDetailBy = miGroupLaborDetailBy
                        .miShowExpDate = miShowExpDate
                        .miShowExpDescription = miShowExpDescription
                        .miShowExpComments = miShowExpComments
                        .miShowExpItemDesc = miShowExpItemDesc
                        .miShowExpQty = miShowExpQty
                        .miShowExpRate = miShowExpRate
                        .miShowExpNet = miShowExpNet
                        .miShowExpMarkup = miShowExpMarkup
                        .miShowExpGross = miShowExpGross
                        .miSortExpBy = miSortExpBy
                        .miGroupExpByItem = miGroupExpByItem
                        ' The detail report gets the same session and DAL objects, not new ones.
                        .s = s
                        .d = d
                    End With
                    ' The report is attached even when every query came back empty. The total
                    ' toggle below still uses the show flags.
                    subrptDetail.Visible = True
                    subrptDetail.Report = oDetail
                End If

                'Need to toggle appropriate Hours (BilledAmount) totals
                If oDetail.miShowExpenseSR + oDetail.miShowTimeSR + oDetail.miShowIO + oDetail.miShowBC > 0 Then
                    ' The total moves below the detail sections when any of them has rows.
                    ' txtBilledTotalAmount2 is the copy with the solid top border.
                    txtBilledTotalAmount.Visible = False
                    txtBilledTotalAmount2.Visible = True
                Else
                    txtBilledTotalAmount.Visible = True
                    txtBilledTotalAmount2.Visible = False
                End If

                ' Quantity and unit amount appear only on detail lines. The summary branch never
                ' sets them visible.
                If miShowLineQuantityRate = 1 Then
                    txtQuantity.Visible = True
                    txtUnitAmount.Visible = True
                    ' With quantity and rate shown, subject and description end where the quantity
                    ' column starts, at 4.6875. At level 0 that gives a width of 4.6375.
                    txtLineDesc.Width = txtQuantity.Left - txtLineDesc.Left
                    txtLineSubject.Width = txtQuantity.Left - txtLineSubject.Left
                End If

            End If


            ' Visible blocks are stacked top-down in a fixed order: subject, quantity text,
            ' description, project, AE, client project number, custom fields, project description,
            ' detail subreport. Hidden blocks take no space, so each Top depends on every visible
            ' block above it.
            mdTop = txtLineSubject.Top + txtLineSubject.Height
            ' Example: the subject ends at 0.04 + 0.25 = 0.29. With the quantity text visible it
            ' takes 0.29, and the running total becomes 0.3525.
            If QtyDescription.Visible Then
                QtyDescription.Top = mdTop
                mdTop += QtyDescription.Height
            End If
            ' The description row is placed for every record, even with empty text. Continuing the
            ' example, it sits at 0.3525, and the project row would start at 0.415.
            txtLineDesc.Top = mdTop
            mdTop += txtLineDesc.Height

            If txtProject.Visible = True Then
                lblProject.Top = mdTop
                txtProject.Top = mdTop
                mdTop += txtProject.Height
            End If

            If txtAE.Visible Then
                lblAE.Top = mdTop
                txtAE.Top = mdTop
                mdTop += txtAE.Height
            End If

            If txtClientProject.Visible Then
                lblClientProject.Top = mdTop
                txtClientProject.Top = mdTop
                mdTop += txtClientProject.Height
            End If

            ' A custom field subreport hidden by GetCF for lack of rows takes no space here.
            If CFSubReport.Visible = True Then
                CFSubReport.Top = mdTop
                mdTop += CFSubReport.Height
            End If

            If txtProjectDescription.Visible Then
                txtProjectDescription.Top = mdTop
                mdTop += txtProjectDescription.Height
            End If

            ' The detail subreport is placed last, so the bordered total below it follows every
            ' other visible block.
            If subrptDetail.Visible = True Then
                subrptDetail.Top = mdTop
                mdTop += subrptDetail.Height
            End If

            ' The tax mark follows whichever total is printed.
            If txtBilledTotalAmount2.Visible Then
                ' A 0.02 inch gap keeps the bordered total off the bottom of the detail subreport.
                txtBilledTotalAmount2.Top = mdTop + 0.02
                txtTaxable.Top = txtBilledTotalAmount2.Top
            Else
                ' With no lower total, the tax mark stays on the subject row beside the first-row
                ' amount.
                txtTaxable.Top = txtBilledTotalAmount.Top
            End If

            If txtQuantity.Visible Then
                ' Quantity and unit amount stay on the first row, even when the total prints lower
                ' in txtBilledTotalAmount2.
                txtQuantity.Top = txtBilledTotalAmount.Top
            End If

            If txtUnitAmount.Visible Then
                ' Kept on the first row so it lines up with txtQuantity.
                txtUnitAmount.Top = txtBilledTotalAmount.Top
            End If

        End Sub

        ''' <summary>
        ''' Fills oDetail with time, expense and order views and their show flags, copies the
        ''' display settings into it, and attaches it to subrptDetail. Summary lines (iLineType 1)
        ''' use the summary expense and order procedures, and the order options are resolved
        ''' differently than on detail lines.
        ''' </summary>
        Private Sub SetupInvoiceDetail(ByRef oDetail As rptInvoiceDetailSR)
            ' With neither time nor expenses shown, nothing runs and subrptDetail stays hidden, as
            ' Detail_Format left it.
            If miShowTime = 1 Or miShowExpenses = 1 Then
                With oDetail

                    ' Each show flag is read right after its own query, because the next query
                    ' replaces what d.Populated reports.
                    If miShowTime = 1 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                        d.AddParameter("@TimeSummaryType", miTimeSummaryLevel, 0, 0)
                        d.AddParameter("@GroupLaborDetailBy", miGroupLaborDetailBy, 0, 0)
                        d.AddParameterDec("@Percentage", mdPercentageSplit)
                        .vTimeDetail = d.ExecuteDataView("sptInvoiceLineTimeGet")
                        .miTimeSummaryLevel = miTimeSummaryLevel
                        If d.Populated Then
                            .miShowTimeSR = 1
                        Else
                            .miShowTimeSR = 0
                        End If
                    Else
                        oDetail.miShowTimeSR = 0
                    End If
                    If miShowExpenses = 1 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                        d.AddParameterDec("@Percentage", mdPercentageSplit)
                        If miGroupExpByItem = 1 Then
                            d.AddParameter("@Mode", 2, 0, 0)
                        Else
                            d.AddParameter("@Mode", 1, 0, 0)
                        End If
                        ' Summary lines read expenses through the summary procedure. The
                        ' parameters are the same as on detail lines.
                        If iLineType = 1 Then
                            .vExpenseDetail = d.ExecuteDataView("sptInvoiceLineExpenseGetAllSummary")
                        Else
                            .vExpenseDetail = d.ExecuteDataView("sptInvoiceLineExpenseGetAll")
                        End If
                        If d.Populated Then
                            .miShowExpenseSR = 1
                        Else
                            .miShowExpenseSR = 0
                        End If

                        d.RemoveParameters(False)
                        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                        d.AddParameter("@Type", SqlDbType.SmallInt, 16, 1, 0, 0)
                        d.AddParameterDec("@Percentage", mdPercentageSplit)
                        If iLineType = 1 Then
                            ' On summary lines, hide-details wins over group-by-order. With both
                            ' flags at 1, the rollup summary procedure runs. On detail lines,
                            ' group-by-order wins.
                            If miIOHideDetails = 1 Then
                                .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrdersRollupSummary")
                            Else
                                ' When not rolled up, summary lines send the grouping choice as
                                ' @GroupByOrder to a single procedure instead of picking another
                                ' procedure.
                                d.AddParameterDec("@GroupByOrder", miIOGroupByOrder)
                                .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrdersSummary")
                            End If
                        Else
                            If miIOGroupByOrder = 1 Then
                                .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrdersByOrder")
                            Else
                                If miIOHideDetails = 1 Then
                                    .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrdersRollup")
                                Else
                                    .vIODetail = d.ExecuteDataView("sptInvoiceLineGetOrders")
                                End If
                            End If
                        End If

                        If d.Populated Then
                            .miShowIO = 1
                        Else
                            .miShowIO = 0
                        End If

                        ' Same steps as the @Type 1 block above, for the BC view with its own hide
                        ' and group flags.
                        d.RemoveParameters(False)
                        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
                        d.AddParameter("@Type", SqlDbType.SmallInt, 16, 2, 0, 0)
                        d.AddParameterDec("@Percentage", mdPercentageSplit)
                        If iLineType = 1 Then
                            If miBCHideDetails = 1 Then
                                .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrdersRollupSummary")
                            Else
                                d.AddParameterDec("@GroupByOrder", miBCGroupByOrder)
                                .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrdersSummary")
                            End If
                        Else
                            If miBCGroupByOrder = 1 Then
                                .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrdersByOrder")
                            Else
                                If miBCHideDetails = 1 Then
                                    .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrdersRollup")
                                Else
                                    .vBCDetail = d.ExecuteDataView("sptInvoiceLineGetOrders")
                                End If
                            End If
                        End If
                        If d.Populated Then
                            .miShowBC = 1
                        Else
                            .miShowBC = 0
                        End If
                    Else
                        ' Time is on and expenses are off here, so only the time flag can be 1
                        ' afterwards.
                        .miShowExpenseSR = 0
                        .miShowIO = 0
                        .miShowBC = 0
                    End If

                    ' Settings are copied after the queries, as in the detail-line path, so the
                    ' detail report gets them even when every view is empty.
                    .mlInvoiceLineKey = mlInvoiceLineKey
                    .miShowComments = miShowComments
                    .miShowTime = miShowTime
                    .miShowExpenses = miShowExpenses
                    .miShowComments = miShowComments
                    .mdPercentageSplit = mdPercentageSplit
                    .miDetailsHeaderBorder = miDetailsHeaderBorder
                    .miShowLaborHrs = miShowLaborHrs
                    .miShowLaborRate = miShowLaborRate
                    .miShowTitle = miShowTitle
                    .miGroupLaborDetailBy = miGroupLaborDetailBy
                    .miShowExpDate = miShowExpDate
                    .miShowExpDescription = miShowExpDescription
                    .miShowExpComments = miShowExpComments
                    .miShowExpItemDesc = miShowExpItemDesc
                    .miShowExpQty = miShowExpQty
                    .miShowExpRate = miShowExpRate
                    .miShowExpNet = miShowExpNet
                    .miShowExpMarkup = miShowExpMarkup
                    .miShowExpGross = miShowExpGross
                    .miSortExpBy = miSortExpBy
                    .miGroupExpByItem = miGroupExpByItem
                    .s = s
                    .d = d
                End With
                subrptDetail.Visible = True
                ' The stacking pass at the end of Detail_Format sets this Top again from its own
                ' running total.
                subrptDetail.Top = mdTop
                subrptDetail.Report = oDetail
                mdTop += subrptDetail.Height
            End If
        End Sub
        ''' <summary>
        ''' Loads the field data for one custom field set in print mode 1 and shows it in a new
        ''' rptInvoiceCF. With no rows, the subreport is hidden.
        ''' </summary>
        Private Sub GetCF(lCustomFieldKey As Int64)
            Dim dvFld As DataView

            ' The DAL's parameter list is cleared first, because it still holds the caller's
            ' parameters from earlier queries.
            d.RemoveParameters(False)
            d.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
            ' Print mode 1 is fixed here, so every line shows the same print mode of its field
            ' set.
            d.AddParameter("@PrintMode", 1, 0, 0)
            dvFld = d.ExecuteDataView("spCF_GetFieldData")
            ' With rows, a new rptInvoiceCF is bound directly to the returned view. With none, the
            ' block stays hidden and the stacking pass gives it no space.
            If d.Populated Then
                Dim rpt As New rptInvoiceCF
                rpt.DataSource = dvFld
                CFSubReport.Report = rpt
                CFSubReport.Visible = True
            Else
                CFSubReport.Visible = False
            End If
        End Sub

#End Region

    End Class
End Namespace
