' Declares the sections and text boxes of a time analysis section report. The report shows total
' hours, billable and non-billable hours with their percentages, and amounts for three column
' sets, and each set has its own date box. There are boxes for detail rows, two levels of group
' footer subtotals and a grand total row. The constructor sets up the base report, then calls
' InitializeComponent, then passes loadLanguage a map keyed by control name. In that map each
' entry may hold a stringKey, default text and FR, ES and DE captions, and many entries are empty.
Imports System.Data.SqlClient
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Common

Namespace Reports.StandardReports
Partial Public Class rptTimeAnalysisExtended
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Controls ending in 2 or 3 repeat the base hours, percentage and amount boxes for the extra
    ''' comparison columns. A new measure needs a box for each column in the detail, both group
    ''' footers and the grand total.
    ''' </summary>
    Private WithEvents txtActualHours3 As TextBox
    ''' <summary>
    ''' The suffix 2 or 3 picks the column set. The prefix GrandTotal, GF1 or GF2 puts the box in
    ''' the grand total row or in the footer of group 1 or group 2. So one measure needs up to
    ''' twelve boxes: three sets times the detail and three total rows.
    ''' </summary>
    Private WithEvents txtGrandTotalHours2 As TextBox
    Private WithEvents txtGrandTotalHours3 As TextBox
    Private WithEvents txtGF1TotalHours2 As TextBox
    Private WithEvents txtGF1TotalHours3 As TextBox
    Private WithEvents txtGF2TotalHours2 As TextBox
    Private WithEvents txtGF2TotalHours3 As TextBox
    ''' <summary>
    ''' The sections start as Nothing. Because they are WithEvents fields, any handler bound with
    ''' Handles to one of them follows whichever section instance is later assigned to that field.
    ''' </summary>
    Private WithEvents ReportHeader As ReportHeader = Nothing
    Private WithEvents PageHeader As PageHeader = Nothing
    ''' <summary>
    ''' The group header and footer sections are Public while the other sections are Private. Code
    ''' outside this class can reach only the group sections.
    ''' </summary>
    Public WithEvents GroupHeader1 As GroupHeader = Nothing
    Public WithEvents GroupHeader2 As GroupHeader = Nothing
    Private WithEvents Detail As Detail = Nothing
    Public WithEvents GroupFooter2 As GroupFooter = Nothing
    Public WithEvents GroupFooter1 As GroupFooter = Nothing
    Private WithEvents PageFooter As PageFooter = Nothing
    Private WithEvents ReportFooter As ReportFooter = Nothing
    ''' <summary>
    ''' TextBox1 through TextBox14 carry no meaning in their names. The language map gives most of
    ''' them a fixed caption such as Billable, Non Billable, Hours, Gross or %, each with a
    ''' stringKey, while TextBox11 and TextBox14 get empty entries.
    ''' </summary>
    Private WithEvents TextBox1 As TextBox
    Private WithEvents TextBox2 As TextBox
    Private WithEvents TextBox3 As TextBox
    Private WithEvents TextBox4 As TextBox
    Private WithEvents TextBox5 As TextBox
    Private WithEvents TextBox6 As TextBox
    Private WithEvents TextBox7 As TextBox
    Private WithEvents TextBox8 As TextBox
    Private WithEvents TextBox9 As TextBox
    Private WithEvents TextBox10 As TextBox
    Private WithEvents TextBox11 As TextBox
    Private WithEvents TextBox12 As TextBox
    Private WithEvents TextBox13 As TextBox
    Private WithEvents TextBox14 As TextBox
    ''' <summary>
    ''' There is one date box for each of the three column sets. They keep the same 1-to-3 numbering
    ''' as the value boxes.
    ''' </summary>
    Private WithEvents txtDate1 As TextBox
    Private WithEvents txtDate2 As TextBox
    Private WithEvents txtDate3 As TextBox
    ''' <summary>
    ''' Each billable or non-billable measure comes as an hours box paired with a percentage box,
    ''' and each set also has a gross amount box. The set-2 versions repeat across detail, GF1, GF2
    ''' and the grand total, so changing one box usually means changing its three siblings.
    ''' </summary>
    Private WithEvents txtBillableHours2 As TextBox
    Private WithEvents txtPercBillable2 As TextBox
    Private WithEvents txtGrandTotalPercBillable2 As TextBox
    Private WithEvents txtGrandTotalBillableHours2 As TextBox
    Private WithEvents txtGF1BillableHours2 As TextBox
    Private WithEvents txtGF1PercBillable2 As TextBox
    Private WithEvents txtGF2BillableHours2 As TextBox
    Private WithEvents txtGF2PercBillable2 As TextBox
    ''' <summary>
    ''' The non-billable group mirrors the billable group above it box for box. When a box is added
    ''' to or removed from one group, the same box is usually needed in the other to keep the
    ''' columns aligned.
    ''' </summary>
    Private WithEvents txtNonBillableHours2 As TextBox
    Private WithEvents txtPercNonBillable2 As TextBox
    Private WithEvents txtGrossAmount2 As TextBox
    Private WithEvents txtGrandTotalNonBillableHours2 As TextBox
    Private WithEvents txtGrandTotalPercNonBillable2 As TextBox
    Private WithEvents txtGrandTotalGrossAmount2 As TextBox
    Private WithEvents txtGF1NonBillableHours2 As TextBox
    Private WithEvents txtGF1PercNonBillable2 As TextBox
    Private WithEvents txtGF1GrossAmount2 As TextBox
    Private WithEvents txtGF2NonBillableHours2 As TextBox
    Private WithEvents txtGF2PercNonBillable2 As TextBox
    Private WithEvents txtGF2GrossAmount2 As TextBox
    Private WithEvents txtBillableHours3 As TextBox

    ''' <summary>
    ''' Builds the report in a fixed order: base class, then controls, then translated captions. If
    ''' the last two were swapped, the language map would run before the controls it names exist.
    ''' </summary>
    Public Sub New()
        ' Visual Basic requires the base constructor call to be the first statement, so
        ' ActiveReportBase is set up before InitializeComponent creates any section or text box.
        MyBase.New()
        InitializeComponent()
        ' Runs after InitializeComponent because every key in this map is the name of a control
        ' that InitializeComponent creates. If a control is renamed in the designer, its key here
        ' has to be renamed too. Otherwise the entry no longer matches any control.
        loadLanguage("{'TextBox2':{'FR':'%','stringKey':34778,'text':'%','ES':'%','DE':'%'},'txtGF2PercBillable':{},'txtDetail':{},'txtActualHours2':{},'txtGrandTotalGrossAmount3':{},'TextBox10':{'FR':'Brut','stringKey':34779,'text':'Gross','ES':'Bruto','DE':'Brutto'},'TextBox11':{},'TextBox12':{'stringKey':34779,'text':'Gross'},'txtPercBillable3':{},'TextBox7':{'stringKey':34780,'DE':'Nicht rechnungsfähig','ES':'No facturable','text':'Non Billable','FR':'Non facturable'},'TextBox4':{'stringKey':34778,'text':'%'},'txtGF2BillableHours2':{},'txtPercNonBillable':{},'txtDate3':{},'txtPercBillable':{},'txtActualHours':{},'Field14':{'stringKey':34779,'text':'Gross'},'Field4':{'stringKey':34778,'text':'%'},'txtGrandTotalGrossAmount':{},'txtGF2NonBillableHours':{},'Field13':{'FR':'Coût','stringKey':34781,'text':'Cost','ES':'Costo','DE':'Kosten'},'Field7':{'FR':'Heures','stringKey':34782,'text':'Hours','ES':'Horas','DE':'Stunden'},'TextBox8':{'stringKey':34778,'text':'%'},'txtGrandTotalPercBillable2':{},'Field15':{},'txtPercNonBillable2':{},'txtPercNonBillable3':{},'TextBox6':{'stringKey':34778,'text':'%'},'txtGF1TotalHours':{},'txtPercBillable2':{},'txtGF2CostAmount':{},'Field3':{'FR':'Facturable','stringKey':34783,'text':'Billable','ES':'Facturable','DE':'Abzurechnende'},'txtGF1GrossAmount3':{},'txtGF2PercNonBillable3':{},'Field5':{'stringKey':34778,'text':'%'},'txtGrandTotalNonBillableHours2':{},'TextBox14':{},'txtGrandTotalHours3':{},'txtGrandTotalHours2':{},'txtGF1PercBillable2':{},'txtCostAmount':{},'txtGF1TotalHours3':{},'txtGF1TotalHours2':{},'txtGrossAmount2':{},'txtDate1':{},'txtGF2GrossAmount3':{},'txtNonBillableHours':{},'txtGF1PercBillable':{},'txtGrandTotalBillableHours':{},'txtGrossAmount':{},'txtGF1BillableHours2':{},'Field2':{'FR':'Total','stringKey':34784,'text':'Total','ES':'Total','DE':'gesamt'},'txtNonBillableHours2':{},'txtGrandTotalPercNonBillable2':{},'txtHeader1':{},'txtGF1PercNonBillable2':{},'txtGF1BillableHours':{},'txtGF1PercNonBillable':{},'txtGF2TotalHours3':{},'txtGF2TotalHours2':{},'TextBox5':{'stringKey':34783,'text':'Billable'},'txtGF1BillableHours3':{},'txtGF2BillableHours3':{},'txtActualHours3':{},'txtGF2PercNonBillable2':{},'TextBox3':{'FR':'Non facturable','stringKey':34780,'text':'Non Billable','ES':'No facturable','DE':'Nicht rechnungsfähig'},'txtGF2TotalHours':{},'txtGF1NonBillableHours':{},'txtGF1PercNonBillable3':{},'txtGrandTotalPercBillable':{},'txtDate2':{},'txtGrandTotalHours':{},'txtGF1GrossAmount':{},'txtGF2NonBillableHours3':{},'txtGF2NonBillableHours2':{},'txtGrandTotalCostAmount':{},'txtBillableHours2':{},'txtNonBillableHours3':{},'txtGrandTotalPercBillable3':{},'txtGF2GrossAmount2':{},'txtGF1NonBillableHours3':{},'txtGF1NonBillableHours2':{},'txtGF2GrossAmount':{},'txtGrandTotalNonBillableHours':{},'TextBox13':{'stringKey':34782,'text':'Hours'},'txtGrandTotalPercNonBillable3':{},'TextBox1':{'stringKey':34783,'text':'Billable'},'txtHeader2':{},'txtGrandTotalPercNonBillable':{},'Field6':{'stringKey':34780,'text':'Non Billable'},'TextBox9':{'stringKey':34782,'text':'Hours'},'txtGF2PercNonBillable':{},'txtGrandTotalNonBillableHours3':{},'txtGrossAmount3':{},'txtGF1CostAmount':{},'txtGF2PercBillable2':{},'txtBillableHours3':{},'txtGrandTotalBillableHours3':{},'txtGrandTotalBillableHours2':{},'txtGF1PercBillable3':{},'txtBillableHours':{},'txtGF2PercBillable3':{},'txtGrandTotalGrossAmount2':{},'txtGF1GrossAmount2':{},'txtGF2BillableHours':{}}")
    End Sub
End Class
End Namespace
