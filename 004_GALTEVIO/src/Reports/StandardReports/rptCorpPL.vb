' Lays out and formats a profit and loss section report whose set of columns is chosen at run
' time. The caller fills the public fields (ReportType, HeaderGroups, monthCount, columns,
' hideColumns, budgetYTD, ReportFormat and the rest) after construction and before the run starts.
' ReportStart reads them once. It hides or moves designer boxes, adds copied heading and detail
' text boxes, and sets print width, orientation and title. Detail_Format then restyles each row's
' indent, weight and rules, and it finds the copies only by the names ReportStart gave them, so
' the two methods must agree on naming. PageHeader_Format shows the tab grouping when it is
' needed.
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
''' <summary>
''' The designer layout has an account column beside three groups, each an amount box and a % box
''' under a group heading. ReportStart turns this into one of six layouts, and the designer boxes
''' also serve as templates for every copy it adds.
''' </summary>
Public Class rptCorpPL
    Inherits ActiveReportBase

    ''' <summary>
    ''' ReportStart replaces this with txtAccountName.Width before any row is formatted.
    ''' </summary>
    Private dWidth As Double = 3.563
    ''' <summary>
    ''' ReportType also takes bare values. 4 gives the Actual and Budget groups with optional YTD
    ''' groups. 5 gives the column list and is forced by oneColumnPer. 6 gives a total block plus
    ''' twelve Amount, Budget and Difference blocks.
    ''' </summary>
    Const CORP_PL = 1
    ''' <summary>
    ''' With this value, ReportStart heads the first two designer groups with HeaderGroups(0) and
    ''' (1). It shows the third group too, unless HideDifference is 1.
    ''' </summary>
    Const CLIENT_DETAIL = 2
    ''' <summary>
    ''' With this value, ReportStart turns the page to landscape and drops the difference group. It
    ''' adds one group per month from 3 to monthCount, plus a single total amount column, and
    ''' Detail_Format then styles those copies by name.
    ''' </summary>
    Const PROJECT_DETAIL = 3
    ''' <summary>
    ''' Only the hideColumns setter fills this table, and it is read only when ReportType is 5.
    ''' ReportStart uses it to skip headings and detail boxes, and Detail_Format uses it to skip
    ''' styling them. Keys are whatever OverrideBlank returns for each entry, and they are compared
    ''' with column numbers written as strings.
    ''' </summary>
    Private htHideColumns As New Hashtable
    ''' <summary>
    ''' This is the heading over the first amount and % pair, and cases 3, 4 and 6 copy it for every
    ''' added group heading. Its Top of 0.021, height of 0.18 and width of 1.696 therefore carry
    ''' into those copies unless reset. Case 6 narrows it to 2.25 before its first copy, and the
    ''' PROJECT_DETAIL total narrows its copy to 1.063.
    ''' </summary>
    Private WithEvents txtColGroup1 As TextBox
    ''' <summary>
    ''' ReportStart's Select Case reads this, and so does every styling branch in Detail_Format. A
    ''' value outside 1 to 6 matches no case, so the designer layout prints with its first two group
    ''' headings blank, and only the seven designer detail boxes are restyled per row.
    ''' </summary>
    Public ReportType As Short
    ''' <summary>
    ''' This is read only at the top of ReportStart. When True, it replaces ReportType with 5 before
    ''' the layout is chosen, so HeaderGroups, monthCount and budgetYTD no longer shape the layout,
    ''' and the caller must supply columns.
    ''' </summary>
    Public oneColumnPer As Boolean = False
    ''' <summary>
    ''' Indices run 0 to 12. PROJECT_DETAIL reads up to monthCount - 1, and type 6 reads up to 12.
    ''' </summary>
    Public HeaderGroups(12) As String
    ''' <summary>
    ''' In ReportStart this picks the title. Values 2 and 3 also force the tab group header on in
    ''' PageHeader_Format. Any value other than 1, 2 or 3 makes no setLayout call at all.
    ''' </summary>
    Public ReportFormat As Short = 1
    ''' <summary>
    ''' Only the CLIENT_DETAIL case reads this. A value of 1 hides the difference heading, its
    ''' amount and % headings, and both of its detail boxes.
    ''' </summary>
    Public HideDifference As Short
    ''' <summary>
    ''' PageHeader_Format compares this with 1: two or more tabs make the Tab group header visible.
    ''' The default of 0 leaves that header hidden unless ReportFormat is 2 or 3.
    ''' </summary>
    Public tabCount As Short
    ''' <summary>
    ''' This forms the first line of every title passed to setLayout, followed by a CrLf and the
    ''' localized report name. With the empty default, the title opens with a bare line break before
    ''' the name.
    ''' </summary>
    Public companyName As String = ""
    ''' <summary>
    ''' This matters only when ReportType is 4. It adds the three YTD groups in ReportStart, and it
    ''' makes Detail_Format style txtAmount4 to 6 and txtPct4 to 6 on every row.
    ''' </summary>
    Public budgetYTD As Boolean
    ''' <summary>
    ''' This must be set for ReportType 5. Each element is read as an ASObject with a HeaderLabel
    ''' entry, and Length drives the loops in both ReportStart and Detail_Format.
    ''' </summary>
    Public columns As Array
    Public msGLCompanyLogo As String = String.Empty
    ''' <summary>
    ''' This is the only control in GroupHeader1. It is bound to the same Tab field the group breaks
    ''' on, so it prints the current tab value whenever that header is visible.
    ''' </summary>
    Private WithEvents txtTab As TextBox
    ''' <summary>
    ''' This is the upper end of the PROJECT_DETAIL month loop and of the matching styling loops in
    ''' Detail_Format. Below 3 the loop adds nothing and only the total is made, named
    ''' txtAmount{monthCount + 1}. The print width then comes out as 10 + 1.693 = 11.693.
    ''' </summary>
    Public monthCount As Integer = 12
    ''' <summary>
    ''' Set this before the run starts. ReportStart reads the hide table once to place headings and
    ''' boxes, while Detail_Format reads the same table on every row. Passing Nothing leaves the
    ''' table as it was.
    ''' </summary>
    Public WriteOnly Property hideColumns As Array
        Set(ByVal value As Array)
            If Not value Is Nothing Then
                Dim i As Integer
                For i = 0 To value.Length - 1
                    ' Hashtable.Add throws on a key already present, so a duplicate entry raises
                    ' an error. Entries build up across repeated sets, and nothing removes them.
                    ' Lookups use i.ToString, so an entry hides a column only when its key is the
                    ' text of the column number, for example "3".
                    htHideColumns.Add(OverrideBlank(value(i)), value(i))
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Construction builds only the fixed designer layout and reads none of the public fields.
    ''' Callers can therefore set those fields at any point up to the start of the run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The stringKey numbers here match the numbers in the localize calls in ReportStart.
        loadLanguage("{'txtAmount1Header':{'text':'Amount','DE':'Menge','stringKey':34068,'ES':'Cantidad','FR':'Montant'},'txtColGroup3':{'FR':'Différence','stringKey':34069,'text':'Difference','ES':'Diferencia','DE':'Unterschied'},'txtPct1Header':{'FR':'%','stringKey':34067,'text':'%','ES':'%','DE':'%'},'txtAccountName':{},'txtPct1':{},'txtPct2':{},'txtPct2Header':{'text':'%','stringKey':34067},'txtAmount2Header':{'text':'Amount','stringKey':34068},'txtPct3Header':{'text':'%','stringKey':34067},'txtDiffPct':{},'txtDiff':{},'S_35858':{'text':'Total','DE':'gesamt','stringKey':35858,'ES':'Total','FR':'Total'},'S_35862':{'text':'Budget YTD','DE':'Budget YTD','stringKey':35862,'ES':'Presupuesto YTD','FR':'Budget YTD'},'S_35863':{'text':'Corporate Profit & Loss','DE':'Unternehmensgewinn & -verlust','stringKey':35863,'ES':'Beneficio Corporativo & Pérdidas','FR':'Bénéfice d’entreprise et perte'},'S_35860':{'text':'Actual','DE':'Aktuell','stringKey':35860,'ES':'Real','FR':'Réelle'},'S_35861':{'text':'Actual YTD','DE':'Tatsächliche YTD','stringKey':35861,'ES':'YTD real','FR':'YTD réel'},'S_35864':{'text':'Client Profit & Loss (Detail View)','DE':'Kundengewinn & -verlust (Detailansicht)','stringKey':35864,'ES':'Beneficio y pérdida del cliente (vista detallada)','FR':'Bénéfice client et perte (vue détaillée)'},'S_35865':{'text':'Project Profit & Loss (Detail View)','DE':'Projektgewinn & -verlust (Detailansicht)','stringKey':35865,'ES':'Ganancias y pérdidas del proyecto (vista detallada)','FR':'Bénéfice du projet et perte (vue détaillée)'},'txtAmount3Header':{'FR':'Montant','stringKey':34068,'text':'Amount','ES':'Cantidad','DE':'Menge'},'txtAmount2':{},'S_35859':{'text':'Budget','DE':'Budget','stringKey':35859,'ES':'Presupuesto','FR':'Budget'},'txtColGroup2':{},'txtAmount1':{},'S_34068':{'stringKey':34068,'text':'Amount'},'S_34069':{'stringKey':34069,'text':'Difference'},'txtColGroup1':{},'txtAccountHeader':{'FR':'Compte','stringKey':34070,'text':'Account','ES':'Cuenta','DE':'Konto'}}")
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCorpPL))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtPct1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPct2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDiffPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.txtAccountHeader = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmount1Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPct1Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmount2Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPct2Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAmount3Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPct3Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtColGroup1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtColGroup2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtColGroup3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtTab = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.txtPct1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPct2, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDiffPct, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount2, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDiff, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountHeader, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount1Header, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPct1Header, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount2Header, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPct2Header, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount3Header, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPct3Header, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtColGroup1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtColGroup2, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtColGroup3, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTab, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPct1, Me.txtAccountName, Me.txtAmount1, Me.txtPct2, Me.txtDiffPct, Me.txtAmount2, Me.txtDiff})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'txtPct1
        '
        Me.txtPct1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPct1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct1.DataField = "Pct1"
        Me.txtPct1.Height = 0.15625!
        Me.txtPct1.Left = 3.392!
        Me.txtPct1.Name = "txtPct1"
        Me.txtPct1.OutputFormat = resources.GetString("txtPct1.OutputFormat")
        Me.txtPct1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtPct1.Tag = "detail"
        Me.txtPct1.Text = Nothing
        Me.txtPct1.Top = 0.0!
        Me.txtPct1.Width = 0.63!
        '
        'txtAccountName
        '
        Me.txtAccountName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAccountName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountName.DataField = "Label"
        Me.txtAccountName.Height = 0.156!
        Me.txtAccountName.Left = 0.0!
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Style = "font-size: 8pt; text-align: left; vertical-align: middle; white-space: inherit; " &
            "ddo-char-set: 1"
        Me.txtAccountName.Tag = "detail"
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.0!
        Me.txtAccountName.Width = 2.329!
        '
        'txtAmount1
        '
        Me.txtAmount1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1.DataField = "Amount1"
        Me.txtAmount1.Height = 0.156!
        Me.txtAmount1.Left = 2.329!
        Me.txtAmount1.Name = "txtAmount1"
        Me.txtAmount1.OutputFormat = resources.GetString("txtAmount1.OutputFormat")
        Me.txtAmount1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtAmount1.Tag = "detail"
        Me.txtAmount1.Text = Nothing
        Me.txtAmount1.Top = 0.0!
        Me.txtAmount1.Width = 1.063!
        '
        'txtPct2
        '
        Me.txtPct2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPct2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct2.DataField = "Pct2"
        Me.txtPct2.Height = 0.15625!
        Me.txtPct2.Left = 5.085!
        Me.txtPct2.Name = "txtPct2"
        Me.txtPct2.OutputFormat = resources.GetString("txtPct2.OutputFormat")
        Me.txtPct2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtPct2.Tag = "detail"
        Me.txtPct2.Text = Nothing
        Me.txtPct2.Top = 0.0!
        Me.txtPct2.Width = 0.63!
        '
        'txtDiffPct
        '
        Me.txtDiffPct.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDiffPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDiffPct.DataField = "DiffPct"
        Me.txtDiffPct.Height = 0.15625!
        Me.txtDiffPct.Left = 6.778!
        Me.txtDiffPct.Name = "txtDiffPct"
        Me.txtDiffPct.OutputFormat = resources.GetString("txtDiffPct.OutputFormat")
        Me.txtDiffPct.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtDiffPct.Tag = "detail"
        Me.txtDiffPct.Text = Nothing
        Me.txtDiffPct.Top = 0.0!
        Me.txtDiffPct.Width = 0.63!
        '
        'txtAmount2
        '
        Me.txtAmount2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2.DataField = "Amount2"
        Me.txtAmount2.Height = 0.15625!
        Me.txtAmount2.Left = 4.025!
        Me.txtAmount2.Name = "txtAmount2"
        Me.txtAmount2.OutputFormat = resources.GetString("txtAmount2.OutputFormat")
        Me.txtAmount2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtAmount2.Tag = "detail"
        Me.txtAmount2.Text = Nothing
        Me.txtAmount2.Top = 0.0!
        Me.txtAmount2.Width = 1.06!
        '
        'txtDiff
        '
        Me.txtDiff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDiff.DataField = "Diff"
        Me.txtDiff.Height = 0.15625!
        Me.txtDiff.Left = 5.715!
        Me.txtDiff.Name = "txtDiff"
        Me.txtDiff.OutputFormat = resources.GetString("txtDiff.OutputFormat")
        Me.txtDiff.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtDiff.Tag = "detail"
        Me.txtDiff.Text = Nothing
        Me.txtDiff.Top = 0.0!
        Me.txtDiff.Width = 1.063!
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
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountHeader, Me.txtAmount1Header, Me.txtPct1Header, Me.txtAmount2Header, Me.txtPct2Header, Me.txtAmount3Header, Me.txtPct3Header, Me.txtColGroup1, Me.txtColGroup2, Me.txtColGroup3})
        Me.PageHeader.Height = 0.3646667!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtAccountHeader
        '
        Me.txtAccountHeader.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAccountHeader.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAccountHeader.Height = 0.15625!
        Me.txtAccountHeader.Left = 0.0!
        Me.txtAccountHeader.Name = "txtAccountHeader"
        Me.txtAccountHeader.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
            ": middle; ddo-char-set: 1"
        Me.txtAccountHeader.Tag = "heading"
        Me.txtAccountHeader.Text = "Account"
        Me.txtAccountHeader.Top = 0.201!
        Me.txtAccountHeader.Width = 2.329!
        '
        'txtAmount1Header
        '
        Me.txtAmount1Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount1Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount1Header.Height = 0.15625!
        Me.txtAmount1Header.Left = 2.329!
        Me.txtAmount1Header.Name = "txtAmount1Header"
        Me.txtAmount1Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-ali" &
            "gn: middle; ddo-char-set: 1"
        Me.txtAmount1Header.Tag = "heading"
        Me.txtAmount1Header.Text = "Amount"
        Me.txtAmount1Header.Top = 0.201!
        Me.txtAmount1Header.Width = 1.063!
        '
        'txtPct1Header
        '
        Me.txtPct1Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct1Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct1Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct1Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct1Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct1Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct1Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct1Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct1Header.Height = 0.15625!
        Me.txtPct1Header.Left = 3.392!
        Me.txtPct1Header.Name = "txtPct1Header"
        Me.txtPct1Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
            "n: middle; ddo-char-set: 1"
        Me.txtPct1Header.Tag = "heading"
        Me.txtPct1Header.Text = "%"
        Me.txtPct1Header.Top = 0.201!
        Me.txtPct1Header.Width = 0.63!
        '
        'txtAmount2Header
        '
        Me.txtAmount2Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount2Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount2Header.Height = 0.15625!
        Me.txtAmount2Header.Left = 4.025!
        Me.txtAmount2Header.Name = "txtAmount2Header"
        Me.txtAmount2Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-ali" &
            "gn: middle; ddo-char-set: 1"
        Me.txtAmount2Header.Tag = "heading"
        Me.txtAmount2Header.Text = "Amount"
        Me.txtAmount2Header.Top = 0.201!
        Me.txtAmount2Header.Width = 1.06!
        '
        'txtPct2Header
        '
        Me.txtPct2Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct2Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct2Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct2Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct2Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct2Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct2Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct2Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct2Header.Height = 0.15625!
        Me.txtPct2Header.Left = 5.085!
        Me.txtPct2Header.Name = "txtPct2Header"
        Me.txtPct2Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
            "n: middle; ddo-char-set: 1"
        Me.txtPct2Header.Tag = "heading"
        Me.txtPct2Header.Text = "%"
        Me.txtPct2Header.Top = 0.201!
        Me.txtPct2Header.Width = 0.63!
        '
        'txtAmount3Header
        '
        Me.txtAmount3Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAmount3Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount3Header.Height = 0.15625!
        Me.txtAmount3Header.Left = 5.715!
        Me.txtAmount3Header.Name = "txtAmount3Header"
        Me.txtAmount3Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-ali" &
            "gn: middle; ddo-char-set: 1"
        Me.txtAmount3Header.Tag = "heading"
        Me.txtAmount3Header.Text = "Amount"
        Me.txtAmount3Header.Top = 0.201!
        Me.txtAmount3Header.Width = 1.063!
        '
        'txtPct3Header
        '
        Me.txtPct3Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct3Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct3Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct3Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct3Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct3Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct3Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPct3Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPct3Header.Height = 0.15625!
        Me.txtPct3Header.Left = 6.778!
        Me.txtPct3Header.Name = "txtPct3Header"
        Me.txtPct3Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
            "n: middle; ddo-char-set: 1"
        Me.txtPct3Header.Tag = "heading"
        Me.txtPct3Header.Text = "%"
        Me.txtPct3Header.Top = 0.201!
        Me.txtPct3Header.Width = 0.63!
        '
        'txtColGroup1
        '
        Me.txtColGroup1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup1.Height = 0.18!
        Me.txtColGroup1.Left = 2.329!
        Me.txtColGroup1.Name = "txtColGroup1"
        Me.txtColGroup1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
            "gn: middle; ddo-char-set: 1"
        Me.txtColGroup1.Tag = "heading"
        Me.txtColGroup1.Text = Nothing
        Me.txtColGroup1.Top = 0.021!
        Me.txtColGroup1.Width = 1.696!
        '
        'txtColGroup2
        '
        Me.txtColGroup2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup2.Height = 0.18!
        Me.txtColGroup2.Left = 4.025!
        Me.txtColGroup2.Name = "txtColGroup2"
        Me.txtColGroup2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
            "gn: middle; ddo-char-set: 1"
        Me.txtColGroup2.Tag = "heading"
        Me.txtColGroup2.Text = Nothing
        Me.txtColGroup2.Top = 0.021!
        Me.txtColGroup2.Width = 1.69!
        '
        'txtColGroup3
        '
        Me.txtColGroup3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtColGroup3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtColGroup3.Height = 0.18!
        Me.txtColGroup3.Left = 5.715!
        Me.txtColGroup3.Name = "txtColGroup3"
        Me.txtColGroup3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
            "gn: middle; ddo-char-set: 1"
        Me.txtColGroup3.Tag = "heading"
        Me.txtColGroup3.Text = "Difference"
        Me.txtColGroup3.Top = 0.021!
        Me.txtColGroup3.Width = 1.693!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.02083333!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTab})
        Me.GroupHeader1.DataField = "Tab"
        Me.GroupHeader1.Height = 0.2395833!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.Before
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        Me.GroupHeader1.Visible = False
        '
        'txtTab
        '
        Me.txtTab.DataField = "Tab"
        Me.txtTab.Height = 0.2!
        Me.txtTab.Left = 0.0!
        Me.txtTab.Name = "txtTab"
        Me.txtTab.Style = "font-weight: bold"
        Me.txtTab.Text = Nothing
        Me.txtTab.Top = 0.04!
        Me.txtTab.Width = 3.392!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptCorpPL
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
        Me.PrintWidth = 7.46875!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        ' Add the styles to the ReportStyleSheet
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
                    "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
                    "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" &
                    "2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
                    "font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtPct1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPct2, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDiffPct, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount2, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDiff, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountHeader, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount1Header, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPct1Header, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount2Header, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPct2Header, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount3Header, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPct3Header, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtColGroup1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtColGroup2, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtColGroup3, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTab, ComponentModel.ISupportInitialize).EndInit()
        CType(Me, ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' Its Format event drives Detail_Format. ReportStart adds detail copies to this section's
    ''' Controls, and Detail_Format retrieves them from there by Name, so that collection is the
    ''' only link between the two methods.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Detail_Format restyles the seven designer detail boxes on every row, even when ReportStart
    ''' has hidden them. In case 6, txtAmount1, txtAmount2 and txtDiff are rebound to the total
    ''' fields instead of their designer fields.
    ''' </summary>
    Private txtPct1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPct2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDiffPct As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' This section holds the designer headings and every heading copy that ReportStart adds. Its
    ''' Format event runs PageHeader_Format.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private txtAccountHeader As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' This is the template for every added amount heading. Copies take its Top of 0.201, height of
    ''' 0.15625 and width of 1.063. In case 5 its Top is set to 0 before any copy is made, so those
    ''' copies sit at 0 as well.
    ''' </summary>
    Private txtAmount1Header As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' This is the template for added % headings, 0.63 wide. Each copy is placed at the right edge
    ''' of the amount heading beside it.
    ''' </summary>
    Private txtPct1Header As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount2Header As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPct2Header As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount3Header As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPct3Header As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtColGroup2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtColGroup3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' This header breaks on Tab, starts a new page before each group and repeats on each page. The
    ''' designer hides it, and only PageHeader_Format ever makes it visible.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing

    ''' <summary>
    ''' This runs once as the report starts, before any row is formatted, and turns the public
    ''' fields into the final layout. It edits designer controls in place and adds copies to
    ''' PageHeader and Detail, so every later row prints with the result. The Name values given to
    ''' detail copies here are what Detail_Format looks up, so renaming one here means changing the
    ''' matching lookup there.
    ''' </summary>
    Private Sub rptGLPL_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' Excel output drops the page number from the footer.
        If reportExportType = GALTEVIO.Reports.Framework.ReportRunManager.exportType.EXCEL Then
            showFooterPageNbr = False
        End If
        ' This captures the designer width of the account box before any row is formatted.
        ' Detail_Format narrows that box on each row from this value; reading the current width
        ' instead would shrink it further on every row.
        dWidth = Me.txtAccountName.Width

        ' oneColumnPer overrides any ReportType the caller set, so Detail_Format also follows the
        ' column-list layout.
        If oneColumnPer Then ReportType = 5

        ' There is no Case Else. A ReportType outside 1 to 6 keeps the portrait designer layout
        ' with all three groups, and the logo and title steps after this Select still run.
        Select Case ReportType
            ' Only the first amount and % pair remains, headed by HeaderGroups(0). Print width and
            ' portrait orientation stay at the designer values of 7.46875 and Portrait.
            Case CORP_PL
                txtColGroup1.Visible = True
                txtColGroup1.Text = HeaderGroups(0)
                txtColGroup2.Visible = False
                txtAmount2Header.Visible = False
                txtPct2Header.Visible = False
                txtAmount2.Visible = False
                txtPct2.Visible = False
                txtColGroup3.Visible = False
                txtAmount3Header.Visible = False
                txtPct3Header.Visible = False
                txtDiff.Visible = False
                txtDiffPct.Visible = False
            ' Nothing is added or moved here, so the page stays portrait. The third group keeps
            ' its designer heading text.
            Case CLIENT_DETAIL
                txtColGroup1.Text = HeaderGroups(0)
                txtColGroup2.Text = HeaderGroups(1)
                ' HideDifference = 1 removes the difference group; any other value keeps all three
                ' groups.
                If HideDifference = 1 Then
                    txtColGroup3.Visible = False
                    txtAmount3Header.Visible = False
                    txtPct3Header.Visible = False
                    txtDiff.Visible = False
                    txtDiffPct.Visible = False
                End If
            Case PROJECT_DETAIL
                ' nTop is not a vertical position. It builds the value given to PrintWidth at the
                ' end. It starts at 10, gains 0.25 at i = 5 and 1.693 for each i above 5, then
                ' 1.693 more for the total. With monthCount 12 that is 10 + 0.25 + 7 × 1.693 +
                ' 1.693 = 23.794.
                Dim nTop As Single = 10
                ' Landscape is set here, but the print width is taken from nTop at the end of this
                ' case, not from where the last box ends.
                Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                txtColGroup3.Visible = False
                txtAmount3Header.Visible = False
                txtPct3Header.Visible = False
                txtDiff.Visible = False
                txtDiffPct.Visible = False
                Dim col As TextBox
                ' The designer's first and second groups serve as the first two months. They read
                ' HeaderGroups(0) and (1) and stay bound to Amount1/Pct1 and Amount2/Pct2, which
                ' is why the loop starts at 3.
                txtColGroup1.Text = HeaderGroups(0)
                txtColGroup2.Text = HeaderGroups(1)
                ' The first copied group starts where the hidden difference group was, at 5.715.
                ' Each group advances 1.693 (amount 1.063 plus % 0.63): i = 3 sits at 5.715 and i
                ' = 4 at 7.408.
                Dim nLeft As Double = 5.715
                Dim nRight As Double
                ' Detail copies are named txtAmount{i} and txtPct{i} to match Detail_Format.
                ' Header copies use i + 1, so they start at txtAmount4Header, after the designer's
                ' txtAmount3Header. HeaderGroups has indices 0 to 12, so reading HeaderGroups(i -
                ' 1) needs monthCount of 13 or less.
                For i As Short = 3 To monthCount
                    ' Heading copies keep txtColGroup1's width of 1.696, slightly more than the
                    ' 1.693 step. Neighbouring month headings therefore overlap by 0.003.
                    col = CopyControl(Me.txtColGroup1)
                    With col
                        .Name = "txtColGroup" & (i + 1).ToString
                        .Text = HeaderGroups(i - 1)
                        ' Both branches assign the same Left, so the export type does not change
                        ' where a month heading is placed.
                        If reportExportType = ReportRunManager.exportType.EXCEL Then
                            .Left = nLeft
                        Else
                            .Left = nLeft
                        End If
                        .Tag = "heading"
                    End With
                    Me.PageHeader.Controls.Add(col)
                    col = CopyControl(Me.txtAmount1Header)
                    With col
                        .Name = "txtAmount" & (i + 1).ToString & "Header"
                        .Text = localize("|34068|Amount|")
                        ' nRight records where this amount heading ends, so the % heading can
                        ' start there. For i = 3 that is 5.715 + 1.063 = 6.778, the same spot as
                        ' the hidden txtPct3Header.
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.PageHeader.Controls.Add(col)
                    col = CopyControl(Me.txtPct1Header)
                    With col
                        .Name = "txtPct" & (i + 1).ToString & "Header"
                        .Text = "%"
                        .Left = nRight
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.PageHeader.Controls.Add(col)

                    col = CopyControl(Me.txtAmount1, True)
                    With col
                        ' Unlike case 4, the field number here equals i. Month 3 therefore binds
                        ' Amount3 and Pct3 into boxes named txtAmount3 and txtPct3.
                        .DataField = "Amount" & i
                        .Name = "txtAmount" & i
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(col)
                    col = CopyControl(Me.txtPct1, True)
                    With col
                        .DataField = "Pct" & i
                        .Name = "txtPct" & i
                        .Left = nRight
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(col)
                    ' With monthCount 12 the loop runs ten times, leaving nLeft = 5.715 + 10 ×
                    ' 1.693 = 22.645. The total column goes there, and its amount box ends at
                    ' 23.708.
                    nLeft += 1.693
                    If i = 5 Then
                        nTop += 0.25
                    End If
                    ' nTop gains nothing at i = 3 and 4 and only 0.25 at i = 5, so it does not
                    ' track nLeft. The PrintWidth it produces is its own figure: 23.794 with 12
                    ' months, against a last box ending at 23.708.
                    If i > 5 Then
                        nTop = nTop + 1.693
                    End If
                Next i
                'Total column

                col = CopyControl(Me.txtColGroup1)
                With col
                    ' The total group has no % column, so its heading is narrowed to the amount
                    ' width of 1.063. Its detail box is txtAmount{monthCount + 1}, bound to
                    ' Amount{monthCount + 1}, which is the name Detail_Format looks up for the
                    ' total. The heading is numbered monthCount + 2.
                    .Name = "txtColGroup" & (monthCount + 2).ToString
                    .Text = localize("|35858|Total|")
                    ' As in the month loop, both branches give the same Left.
                    If reportExportType = ReportRunManager.exportType.EXCEL Then
                        .Left = nLeft
                    Else
                        .Left = nLeft
                    End If
                    .Tag = "heading"
                    ' Without this, the total heading would keep txtColGroup1's width of 1.696 and
                    ' reach past its single amount column.
                    .Width = 1.063
                End With
                Me.PageHeader.Controls.Add(col)
                col = CopyControl(Me.txtAmount1Header)
                With col
                    ' With monthCount 12 this is txtAmount14Header, above the detail box
                    ' txtAmount13. No % heading or % box is made for the total.
                    .Name = "txtAmount" & (monthCount + 2).ToString & "Header"
                    .Text = localize("|34068|Amount|")
                    .Left = nLeft : nRight = nLeft + .Width
                    .Tag = "heading"
                    .Alignment = TextAlignment.Right
                End With
                Me.PageHeader.Controls.Add(col)
                col = CopyControl(Me.txtAmount1, True)
                With col
                    .DataField = "Amount" & (monthCount + 1)
                    .Name = "txtAmount" & (monthCount + 1)
                    .Left = nLeft : nRight = nLeft + .Width
                    .Tag = "detail"
                    .Alignment = TextAlignment.Right
                End With
                Me.Detail.Controls.Add(col)
                nTop += 1.693
                Me.PrintWidth = nTop

            Case 6

                Me.PrintWidth = 31.65
                Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                ' The designer boxes become the total block: txtAmount1, txtAmount2 and txtDiff
                ' are rebound below. Groups 2 and 3, and every % heading and % box, are hidden.
                txtColGroup2.Visible = False
                txtColGroup3.Visible = False
                txtPct1Header.Visible = False
                txtPct1.Visible = False
                txtPct2Header.Visible = False
                txtPct2.Visible = False
                txtPct3Header.Visible = False
                txtDiffPct.Visible = False

                ' txtAmount1Header keeps its designer text, while the second and third headings
                ' are relabelled. The total block therefore reads amount, budget and difference,
                ' like every month block after it.
                txtAmount2Header.Text = localize("|35859|Budget|")
                txtAmount3Header.Text = localize("|34069|Difference|")

                ' These locals start on the designer boxes, so the sizing and placing below apply
                ' to them. Inside the loop each local is replaced by its newest copy, and the
                ' designer boxes are not moved again.
                Dim colGroup As TextBox = txtColGroup1
                Dim txtAmt1Hdr As TextBox = txtAmount1Header
                Dim txtAmt2Hdr As TextBox = txtAmount2Header
                Dim txtAmt3Hdr As TextBox = txtAmount3Header
                Dim txtAmt1 As TextBox = txtAmount1
                Dim txtAmt2 As TextBox = txtAmount2
                Dim txtAmt3 As TextBox = txtDiff

                Dim columnWidth As Double = 0.75
                ' The first block holds the totals (totalAmt, totalBgt, totalDiff) starting at
                ' 2.4. Each block is three columns of 0.75, so 2.25 wide. Block i starts at 2.4 +
                ' 2.25 × i, so block 12 starts at 29.4 and ends at 31.65, the PrintWidth set
                ' above.
                Dim nextLeft As Double = 1.4 + 1

                ' Narrowing happens before the first copy is taken, so every month block inherits
                ' 0.75 columns and a 2.25 wide heading.
                colGroup.Width = columnWidth * 3
                txtAmt1Hdr.Width = columnWidth
                txtAmt2Hdr.Width = columnWidth
                txtAmt3Hdr.Width = columnWidth
                txtAmt1.Width = columnWidth
                txtAmt2.Width = columnWidth
                txtAmt3.Width = columnWidth

                colGroup.Left = nextLeft
                txtAmt1Hdr.Left = nextLeft
                txtAmt1.Left = nextLeft

                ' Block 0 places its three columns at 2.4, 2.4 + 0.75 = 3.15 and 2.4 + 1.5 = 3.9.
                txtAmt2Hdr.Left = nextLeft + columnWidth
                txtAmt2.Left = nextLeft + columnWidth
                txtAmt3Hdr.Left = nextLeft + columnWidth * 2
                txtAmt3.Left = nextLeft + columnWidth * 2
                colGroup.Text = HeaderGroups(0)
                txtAmt1.DataField = "totalAmt"
                txtAmt2.DataField = "totalBgt"
                txtAmt3.DataField = "totalDiff"
                ' Each copy is taken from the previous block's copy, so widths and borders carry
                ' forward. CopyControl does not copy Text, DataField or Left, so all three are set
                ' again. The budget for block i reads amount{i + 12}: block 3 binds amount3,
                ' amount15 and diff3. HeaderGroups(i) reaches index 12, the array's last slot.
                For i As Integer = 1 To 12
                    colGroup = CopyControl(colGroup)
                    txtAmt1Hdr = CopyControl(txtAmt1Hdr)
                    txtAmt2Hdr = CopyControl(txtAmt2Hdr)
                    txtAmt3Hdr = CopyControl(txtAmt3Hdr)
                    txtAmt1 = CopyControl(txtAmt1, True)
                    txtAmt2 = CopyControl(txtAmt2, True)
                    txtAmt3 = CopyControl(txtAmt3, True)
                    colGroup.Text = HeaderGroups(i)
                    txtAmt1Hdr.Text = localize("|34068|Amount|")
                    txtAmt2Hdr.Text = localize("|35859|Budget|")
                    txtAmt3Hdr.Text = localize("|34069|Difference|")
                    txtAmt1.DataField = "amount" & i.ToString
                    txtAmt2.DataField = "amount" & (i + 12).ToString
                    txtAmt3.DataField = "diff" & i.ToString
                    ' Block 1 starts at 2.4 + 2.25 = 4.65 and block 2 at 6.9, each block 2.25
                    ' further on.
                    nextLeft = nextLeft + (columnWidth * 3)
                    colGroup.Left = nextLeft
                    txtAmt1Hdr.Left = nextLeft
                    txtAmt1.Left = nextLeft
                    txtAmt2Hdr.Left = nextLeft + columnWidth
                    txtAmt2.Left = nextLeft + columnWidth
                    txtAmt3Hdr.Left = nextLeft + columnWidth * 2
                    txtAmt3.Left = nextLeft + columnWidth * 2
                    ' Headings go to PageHeader and amounts to Detail. Each copy is added exactly
                    ' once, right after it is placed, and before the local is replaced on the next
                    ' pass.
                    PageHeader.Controls.Add(colGroup)
                    PageHeader.Controls.Add(txtAmt1Hdr)
                    PageHeader.Controls.Add(txtAmt2Hdr)
                    PageHeader.Controls.Add(txtAmt3Hdr)
                    ' These copies get no Name, and Detail_Format has no ReportType 6 branch.
                    ' Per-row bold and underline therefore reach only the three designer boxes
                    ' used for the totals; the copies keep the style CopyControl gave them.
                    Detail.Controls.Add(txtAmt1)
                    Detail.Controls.Add(txtAmt2)
                    Detail.Controls.Add(txtAmt3)
                Next



            Case 4
                Dim colGroup As TextBox
                ' Without budgetYTD this layout is just the designer's first two groups relabelled
                ' Actual and Budget.
                txtColGroup1.Text = localize("|35860|Actual|")
                txtColGroup2.Text = localize("|35859|Budget|")
                ' Nothing is hidden in case 4, so the designer's Difference group (txtColGroup3
                ' with txtDiff and txtDiffPct) still prints and ends at 5.715 + 1.693 = 7.408. The
                ' YTD groups begin 0.02 to the right of it.
                If (budgetYTD) Then
                    Me.PrintWidth = 12.507
                    Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                    ' Three YTD groups are added at 7.428, 9.121 and 10.814, a step of 1.693. The
                    ' last ends at 10.814 + 1.693 = 12.507, the print width.
                    Dim nLeft As Double = 7.428
                    Dim nRight As Double
                    ' colGroup is reused in turn for each added group heading, amount heading and
                    ' % heading. Each copy is added to PageHeader before the variable is
                    ' reassigned, so every copy stays on the page.
                    colGroup = CopyControl(txtColGroup1)
                    With colGroup
                        .Name = "txtColGroup" & 4
                        .Text = localize("|35861|Actual YTD|")
                        .Left = nLeft
                        .Tag = "heading"
                    End With
                    Me.PageHeader.Controls.Add(colGroup)

                    colGroup = CopyControl(Me.txtAmount1Header)
                    With colGroup
                        .Name = "txtAmount" & 4 & "Header"
                        .Text = localize("|34068|Amount|")
                        ' The % heading follows at nRight = 7.428 + 1.063 = 8.491.
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.PageHeader.Controls.Add(colGroup)
                    colGroup = CopyControl(Me.txtPct1Header)
                    With colGroup
                        .Name = "txtPct" & 4 & "Header"
                        .Text = "%"
                        .Left = nRight
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With

                    Me.PageHeader.Controls.Add(colGroup)

                    ' The field numbers lag the control names by one (Amount3 goes into
                    ' txtAmount4). The names are what Detail_Format's loop over 4 to 6 looks up.
                    Dim txt As TextBox = CopyControl(txtAmount1, True)
                    With txt
                        .DataField = "Amount" & 3
                        .Name = "txtAmount" & 4
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(txt)
                    txt = CopyControl(Me.txtPct1, True)
                    With txt
                        .DataField = "Pct" & 3
                        .Name = "txtPct" & 4
                        .Left = nRight
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(txt)
                    ' The Budget YTD group starts at 7.428 + 1.693 = 9.121.
                    nLeft = nLeft + 1.693

                    colGroup = CopyControl(txtColGroup1)
                    With colGroup
                        .Name = "txtColGroup" & 5
                        .Text = localize("|35862|Budget YTD|")
                        .Left = nLeft
                        .Tag = "heading"
                    End With
                    Me.PageHeader.Controls.Add(colGroup)
                    colGroup = CopyControl(Me.txtAmount1Header)
                    With colGroup
                        .Name = "txtAmount" & 5 & "Header"
                        .Text = localize("|34068|Amount|")
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.PageHeader.Controls.Add(colGroup)
                    colGroup = CopyControl(Me.txtPct1Header)
                    With colGroup
                        .Name = "txtPct" & 5 & "Header"
                        .Text = "%"
                        .Left = nRight
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.PageHeader.Controls.Add(colGroup)

                    txt = CopyControl(txtAmount1, True)
                    With txt
                        .DataField = "Amount" & 4
                        .Name = "txtAmount" & 5
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(txt)
                    txt = CopyControl(Me.txtPct1, True)
                    With txt
                        .DataField = "Pct" & 4
                        .Name = "txtPct" & 5
                        .Left = nRight
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(txt)
                    nLeft = nLeft + 1.693

                    colGroup = CopyControl(txtColGroup1)
                    With colGroup
                        .Name = "txtColGroup" & 6
                        .Text = localize("|34069|Difference|")
                        .Left = nLeft
                        .Tag = "heading"
                    End With
                    Me.PageHeader.Controls.Add(colGroup)
                    colGroup = CopyControl(Me.txtAmount1Header)
                    With colGroup
                        .Name = "txtAmount" & 6 & "Header"
                        .Text = localize("|34068|Amount|")
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.PageHeader.Controls.Add(colGroup)
                    colGroup = CopyControl(Me.txtPct1Header)
                    With colGroup
                        .Name = "txtPct" & 6 & "Header"
                        .Text = "%"
                        .Left = nRight
                        .Tag = "heading"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.PageHeader.Controls.Add(colGroup)

                    txt = CopyControl(txtAmount1, True)
                    With txt
                        ' The Difference YTD pair binds Diff2 and DiffPct2 rather than continuing
                        ' the Amount and Pct numbering, yet it is still named txtAmount6 and
                        ' txtPct6 for Detail_Format.
                        .DataField = "Diff2"
                        .Name = "txtAmount" & 6
                        .Left = nLeft : nRight = nLeft + .Width
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(txt)
                    txt = CopyControl(Me.txtPct1, True)
                    With txt
                        .DataField = "DiffPct2"
                        .Name = "txtPct" & 6
                        .Left = nRight
                        .Tag = "detail"
                        .Alignment = TextAlignment.Right
                    End With
                    Me.Detail.Controls.Add(txt)
                End If

            ' In the column-list layout the account column stays, and every % column and both
            ' group headings go. One amount column per visible, non-Nothing entry of columns is
            ' laid out in steps of 1.063 from 2.329, with the page turned to landscape.
            Case 5

                Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                ' Both group headings are hidden and the column headings move to the top, so the
                ' header shrinks to a single 0.2 row.
                Me.PageHeader.Height = 0.2
                txtColGroup3.Visible = False
                txtPct3Header.Visible = False
                txtDiff.Visible = False
                txtDiffPct.Visible = False
                txtColGroup1.Visible = False
                txtColGroup2.Visible = False
                ' The heading tops move from 0.201 to 0 so that they fit the 0.2 header set above.
                txtAccountHeader.Top = 0
                txtAmount1Header.Top = 0
                txtAmount2Header.Top = 0
                txtAmount3Header.Top = 0
                txtPct1Header.Visible = False
                txtPct1.Visible = False
                txtPct2Header.Visible = False
                txtPct2.Visible = False
                ' The first amount heading is hidden, and the heading loop below starts at index
                ' 1. The first heading shown is therefore txtAmount2Header, placed at 2.329.
                txtAmount1Header.Visible = False
                Dim nLeft As Double = 2.329
                Dim ASYearArray As ASObject
                ' Both passes start at 2.329 and step 1.063, the amount box width, for each shown
                ' column. Hide key k removes the heading taken from columns(k) here and the box
                ' bound to Amount{k} below. Index 1 reuses txtAmount2Header and index 2 reuses
                ' txtAmount3Header. Later ones are copies named txtAmount{k + 1}Header.
                For i As Integer = 1 To columns.Length - 1
                    If Not htHideColumns.Contains(i.ToString) Then
                        ASYearArray = columns(i)
                        ' A Nothing entry gets no heading and does not advance nLeft, so the next
                        ' entry takes its place.
                        If Not ASYearArray Is Nothing Then
                            If i <= 2 Then
                                Select Case i
                                    Case 0
                                        txtAmount1Header.Text = OverrideBlank(ASYearArray("HeaderLabel"))
                                    Case 1
                                        Me.txtAmount2Header.Text = OverrideBlank(ASYearArray("HeaderLabel"))
                                        ' Left is reset because the designer positions of these
                                        ' headings, 4.025 and 5.715, make room for the % columns
                                        ' that this layout hides.
                                        Me.txtAmount2Header.Left = nLeft
                                    Case 2
                                        txtAmount3Header.Text = OverrideBlank(ASYearArray("HeaderLabel"))
                                        Me.txtAmount3Header.Left = nLeft
                                End Select
                            Else
                                Dim text As TextBox = CopyControl(txtAmount1Header)
                                With text
                                    .Name = "txtAmount" & (i + 1).ToString & "Header"
                                    .Text = OverrideBlank(ASYearArray("HeaderLabel"))
                                    .Left = nLeft
                                    .Tag = "heading"
                                    .Alignment = TextAlignment.Right
                                End With
                                Me.PageHeader.Controls.Add(text)
                            End If
                            nLeft = nLeft + 1.063
                        End If
                    Else
                        ' A hidden index of 1 or 2 hides the reused designer heading. A hidden
                        ' higher index simply gets no copy.
                        If i <= 2 Then
                            Select Case i
                                Case 0
                                    txtAmount1Header.Visible = False
                                Case 1
                                    Me.txtAmount2Header.Visible = False
                                Case 2
                                    Me.txtAmount3Header.Visible = False
                            End Select
                        End If
                    End If
                Next
                ' Resetting nLeft to 2.329 makes the detail pass start under the first heading, so
                ' the boxes take the same Left values as the headings.
                nLeft = 2.329
                ' Here columns(i) is hidden by key i + 1 and binds Amount{i + 1}. The first two
                ' reuse txtAmount1 and txtAmount2; later ones are copies named txtAmount{i + 1},
                ' the names Detail_Format looks up by hide key.
                For i As Integer = 0 To columns.Length - 1
                    If Not htHideColumns.Contains((i + 1).ToString) Then
                        ASYearArray = columns(i)
                        If Not ASYearArray Is Nothing Then
                            ' The first two entries reuse txtAmount1 and txtAmount2 by moving
                            ' them. With both shown, txtAmount2 moves from its designer 4.025 to
                            ' 2.329 + 1.063 = 3.392.
                            If i <= 1 Then
                                If i = 0 Then
                                    txtAmount1.DataField = "Amount1"
                                    txtAmount1.Left = nLeft
                                Else
                                    txtAmount2.DataField = "Amount2"
                                    txtAmount2.Left = nLeft
                                End If
                            Else
                                Dim text As TextBox = CopyControl(txtAmount1, True)
                                With text
                                    .DataField = "Amount" & (i + 1).ToString
                                    .Name = "txtAmount" & (i + 1).ToString
                                    .Left = nLeft
                                    .Tag = "detail"
                                    .Alignment = TextAlignment.Right
                                End With
                                Me.Detail.Controls.Add(text)
                            End If
                            nLeft = nLeft + 1.063
                        End If
                    Else
                        ' A hidden first or second entry makes its designer box invisible, because
                        ' that box is already part of Detail. Later hidden entries are simply
                        ' never created.
                        If i <= 1 Then
                            If i = 0 Then
                                txtAmount1.Visible = False
                            Else
                                Me.txtAmount2.Visible = False
                            End If
                        End If
                    End If
                Next
                ' The print width ends 0.1 past the last column: four shown columns give 2.329 + 4
                ' × 1.063 + 0.1 = 6.681.
                Me.PrintWidth = nLeft + 0.1

        End Select

        ' The base report's logo is replaced only when a value is given; an empty string leaves it
        ' as it is.
        If msGLCompanyLogo.Length > 0 Then
            MyBase.reportLogo = msGLCompanyLogo
        End If

        ' The title follows ReportFormat, separately from ReportType. Formats 2 and 3 also blank
        ' the account column heading.
        Select Case ReportFormat
            ' A ReportFormat outside 1 to 3 calls no setLayout and leaves the account heading text
            ' unchanged.
            Case 1
                setLayout(Me, companyName & ControlChars.CrLf & localize("|35863|Corporate Profit & Loss|"), 1, "", 1, Nothing, "")
            Case 2
                setLayout(Me, companyName & ControlChars.CrLf & localize("|35864|Client Profit & Loss (Detail View)|"), 1, " ", 1, Nothing, "")
                Me.txtAccountHeader.Text = ""
            Case 3
                setLayout(Me, companyName & ControlChars.CrLf & localize("|35865|Project Profit & Loss (Detail View)|"), 1, " ", 1, Nothing, "")
                Me.txtAccountHeader.Text = ""
        End Select
    End Sub
    ''' <summary>
    ''' This copies size, font, alignment and borders only, leaving Text, Name, DataField, Left, Tag
    ''' and Style to the caller. Numeric copies get format "n" in place of the original's resource
    ''' format.
    ''' </summary>
    Private Function CopyControl(ByVal CopyFrom As TextBox, Optional ByVal Numeric As Boolean = False) As TextBox
        Dim tbCopyTo As New TextBox
        With tbCopyTo
            ' Top and Height are copied so that a copy lines up with the row of its template. Left
            ' is left for the caller to set.
            .Top = CopyFrom.Top
            .Height = CopyFrom.Height
            .Width = CopyFrom.Width
            .Font = CopyFrom.Font
            .Alignment = CopyFrom.Alignment
            If Numeric Then .OutputFormat = "n"
            ' Only the four side styles and colors are carried over from the clone. A copy made in
            ' ReportStart therefore starts with its template's designer borders. Detail_Format
            ' then overwrites them row by row for the named copies, while unnamed copies keep
            ' them.
            Dim oldBorder As GrapeCity.ActiveReports.Border = CopyFrom.Border.Clone()
            .Border.LeftStyle = oldBorder.LeftStyle
            .Border.LeftColor = oldBorder.LeftColor
            .Border.RightStyle = oldBorder.RightStyle
            .Border.RightColor = oldBorder.RightColor
            .Border.TopStyle = oldBorder.TopStyle
            .Border.TopColor = oldBorder.TopColor
            .Border.BottomStyle = oldBorder.BottomStyle
            .Border.BottomColor = oldBorder.BottomColor
        End With
        Return tbCopyTo
    End Function

    ''' <summary>
    ''' This runs for each detail row and sets three things from the row's fields: indent from
    ''' Level, weight from Bold, and the rules above and below from Border. It always touches the
    ''' seven designer boxes, then the copies for the current ReportType, found by name in
    ''' Detail.Controls. Every branch assigns a value rather than relying on the previous row.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' The same boxes print every row, so Left and Width are set again from dWidth each time
        ' rather than adjusted. A null Level counts as 0. Each level indents by 0.2: Level 2 gives
        ' Left 0.4 and Width 2.329 - 0.4 = 1.929, so the right edge stays at 2.329 against the
        ' first amount column.
        txtAccountName.Left = OverrideNull(Fields("Level").Value, 0) * 0.2
        txtAccountName.Width = dWidth - (OverrideNull(Fields("Level").Value, 0) * 0.2)

        Dim i As Short
        Dim txt As TextBox

        ' Bold is set, and also cleared explicitly, on every row because the same text boxes print
        ' each row. Without the Regular branch, one bold total would leave every later row bold.
        If OverrideNull(Fields("Bold").Value, 0) Then
            ' The Font(prototype, style) constructor sets the style outright. Each Bold here, or
            ' Regular below, therefore replaces the whole font style rather than adding to it.
            txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
            txtAmount1.Font = New System.Drawing.Font(txtAmount1.Font, System.Drawing.FontStyle.Bold)
            txtPct1.Font = New System.Drawing.Font(txtPct1.Font, System.Drawing.FontStyle.Bold)
            txtAmount2.Font = New System.Drawing.Font(txtAmount2.Font, System.Drawing.FontStyle.Bold)
            txtPct2.Font = New System.Drawing.Font(txtPct2.Font, System.Drawing.FontStyle.Bold)
            txtDiff.Font = New System.Drawing.Font(txtDiff.Font, System.Drawing.FontStyle.Bold)
            txtDiffPct.Font = New System.Drawing.Font(txtDiffPct.Font, System.Drawing.FontStyle.Bold)
            If ReportType = PROJECT_DETAIL Then
                ' The names and ranges looked up here must match those made in ReportStart:
                ' txtAmount3 to txtAmount{monthCount}, txtPct with the same numbers, and
                ' txtAmount{monthCount + 1} for the total. Renaming a copy there drops it from
                ' bold and underline styling here.
                For i = 3 To monthCount
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Bold)
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Bold)
                Next
                ' In VB, + binds tighter than &, so this looks up "txtAmount" & (monthCount + 1).
                ' With monthCount 12 that is txtAmount13, the total box made in ReportStart.
                txt = Me.Detail.Controls("txtAmount" & monthCount + 1)
                If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Bold)
            End If
            ' ReportStart named the YTD copies txtAmount4 to 6 and txtPct4 to 6 whatever their
            ' data fields, so this loop covers exactly those.
            If ReportType = 4 And budgetYTD Then
                For i = 4 To 6
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Bold)
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Bold)
                Next
            End If
            ' With ReportType 5, hide key k matches txtAmount{k}: the designer boxes for 1 and 2,
            ' and copies from 3 on. Hidden columns were never copied, and the Nothing checks allow
            ' for names ReportStart did not create.
            If ReportType = 5 Then
                ' The loop runs up to columns.Length, which matches the highest name the detail
                ' pass made: with four entries, txtAmount1 to txtAmount4. columns must still be
                ' set here, as ReportStart already required.
                For i = 1 To Me.columns.Length
                    If Not htHideColumns.Contains(i.ToString) Then
                        txt = Me.Detail.Controls("txtAmount" & i)
                        If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Bold)
                    End If
                Next
            End If
        Else
            txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)
            txtAmount1.Font = New System.Drawing.Font(txtAmount1.Font, System.Drawing.FontStyle.Regular)
            txtPct1.Font = New System.Drawing.Font(txtPct1.Font, System.Drawing.FontStyle.Regular)
            txtAmount2.Font = New System.Drawing.Font(txtAmount2.Font, System.Drawing.FontStyle.Regular)
            txtPct2.Font = New System.Drawing.Font(txtPct2.Font, System.Drawing.FontStyle.Regular)
            txtDiff.Font = New System.Drawing.Font(txtDiff.Font, System.Drawing.FontStyle.Regular)
            txtDiffPct.Font = New System.Drawing.Font(txtDiffPct.Font, System.Drawing.FontStyle.Regular)
            ' The names walked here must stay identical to those in the bold branch. A box missed
            ' here would stay bold on every row after the first bold one.
            If ReportType = PROJECT_DETAIL Then

                For i = 3 To monthCount
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Regular)
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Regular)
                Next
                txt = Me.Detail.Controls("txtAmount" & monthCount + 1)
                If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Regular)
            End If
            If ReportType = 4 And budgetYTD Then
                For i = 4 To 6
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Regular)
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Regular)
                Next
            End If
            If ReportType = 5 Then
                For i = 1 To Me.columns.Length
                    If Not htHideColumns.Contains(i.ToString) Then
                        txt = Me.Detail.Controls("txtAmount" & i)
                        If Not IsNothing(txt) Then txt.Font = New System.Drawing.Font(txt.Font, System.Drawing.FontStyle.Regular)
                    End If
                Next
            End If
        End If

        ' Each Border value sets top style, bottom style and bottom color on every box, so no row
        ' inherits lines from the row before. 1 gives a black single underline. 2 gives a black
        ' line above and a double line below. Any other value, including null, gives a light gray
        ' underline.
        If OverrideNull(Fields("Border").Value, 0) = 1 Then
            ' txtAccountName appears in none of the border branches, so the label column keeps its
            ' designer 224,224,224 underline whatever Border holds.
            txtAmount1.Border.BottomColor = System.Drawing.Color.Black
            ' TopStyle None clears the line that a previous Border 2 row may have drawn on the
            ' same box.
            txtAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtPct1.Border.BottomColor = System.Drawing.Color.Black
            txtPct1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtPct1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtAmount2.Border.BottomColor = System.Drawing.Color.Black
            txtAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtPct2.Border.BottomColor = System.Drawing.Color.Black
            txtPct2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtPct2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtDiff.Border.BottomColor = System.Drawing.Color.Black
            txtDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtDiffPct.Border.BottomColor = System.Drawing.Color.Black
            txtDiffPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtDiffPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

            If ReportType = PROJECT_DETAIL Then
                For i = 3 To monthCount
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                Next
                txt = Me.Detail.Controls("txtAmount" & monthCount + 1)
                If Not IsNothing(txt) Then
                    txt.Border.BottomColor = System.Drawing.Color.Black
                    txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                End If
            End If
            If ReportType = 4 And budgetYTD Then
                For i = 4 To 6
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                Next
            End If
            If ReportType = 5 Then
                For i = 1 To Me.columns.Length
                    If Not htHideColumns.Contains(i.ToString) Then
                        txt = Me.Detail.Controls("txtAmount" & i)
                        If Not IsNothing(txt) Then
                            txt.Border.BottomColor = System.Drawing.Color.Black
                            txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                            txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                        End If
                    End If
                Next
            End If

        ElseIf OverrideNull(Fields("Border").Value, 0) = 2 Then
            ' Only this branch sets TopColor. The other two branches switch the top line off, so
            ' the color left over from this row never shows.
            txtAmount1.Border.BottomColor = System.Drawing.Color.Black
            txtAmount1.Border.TopColor = System.Drawing.Color.Black
            txtAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            txtPct1.Border.BottomColor = System.Drawing.Color.Black
            txtPct1.Border.TopColor = System.Drawing.Color.Black
            txtPct1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtPct1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            txtAmount2.Border.BottomColor = System.Drawing.Color.Black
            txtAmount2.Border.TopColor = System.Drawing.Color.Black
            txtAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            txtPct2.Border.BottomColor = System.Drawing.Color.Black
            txtPct2.Border.TopColor = System.Drawing.Color.Black
            txtPct2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtPct2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            txtDiff.Border.BottomColor = System.Drawing.Color.Black
            txtDiff.Border.TopColor = System.Drawing.Color.Black
            txtDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            txtDiffPct.Border.BottomColor = System.Drawing.Color.Black
            txtDiffPct.Border.TopColor = System.Drawing.Color.Black
            txtDiffPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtDiffPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double

            If ReportType = PROJECT_DETAIL Then
                For i = 3 To monthCount
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    End If
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    End If
                Next
                txt = Me.Detail.Controls("txtAmount" & monthCount + 1)
                If Not IsNothing(txt) Then
                    txt.Border.BottomColor = System.Drawing.Color.Black
                    txt.Border.TopColor = System.Drawing.Color.Black
                    txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                End If
            End If
            If ReportType = 4 And budgetYTD Then
                For i = 4 To 6
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    End If
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.Black
                        txt.Border.TopColor = System.Drawing.Color.Black
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    End If
                Next
            End If
            If ReportType = 5 Then
                For i = 1 To Me.columns.Length
                    If Not htHideColumns.Contains(i.ToString) Then
                        txt = Me.Detail.Controls("txtAmount" & i)
                        If Not IsNothing(txt) Then
                            txt.Border.BottomColor = System.Drawing.Color.Black
                            txt.Border.TopColor = System.Drawing.Color.Black
                            txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                            txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                        End If
                    End If
                Next
            End If
        Else
            ' Color.LightGray is 211,211,211, so ordinary rows print their amount underlines in
            ' that shade rather than the designer's 224,224,224.
            txtAmount1.Border.BottomColor = System.Drawing.Color.LightGray
            txtAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtPct1.Border.BottomColor = System.Drawing.Color.LightGray
            txtPct1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtPct1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtAmount2.Border.BottomColor = System.Drawing.Color.LightGray
            txtAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtPct2.Border.BottomColor = System.Drawing.Color.LightGray
            txtPct2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtPct2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtDiff.Border.BottomColor = System.Drawing.Color.LightGray
            txtDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            txtDiffPct.Border.BottomColor = System.Drawing.Color.LightGray
            txtDiffPct.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            txtDiffPct.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

            If ReportType = PROJECT_DETAIL Then
                For i = 3 To monthCount
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.LightGray
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.LightGray
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                Next
                txt = Me.Detail.Controls("txtAmount" & monthCount + 1)
                If Not IsNothing(txt) Then
                    txt.Border.BottomColor = System.Drawing.Color.LightGray
                    txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                End If
            End If
            If ReportType = 4 And budgetYTD Then
                For i = 4 To 6
                    txt = Me.Detail.Controls("txtAmount" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.LightGray
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                    txt = Me.Detail.Controls("txtPct" & i)
                    If Not IsNothing(txt) Then
                        txt.Border.BottomColor = System.Drawing.Color.LightGray
                        txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                Next
            End If
            If ReportType = 5 Then
                For i = 1 To Me.columns.Length
                    If Not htHideColumns.Contains(i.ToString) Then
                        txt = Me.Detail.Controls("txtAmount" & i)
                        If Not IsNothing(txt) Then
                            txt.Border.BottomColor = System.Drawing.Color.LightGray
                            txt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                            txt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' This runs whenever the page header is formatted. It only ever sets GroupHeader1.Visible to
    ''' True, never back to False. Its inputs are fields fixed before the run, so every page gets
    ''' the same result.
    ''' </summary>
    Private Sub PageHeader_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageHeader.Format
        ' The tab heading stays hidden, as set in the designer, unless there is more than one tab
        ' or ReportFormat is 2 or 3.
        If tabCount > 1 Or ReportFormat = 2 Or ReportFormat = 3 Then
            ' Once shown, the Tab group header starts a new page for each tab and repeats at the
            ' top of each page, as InitializeComponent configures it.
            GroupHeader1.Visible = True
        End If
    End Sub

End Class
End Namespace
