' Builds a landscape opportunity list: a page header of column captions, up to three nested group
' bands, a detail row per opportunity, and subtotal and grand total bands for the three amount
' columns. The constructor lays out every control and then loads the translated captions.
' ReportStart sets the title, and Detail_Format runs for each row. When bShowActivity is on,
' Detail_Format fetches the company's activities and attaches a fresh activity subreport under
' that row. Grouping fields, group header text and footer captions are public and are left for the
' caller to fill.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GALTEVIO.Framework
Imports System.Data

Namespace Reports.StandardReports
''' <summary>
''' Captions, bindings and totals are all fixed in InitializeComponent, so a new column needs its
''' header box, its detail box and any subtotal boxes placed at the same Left and Width to line up.
''' </summary>
Public Class rptLeadList
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Read in Detail_Format for every row, so it must be set before the report runs.
    ''' </summary>
    Public bShowActivity As Boolean = False

    ''' <summary>
    ''' The report header has zero height and no controls, so it takes no space. The page header
    ''' holds the nine column captions and prints on every page.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    ''' <summary>
    ''' The group headers are given no DataField here, so the caller must set the grouping before
    ''' the report runs.
    ''' </summary>
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    ''' <summary>
    ''' The middle band has a grey background and repeats on each page. The outer band is black with
    ''' white text, is kept together, and also repeats on each page.
    ''' </summary>
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    ''' <summary>
    ''' The innermost band is light grey and has no RepeatStyle, so it prints only where its group
    ''' begins.
    ''' </summary>
    Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    ''' <summary>
    ''' The detail is three lines high: the main fields at 0.03125, Comments at 0.1875 and the
    ''' history subreport at 0.40625. CanShrink lets the 0.5625-inch section close up when those
    ''' lower controls print nothing.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' Footers run in the reverse order of the headers, so GroupFooter3 prints right after the
    ''' detail rows of its group, ahead of the outer footers.
    ''' </summary>
    Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' The page footer has zero height. The report footer holds the three grand totals and the
    ''' "Grand Total:" caption.
    ''' </summary>
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    ''' <summary>
    ''' These page header captions are replaced at run time by the loadLanguage entries keyed by
    ''' their control names.
    ''' </summary>
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The header text boxes have no DataField, so their text comes from outside this class.
    ''' </summary>
    Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to Subject, sitting under the Subject caption at the left edge.
    ''' </summary>
    Private txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Despite their names, these boxes and their GF1/GF2/GrandTotal counterparts are bound to
    ''' WeightedSaleAmount, SaleAmount and SubAmount, in that order.
    ''' </summary>
    Private txtNonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to Probability, placed between the SaleAmount and WeightedSaleAmount columns.
    ''' </summary>
    Private Field11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Field18 through Field21 are bound to CompanyName, StartDate, EstCloseDate and CurrentStatus.
    ''' The dates take their OutputFormat from the resource file.
    ''' </summary>
    Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to Comments on its own line, 8.65625 inches wide. CanShrink lets it take no height
    ''' when a row has no comment.
    ''' </summary>
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Report is Nothing until Detail_Format attaches a subreport for the current row.
    ''' </summary>
    Private srHistory As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private lblHistory As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Field12 to Field14 subtotal WeightedSaleAmount, SaleAmount and SubAmount, and reset at each
    ''' GroupHeader3 break.
    ''' </summary>
    Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The footer captions are public and empty here, so the caller fills them.
    ''' </summary>
    Public txtGroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' GroupFooter2 subtotals, reset at each GroupHeader2 break.
    ''' </summary>
    Private txtGF2NonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGF2BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGF2TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtGroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' GroupFooter1 subtotals, reset at each GroupHeader1 break.
    ''' </summary>
    Private txtGF1NonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGF1BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGF1TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtGroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' GrandTotal sums each field over every detail row of the report.
    ''' </summary>
    Private txtGrandTotalNonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotalBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGrandTotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Field25 prints a fixed caption with no DataField. Left 1.3125 plus Width 3.90625 ends at
    ''' 5.21875, just before the SubAmount column at 5.25, like the three group footer captions.
    ''' </summary>
    Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' loadLanguage runs after InitializeComponent, so every control named in its keys already
    ''' exists.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The keys match the control names declared above. S_35970 matches the title key passed to
        ' localize in ReportStart.
        loadLanguage("{'txtHeader2':{'FR':'X','stringKey':34306,'text':'x','ES':'X','DE':'X'},'Field3':{'FR':'Probabilité','stringKey':34297,'text':'Probability','ES':'Probabilidad','DE':'Wahrscheinlichkeit'},'Field2':{'FR':'Vente totale','stringKey':34298,'text':'Total Sale','ES':'Venta total','DE':'Gesamtverkauf'},'Field21':{},'txtGroupFooter1':{},'txtGroupFooter3':{},'txtGroupFooter2':{},'txtBillableHours':{},'txtNonBillableHours':{},'txtGF2TotalHours':{},'Field8':{'FR':'Société','stringKey':34300,'text':'Company','ES':'Empresa','DE':'Unternehmen'},'Field7':{'FR':'Objet','stringKey':34301,'text':'Subject','ES':'Asunto','DE':'Betreff'},'S_35970':{'text':'Opportunity List','DE':'Opportunity-Liste','stringKey':35970,'ES':'Lista de oportunidades','FR':'Liste d’opportunités'},'txtDetail':{},'txtGF2NonBillableHours':{},'txtHeader1':{},'txtGF1NonBillableHours':{},'Field6':{'FR':'Sous-montant','stringKey':34299,'text':'Sub Amount','ES':'Sub cantidad','DE':'Unterbetrag'},'txtGrandTotalHours':{},'txtGrandTotalBillableHours':{},'Field19':{},'Field18':{},'Field25':{'FR':'Grand Total:','stringKey':34302,'text':'Grand Total:','ES':'Total general:','DE':'Gesamtsumme:'},'Field15':{'FR':'Date de début','stringKey':34304,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'Field14':{},'Field17':{'FR':'Note d’état','stringKey':34303,'text':'Status Note','ES':'Nota de estado','DE':'Statushinweis'},'Field20':{},'Field11':{},'Field10':{'FR':'Vente pondérée','stringKey':34305,'text':'Weighted Sale','ES':'Venta ponderada','DE':'Gewichteter Verkauf'},'Field13':{},'Field12':{},'txtGF1TotalHours':{},'txtActualHours':{},'txtHeader3':{'FR':'X','stringKey':34306,'text':'x','ES':'X','DE':'X'},'txtGF2BillableHours':{},'Field16':{'FR':'Date de clôture Est','stringKey':34307,'text':'Est Close Date','ES':'Est Fecha de cierre','DE':'Est Close Date'},'txtGrandTotalNonBillableHours':{},'txtGF1BillableHours':{},'Field22':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptLeadList))
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srHistory = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.lblHistory = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtGrandTotalNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF1NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF2NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.txtNonBillableHours, Me.txtBillableHours, Me.txtActualHours, Me.Field11, Me.Field18, Me.Field19, Me.Field20, Me.Field21, Me.Field22, Me.srHistory, Me.lblHistory})
        Me.Detail.Height = 0.5625!
        Me.Detail.Name = "Detail"
        '
        'txtDetail
        '
        Me.txtDetail.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDetail.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.Border.RightColor = System.Drawing.Color.Black
        Me.txtDetail.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.Border.TopColor = System.Drawing.Color.Black
        Me.txtDetail.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.DataField = "Subject"
        Me.txtDetail.Height = 0.125!
        Me.txtDetail.Left = 0!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtDetail.Tag = "detail"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.03125!
        Me.txtDetail.Width = 1.71875!
        '
        'txtNonBillableHours
        '
        Me.txtNonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtNonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonBillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtNonBillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNonBillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtNonBillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNonBillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtNonBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNonBillableHours.DataField = "WeightedSaleAmount"
        Me.txtNonBillableHours.Height = 0.125!
        Me.txtNonBillableHours.Left = 7.40625!
        Me.txtNonBillableHours.Name = "txtNonBillableHours"
        Me.txtNonBillableHours.OutputFormat = resources.GetString("txtNonBillableHours.OutputFormat")
        Me.txtNonBillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtNonBillableHours.Tag = "detail"
        Me.txtNonBillableHours.Text = Nothing
        Me.txtNonBillableHours.Top = 0.03125!
        Me.txtNonBillableHours.Width = 0.875!
        '
        'txtBillableHours
        '
        Me.txtBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtBillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBillableHours.DataField = "SaleAmount"
        Me.txtBillableHours.Height = 0.125!
        Me.txtBillableHours.Left = 6.03125!
        Me.txtBillableHours.Name = "txtBillableHours"
        Me.txtBillableHours.OutputFormat = resources.GetString("txtBillableHours.OutputFormat")
        Me.txtBillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtBillableHours.Tag = "detail"
        Me.txtBillableHours.Text = Nothing
        Me.txtBillableHours.Top = 0.03125!
        Me.txtBillableHours.Width = 0.75!
        '
        'txtActualHours
        '
        Me.txtActualHours.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtActualHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActualHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActualHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtActualHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActualHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtActualHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActualHours.DataField = "SubAmount"
        Me.txtActualHours.Height = 0.125!
        Me.txtActualHours.Left = 5.25!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0.03125!
        Me.txtActualHours.Width = 0.78125!
        '
        'Field11
        '
        Me.Field11.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.Field11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field11.Border.LeftColor = System.Drawing.Color.Black
        Me.Field11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field11.Border.RightColor = System.Drawing.Color.Black
        Me.Field11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field11.Border.TopColor = System.Drawing.Color.Black
        Me.Field11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field11.DataField = "Probability"
        Me.Field11.Height = 0.125!
        Me.Field11.Left = 6.78125!
        Me.Field11.Name = "Field11"
        Me.Field11.OutputFormat = resources.GetString("Field11.OutputFormat")
        Me.Field11.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field11.Tag = "detail"
        Me.Field11.Text = Nothing
        Me.Field11.Top = 0.03125!
        Me.Field11.Width = 0.625!
        '
        'Field18
        '
        Me.Field18.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.Field18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Border.LeftColor = System.Drawing.Color.Black
        Me.Field18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.RightColor = System.Drawing.Color.Black
        Me.Field18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.TopColor = System.Drawing.Color.Black
        Me.Field18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.DataField = "CompanyName"
        Me.Field18.Height = 0.125!
        Me.Field18.Left = 1.71875!
        Me.Field18.Name = "Field18"
        Me.Field18.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Field18.Tag = "detail"
        Me.Field18.Text = Nothing
        Me.Field18.Top = 0.03125!
        Me.Field18.Width = 1.9375!
        '
        'Field19
        '
        Me.Field19.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.Field19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Border.LeftColor = System.Drawing.Color.Black
        Me.Field19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.RightColor = System.Drawing.Color.Black
        Me.Field19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.TopColor = System.Drawing.Color.Black
        Me.Field19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.DataField = "StartDate"
        Me.Field19.Height = 0.125!
        Me.Field19.Left = 3.65625!
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.Field19.Tag = "detail"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.03125!
        Me.Field19.Width = 0.75!
        '
        'Field20
        '
        Me.Field20.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.Field20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Border.LeftColor = System.Drawing.Color.Black
        Me.Field20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.RightColor = System.Drawing.Color.Black
        Me.Field20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.TopColor = System.Drawing.Color.Black
        Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.DataField = "EstCloseDate"
        Me.Field20.Height = 0.125!
        Me.Field20.Left = 4.40625!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.03125!
        Me.Field20.Width = 0.84375!
        '
        'Field21
        '
        Me.Field21.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.Field21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field21.Border.LeftColor = System.Drawing.Color.Black
        Me.Field21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field21.Border.RightColor = System.Drawing.Color.Black
        Me.Field21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field21.Border.TopColor = System.Drawing.Color.Black
        Me.Field21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field21.DataField = "CurrentStatus"
        Me.Field21.Height = 0.125!
        Me.Field21.Left = 8.28125!
        Me.Field21.Name = "Field21"
        Me.Field21.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Field21.Tag = "detail"
        Me.Field21.Text = Nothing
        Me.Field21.Top = 0.03125!
        Me.Field21.Width = 1.6875!
        '
        'Field22
        '
        Me.Field22.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.Field22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field22.Border.LeftColor = System.Drawing.Color.Black
        Me.Field22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field22.Border.RightColor = System.Drawing.Color.Black
        Me.Field22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field22.Border.TopColor = System.Drawing.Color.Black
        Me.Field22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field22.CanShrink = True
        Me.Field22.DataField = "Comments"
        Me.Field22.Height = 0.125!
        Me.Field22.Left = 0!
        Me.Field22.Name = "Field22"
        Me.Field22.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Field22.Tag = "detail"
        Me.Field22.Text = Nothing
        Me.Field22.Top = 0.1875!
        Me.Field22.Width = 8.65625!
        '
        'srHistory
        '
        Me.srHistory.Border.BottomColor = System.Drawing.Color.Black
        Me.srHistory.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.Border.LeftColor = System.Drawing.Color.Black
        Me.srHistory.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.Border.RightColor = System.Drawing.Color.Black
        Me.srHistory.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.Border.TopColor = System.Drawing.Color.Black
        Me.srHistory.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.CloseBorder = False
        Me.srHistory.Height = 0.125!
        Me.srHistory.Left = 2.125!
        Me.srHistory.Name = "srHistory"
        Me.srHistory.Report = Nothing
        Me.srHistory.Tag = "detail"
        Me.srHistory.Top = 0.40625!
        Me.srHistory.Width = 7.75!
        '
        'lblHistory
        '
        Me.lblHistory.Border.BottomColor = System.Drawing.Color.Black
        Me.lblHistory.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Border.LeftColor = System.Drawing.Color.Black
        Me.lblHistory.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Border.RightColor = System.Drawing.Color.Black
        Me.lblHistory.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Border.TopColor = System.Drawing.Color.Black
        Me.lblHistory.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Height = 0.125!
        Me.lblHistory.HyperLink = Nothing
        Me.lblHistory.Left = 1.5625!
        Me.lblHistory.Name = "lblHistory"
        Me.lblHistory.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.lblHistory.Tag = "detail"
        Me.lblHistory.Text = "History:"
        Me.lblHistory.Top = 0.4375!
        Me.lblHistory.Width = 0.53125!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGrandTotalNonBillableHours, Me.txtGrandTotalBillableHours, Me.txtGrandTotalHours, Me.Field25})
        Me.ReportFooter.Height = 0.1666667!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtGrandTotalNonBillableHours
        '
        Me.txtGrandTotalNonBillableHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGrandTotalNonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtGrandTotalNonBillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGrandTotalNonBillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandTotalNonBillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGrandTotalNonBillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandTotalNonBillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGrandTotalNonBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalNonBillableHours.DataField = "WeightedSaleAmount"
        Me.txtGrandTotalNonBillableHours.Height = 0.125!
        Me.txtGrandTotalNonBillableHours.Left = 7.375!
        Me.txtGrandTotalNonBillableHours.Name = "txtGrandTotalNonBillableHours"
        Me.txtGrandTotalNonBillableHours.OutputFormat = resources.GetString("txtGrandTotalNonBillableHours.OutputFormat")
        Me.txtGrandTotalNonBillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGrandTotalNonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalNonBillableHours.Text = Nothing
        Me.txtGrandTotalNonBillableHours.Top = 0!
        Me.txtGrandTotalNonBillableHours.Width = 0.875!
        '
        'txtGrandTotalBillableHours
        '
        Me.txtGrandTotalBillableHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGrandTotalBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtGrandTotalBillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGrandTotalBillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandTotalBillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGrandTotalBillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandTotalBillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGrandTotalBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalBillableHours.DataField = "SaleAmount"
        Me.txtGrandTotalBillableHours.Height = 0.125!
        Me.txtGrandTotalBillableHours.Left = 6.0!
        Me.txtGrandTotalBillableHours.Name = "txtGrandTotalBillableHours"
        Me.txtGrandTotalBillableHours.OutputFormat = resources.GetString("txtGrandTotalBillableHours.OutputFormat")
        Me.txtGrandTotalBillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGrandTotalBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalBillableHours.Text = Nothing
        Me.txtGrandTotalBillableHours.Top = 0!
        Me.txtGrandTotalBillableHours.Width = 0.75!
        '
        'txtGrandTotalHours
        '
        Me.txtGrandTotalHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGrandTotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtGrandTotalHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGrandTotalHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandTotalHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGrandTotalHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGrandTotalHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGrandTotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalHours.DataField = "SubAmount"
        Me.txtGrandTotalHours.Height = 0.125!
        Me.txtGrandTotalHours.Left = 5.25!
        Me.txtGrandTotalHours.Name = "txtGrandTotalHours"
        Me.txtGrandTotalHours.OutputFormat = resources.GetString("txtGrandTotalHours.OutputFormat")
        Me.txtGrandTotalHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGrandTotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGrandTotalHours.Text = Nothing
        Me.txtGrandTotalHours.Top = 0!
        Me.txtGrandTotalHours.Width = 0.78125!
        '
        'Field25
        '
        Me.Field25.Border.BottomColor = System.Drawing.Color.Black
        Me.Field25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.Border.LeftColor = System.Drawing.Color.Black
        Me.Field25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.Border.RightColor = System.Drawing.Color.Black
        Me.Field25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.Border.TopColor = System.Drawing.Color.Black
        Me.Field25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.DataField = ""
        Me.Field25.Height = 0.125!
        Me.Field25.Left = 1.3125!
        Me.Field25.Name = "Field25"
        Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
        Me.Field25.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field25.SummaryGroup = "GroupHeader3"
        Me.Field25.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.None
        Me.Field25.Text = "Grand Total:"
        Me.Field25.Top = 0!
        Me.Field25.Width = 3.90625!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field3, Me.Field6, Me.Field7, Me.Field8, Me.Field10, Me.Field15, Me.Field16, Me.Field17})
        Me.PageHeader.Height = 0.1875!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Height = 0.15625!
        Me.Field2.Left = 6.0!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Total Sale"
        Me.Field2.Top = 0!
        Me.Field2.Width = 0.75!
        '
        'Field3
        '
        Me.Field3.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field3.Height = 0.15625!
        Me.Field3.Left = 6.75!
        Me.Field3.Name = "Field3"
        Me.Field3.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field3.Tag = "heading"
        Me.Field3.Text = "Probability"
        Me.Field3.Top = 0!
        Me.Field3.Width = 0.625!
        '
        'Field6
        '
        Me.Field6.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field6.Height = 0.15625!
        Me.Field6.Left = 5.25!
        Me.Field6.Name = "Field6"
        Me.Field6.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field6.Tag = "heading"
        Me.Field6.Text = "Sub Amount"
        Me.Field6.Top = 0!
        Me.Field6.Width = 0.78125!
        '
        'Field7
        '
        Me.Field7.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Height = 0.15625!
        Me.Field7.Left = 0!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field7.Tag = "heading"
        Me.Field7.Text = "Subject"
        Me.Field7.Top = 0!
        Me.Field7.Width = 1.71875!
        '
        'Field8
        '
        Me.Field8.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Height = 0.15625!
        Me.Field8.Left = 1.75!
        Me.Field8.Name = "Field8"
        Me.Field8.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field8.Tag = "heading"
        Me.Field8.Text = "Company"
        Me.Field8.Top = 0!
        Me.Field8.Width = 1.9375!
        '
        'Field10
        '
        Me.Field10.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Height = 0.15625!
        Me.Field10.Left = 7.375!
        Me.Field10.Name = "Field10"
        Me.Field10.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field10.Tag = "heading"
        Me.Field10.Text = "Weighted Sale"
        Me.Field10.Top = 0!
        Me.Field10.Width = 0.875!
        '
        'Field15
        '
        Me.Field15.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Height = 0.15625!
        Me.Field15.Left = 3.625!
        Me.Field15.Name = "Field15"
        Me.Field15.OutputFormat = resources.GetString("Field15.OutputFormat")
        Me.Field15.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field15.Tag = "heading"
        Me.Field15.Text = "Start Date"
        Me.Field15.Top = 0!
        Me.Field15.Width = 0.75!
        '
        'Field16
        '
        Me.Field16.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Height = 0.15625!
        Me.Field16.Left = 4.375!
        Me.Field16.Name = "Field16"
        Me.Field16.OutputFormat = resources.GetString("Field16.OutputFormat")
        Me.Field16.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field16.Tag = "heading"
        Me.Field16.Text = "Est Close Date"
        Me.Field16.Top = 0!
        Me.Field16.Width = 0.84375!
        '
        'Field17
        '
        Me.Field17.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 8.25!
        Me.Field17.Name = "Field17"
        Me.Field17.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.Field17.Tag = "heading"
        Me.Field17.Text = "Status Note"
        Me.Field17.Top = 0!
        Me.Field17.Width = 1.6875!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.1451389!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader1
        '
        Me.txtHeader1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "color: rgb(255,255,255); ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0!
        Me.txtHeader1.Width = 7.4375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF1NonBillableHours, Me.txtGF1BillableHours, Me.txtGF1TotalHours, Me.txtGroupFooter1})
        Me.GroupFooter1.Height = 0.2388889!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtGF1NonBillableHours
        '
        Me.txtGF1NonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtGF1NonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1NonBillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF1NonBillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1NonBillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF1NonBillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1NonBillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGF1NonBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1NonBillableHours.DataField = "WeightedSaleAmount"
        Me.txtGF1NonBillableHours.Height = 0.125!
        Me.txtGF1NonBillableHours.Left = 7.40625!
        Me.txtGF1NonBillableHours.Name = "txtGF1NonBillableHours"
        Me.txtGF1NonBillableHours.OutputFormat = resources.GetString("txtGF1NonBillableHours.OutputFormat")
        Me.txtGF1NonBillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF1NonBillableHours.SummaryGroup = "GroupHeader1"
        Me.txtGF1NonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1NonBillableHours.Text = Nothing
        Me.txtGF1NonBillableHours.Top = 0.03125!
        Me.txtGF1NonBillableHours.Width = 0.875!
        '
        'txtGF1BillableHours
        '
        Me.txtGF1BillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtGF1BillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1BillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF1BillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1BillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF1BillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1BillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGF1BillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1BillableHours.DataField = "SaleAmount"
        Me.txtGF1BillableHours.Height = 0.125!
        Me.txtGF1BillableHours.Left = 6.03125!
        Me.txtGF1BillableHours.Name = "txtGF1BillableHours"
        Me.txtGF1BillableHours.OutputFormat = resources.GetString("txtGF1BillableHours.OutputFormat")
        Me.txtGF1BillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF1BillableHours.SummaryGroup = "GroupHeader1"
        Me.txtGF1BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1BillableHours.Text = Nothing
        Me.txtGF1BillableHours.Top = 0.03125!
        Me.txtGF1BillableHours.Width = 0.75!
        '
        'txtGF1TotalHours
        '
        Me.txtGF1TotalHours.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtGF1TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1TotalHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF1TotalHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1TotalHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF1TotalHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1TotalHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGF1TotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF1TotalHours.DataField = "SubAmount"
        Me.txtGF1TotalHours.Height = 0.125!
        Me.txtGF1TotalHours.Left = 5.25!
        Me.txtGF1TotalHours.Name = "txtGF1TotalHours"
        Me.txtGF1TotalHours.OutputFormat = resources.GetString("txtGF1TotalHours.OutputFormat")
        Me.txtGF1TotalHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF1TotalHours.SummaryGroup = "GroupHeader1"
        Me.txtGF1TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1TotalHours.Text = Nothing
        Me.txtGF1TotalHours.Top = 0.03125!
        Me.txtGF1TotalHours.Width = 0.78125!
        '
        'txtGroupFooter1
        '
        Me.txtGroupFooter1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGroupFooter1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGroupFooter1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter1.Border.RightColor = System.Drawing.Color.Black
        Me.txtGroupFooter1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter1.Border.TopColor = System.Drawing.Color.Black
        Me.txtGroupFooter1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter1.Height = 0.125!
        Me.txtGroupFooter1.Left = 1.3125!
        Me.txtGroupFooter1.Name = "txtGroupFooter1"
        Me.txtGroupFooter1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGroupFooter1.Text = Nothing
        Me.txtGroupFooter1.Top = 0.03125!
        Me.txtGroupFooter1.Width = 3.90625!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.BackColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.GroupHeader2.CanShrink = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.125!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader2
        '
        Me.txtHeader2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Height = 0.125!
        Me.txtHeader2.Left = 0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "color: White; ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.txtHeader2.Text = "x"
        Me.txtHeader2.Top = 0!
        Me.txtHeader2.Width = 7.40625!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2NonBillableHours, Me.txtGF2BillableHours, Me.txtGF2TotalHours, Me.txtGroupFooter2})
        Me.GroupFooter2.Height = 0.1875!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtGF2NonBillableHours
        '
        Me.txtGF2NonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtGF2NonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2NonBillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF2NonBillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2NonBillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF2NonBillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2NonBillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGF2NonBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2NonBillableHours.DataField = "WeightedSaleAmount"
        Me.txtGF2NonBillableHours.Height = 0.125!
        Me.txtGF2NonBillableHours.Left = 7.40625!
        Me.txtGF2NonBillableHours.Name = "txtGF2NonBillableHours"
        Me.txtGF2NonBillableHours.OutputFormat = resources.GetString("txtGF2NonBillableHours.OutputFormat")
        Me.txtGF2NonBillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF2NonBillableHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2NonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2NonBillableHours.Text = Nothing
        Me.txtGF2NonBillableHours.Top = 0.03125!
        Me.txtGF2NonBillableHours.Width = 0.875!
        '
        'txtGF2BillableHours
        '
        Me.txtGF2BillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtGF2BillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2BillableHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF2BillableHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2BillableHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF2BillableHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2BillableHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGF2BillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2BillableHours.DataField = "SaleAmount"
        Me.txtGF2BillableHours.Height = 0.125!
        Me.txtGF2BillableHours.Left = 6.03125!
        Me.txtGF2BillableHours.Name = "txtGF2BillableHours"
        Me.txtGF2BillableHours.OutputFormat = resources.GetString("txtGF2BillableHours.OutputFormat")
        Me.txtGF2BillableHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF2BillableHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2BillableHours.Text = Nothing
        Me.txtGF2BillableHours.Top = 0.03125!
        Me.txtGF2BillableHours.Width = 0.75!
        '
        'txtGF2TotalHours
        '
        Me.txtGF2TotalHours.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtGF2TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2TotalHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.DataField = "SubAmount"
        Me.txtGF2TotalHours.Height = 0.125!
        Me.txtGF2TotalHours.Left = 5.25!
        Me.txtGF2TotalHours.Name = "txtGF2TotalHours"
        Me.txtGF2TotalHours.OutputFormat = resources.GetString("txtGF2TotalHours.OutputFormat")
        Me.txtGF2TotalHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF2TotalHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TotalHours.Text = Nothing
        Me.txtGF2TotalHours.Top = 0.03125!
        Me.txtGF2TotalHours.Width = 0.78125!
        '
        'txtGroupFooter2
        '
        Me.txtGroupFooter2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGroupFooter2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGroupFooter2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter2.Border.RightColor = System.Drawing.Color.Black
        Me.txtGroupFooter2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter2.Border.TopColor = System.Drawing.Color.Black
        Me.txtGroupFooter2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter2.Height = 0.125!
        Me.txtGroupFooter2.Left = 1.3125!
        Me.txtGroupFooter2.Name = "txtGroupFooter2"
        Me.txtGroupFooter2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGroupFooter2.Text = Nothing
        Me.txtGroupFooter2.Top = 0.03125!
        Me.txtGroupFooter2.Width = 3.90625!
        '
        'GroupHeader3
        '
        Me.GroupHeader3.BackColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.GroupHeader3.Height = 0.125!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtHeader3
        '
        Me.txtHeader3.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Height = 0.125!
        Me.txtHeader3.Left = 0!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-align: middle; "
        Me.txtHeader3.Text = "x"
        Me.txtHeader3.Top = 0!
        Me.txtHeader3.Width = 7.40625!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field12, Me.Field13, Me.Field14, Me.txtGroupFooter3})
        Me.GroupFooter3.Height = 0.2076389!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'Field12
        '
        Me.Field12.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.Field12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field12.Border.LeftColor = System.Drawing.Color.Black
        Me.Field12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field12.Border.RightColor = System.Drawing.Color.Black
        Me.Field12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field12.Border.TopColor = System.Drawing.Color.Black
        Me.Field12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field12.DataField = "WeightedSaleAmount"
        Me.Field12.Height = 0.125!
        Me.Field12.Left = 7.40625!
        Me.Field12.Name = "Field12"
        Me.Field12.OutputFormat = resources.GetString("Field12.OutputFormat")
        Me.Field12.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field12.SummaryGroup = "GroupHeader3"
        Me.Field12.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field12.Text = Nothing
        Me.Field12.Top = 0.03125!
        Me.Field12.Width = 0.875!
        '
        'Field13
        '
        Me.Field13.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.Field13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.LeftColor = System.Drawing.Color.Black
        Me.Field13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field13.Border.RightColor = System.Drawing.Color.Black
        Me.Field13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field13.Border.TopColor = System.Drawing.Color.Black
        Me.Field13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field13.DataField = "SaleAmount"
        Me.Field13.Height = 0.125!
        Me.Field13.Left = 6.03125!
        Me.Field13.Name = "Field13"
        Me.Field13.OutputFormat = resources.GetString("Field13.OutputFormat")
        Me.Field13.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field13.SummaryGroup = "GroupHeader3"
        Me.Field13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field13.Text = Nothing
        Me.Field13.Top = 0.03125!
        Me.Field13.Width = 0.75!
        '
        'Field14
        '
        Me.Field14.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.Field14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.LeftColor = System.Drawing.Color.Black
        Me.Field14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field14.Border.RightColor = System.Drawing.Color.Black
        Me.Field14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field14.Border.TopColor = System.Drawing.Color.Black
        Me.Field14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field14.DataField = "SubAmount"
        Me.Field14.Height = 0.125!
        Me.Field14.Left = 5.25!
        Me.Field14.Name = "Field14"
        Me.Field14.OutputFormat = resources.GetString("Field14.OutputFormat")
        Me.Field14.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field14.SummaryGroup = "GroupHeader3"
        Me.Field14.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field14.Text = Nothing
        Me.Field14.Top = 0.03125!
        Me.Field14.Width = 0.78125!
        '
        'txtGroupFooter3
        '
        Me.txtGroupFooter3.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGroupFooter3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter3.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGroupFooter3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter3.Border.RightColor = System.Drawing.Color.Black
        Me.txtGroupFooter3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter3.Border.TopColor = System.Drawing.Color.Black
        Me.txtGroupFooter3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupFooter3.Height = 0.125!
        Me.txtGroupFooter3.Left = 1.3125!
        Me.txtGroupFooter3.Name = "txtGroupFooter3"
        Me.txtGroupFooter3.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGroupFooter3.Text = Nothing
        Me.txtGroupFooter3.Top = 0.03125!
        Me.txtGroupFooter3.Width = 3.90625!
        '
        'rptLeadList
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
        Me.PrintWidth = 10.02083!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHistory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupFooter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupFooter2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupFooter3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    ''' <summary>
    ''' Runs once at report start, before any Detail_Format call.
    ''' </summary>
    Private Sub rptLeadList_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' The key 35970 must stay the same as the S_35970 entry given to loadLanguage.
        setLayout(Me, localize("|35970|Opportunity List|"), 1, "", 1, Nothing, "")
    End Sub

    ''' <summary>
    ''' Runs once for every opportunity row, so when bShowActivity is on, each row costs one
    ''' database query.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' A new DAL is created on every call, so no query state carries over between rows.
        Dim Db As New GALTEVIO.Framework.DAL
        Dim Sql As String
        Dim dv As DataView
        Dim srContactActivity As New rptContactActivity_SR

        If bShowActivity Then

            'Contact Activities
            Sql = "Select * from vContactActivity v (nolock) Where ContactCompanyKey = " & CLng(Val(Convert.ToString(Me.Fields("ContactCompanyKey").Value)))
            ' Company activities with no lead (null or 0) are included along with those tied to
            ' this row's lead.
            Sql &= " And (ISNULL(LeadKey, 0) = 0 "
            ' CLng(Val(Convert.ToString(...))) means only a whole number goes into the SQL text. A
            ' null or non-numeric key becomes 0, and a fraction is rounded.
            Sql &= " Or LeadKey = " & CLng(Val(Convert.ToString(Me.Fields("LeadKey").Value))) & ") "
            ' Newest activity is listed first.
            Sql &= " Order By ActivityDate DESC"

            ' Example: with ContactCompanyKey 42 and LeadKey 7, the query reads "Where
            ' ContactCompanyKey = 42 And (ISNULL(LeadKey, 0) = 0 Or LeadKey = 7) Order By
            ' ActivityDate DESC". CLng rounds a .5 fraction to the even whole number, so a key of
            ' 2.5 becomes 2. The branch below reads Db.Populated from this same DAL instance.
            dv = Db.ExecuteDataView(CommandType.Text, Sql)
            ' With no activity rows, both the subreport and its "History:" label are hidden, so no
            ' empty heading prints.
            If Db.Populated Then
                ' The subreport is given its rows before it is attached to srHistory.
                srContactActivity.DataSource = dv

                ' A new rptContactActivity_SR is made for each row, so one row's data source is
                ' never shared with the next.
                srHistory.Report = srContactActivity
                ' The subreport and its "History:" label are always shown or hidden together.
                srHistory.Visible = True
                lblHistory.Visible = True
            Else
                srHistory.Visible = False
                lblHistory.Visible = False
            End If
        Else
            ' Both controls are hidden again here because the Detail section is reused for every
            ' row. Otherwise a row could keep the visibility set by the previous row.
            srHistory.Visible = False
            lblHistory.Visible = False
        End If
    End Sub

End Class
End Namespace
