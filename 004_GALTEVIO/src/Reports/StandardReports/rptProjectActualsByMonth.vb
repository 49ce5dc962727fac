' Declares the fields of a section-based ActiveReports report whose columns are a project, a
' budget figure, twelve numbered month columns, a remaining figure and a billed figure. These
' columns repeat across one row set with a project box, one without it, three total sets and three
' GdTotal sets. The constructor runs InitializeComponent and then passes one literal string to
' loadLanguage; that string keys translation entries by text box names and three S_ keys. The
' public members (miStartingMonth, miLaborExpense, notToWrap, the group sections, txtGroupTitle
' and ds) let code outside this file set values on an instance once it is constructed.
Imports System.ComponentModel
Imports System.Drawing
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptProjectActualsByMonth
    Inherits ActiveReportBase

    ''' <summary>
    ''' Public, so a caller can assign it on a new instance; it starts at 1 when nothing else
    ''' assigns it.
    ''' </summary>
    Public miStartingMonth As Integer = 1
    ''' <summary>
    ''' Left without an initializer, so it holds the Visual Basic Integer default of 0 until
    ''' something assigns it.
    ''' </summary>
    Public miLaborExpense As Integer
    ''' <summary>
    ''' Left without an initializer, so it holds the Boolean default of False until something
    ''' assigns it.
    ''' </summary>
    Public notToWrap As Boolean


#Region "ActiveReports Designer generated code"
    ''' <summary>
    ''' The seven section fields follow the ActiveReports order of report header, page header, group
    ''' header, detail, group footer, page footer and report footer. WithEvents lets methods in this
    ''' partial class bind to their events through Handles clauses. Each is Nothing at declaration,
    ''' so reading its members before something assigns it raises NullReferenceException.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Public, unlike the other sections, so code outside the class can reach the group header
    ''' directly; changing it to Private would break any such outside access.
    ''' </summary>
    Public WithEvents GroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' The detail section stays Private, so only code inside this partial class can reach it.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Public for the same reason as GroupHeader, so the header and footer of the group are the two
    ''' sections open to outside code.
    ''' </summary>
    Public WithEvents GroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' The report's OLE DB data source is Public, so a caller can set its connection string and SQL
    ''' on an instance; it is Nothing until something assigns it.
    ''' </summary>
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' Heading labels: lblProject, lblBudget, lblMonth1 to lblMonth12, lblRemaining and lblBilled
    ''' give sixteen captions, one per column of the first text box set below.
    ''' </summary>
    Private lblProject As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblBudget As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Month labels are numbered by column position, 1 through 12, the same numbering used by every
    ''' txtMonth box below.
    ''' </summary>
    Private lblMonth1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth4 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth5 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth10 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth11 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblMonth12 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' lblRemaining and lblBilled close the heading set in the same order the text box sets use:
    ''' remaining before billed.
    ''' </summary>
    Private lblRemaining As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblBilled As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' txtGroupTitle is the only Public text box, so outside code can write the group title
    ''' straight into it.
    ''' </summary>
    Public txtGroupTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' First row set: project, budget, twelve months, remaining and billed, sixteen boxes matching
    ''' the sixteen heading labels one for one.
    ''' </summary>
    Private txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBudget As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemaining As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The _2 row set repeats the first set without a project box: fifteen boxes for budget, months
    ''' 1 to 12, remaining and billed. A column added to the first set needs a matching _2 box to
    ''' keep the two sets the same shape.
    ''' </summary>
    Private txtBudget_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemaining_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilled_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Line1 is the only line control declared in this class.
    ''' </summary>
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' First totals set: the same fifteen figure columns as the _2 row, in the same order, with
    ''' lblTotal declared after them as its caption.
    ''' </summary>
    Private txtBudgetTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemainingTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilledTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Caption label for the first totals set; each totals and GdTotal set ends with its own
    ''' caption label.
    ''' </summary>
    Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' The _2 totals set repeats the fifteen columns with lblTotal2 as its caption.
    ''' </summary>
    Private txtBudgetTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12Total_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemainingTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilledTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Caption for the _2 totals set; it is named lblTotal2 without an underscore, while the
    ''' GdTotal captions below use lblGdTotal_2 and lblGdTotal_3.
    ''' </summary>
    Private lblTotal2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' The _3 totals set is the third totals set of identical shape, captioned by lblTotal3. All
    ''' three totals sets have budget, twelve months, remaining and billed in that order.
    ''' </summary>
    Private txtBudgetTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12Total_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemainingTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilledTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Caption for the _3 totals set.
    ''' </summary>
    Private lblTotal3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' First GdTotal set: fifteen boxes in the same column order as the totals sets, captioned by
    ''' lblGdTotal.
    ''' </summary>
    Private txtBudgetGdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12GdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemainingGdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilledGdTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Caption for the first GdTotal set.
    ''' </summary>
    Private lblGdTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' The _2 GdTotal set repeats the fifteen columns, captioned by lblGdTotal_2.
    ''' </summary>
    Private txtBudgetGdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12GdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemainingGdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilledGdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Caption for the _2 GdTotal set.
    ''' </summary>
    Private lblGdTotal_2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' The _3 GdTotal set is the last of the six total-style sets. Each has fifteen boxes, so the
    ''' six sets hold ninety text boxes plus six caption labels.
    ''' </summary>
    Private txtBudgetGdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth1GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12GdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemainingGdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtBilledGdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Caption for the _3 GdTotal set; it ends the declarations, which hold no layout values such
    ''' as positions, sizes or fonts.
    ''' </summary>
    Private lblGdTotal_3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
#End Region

    ''' <summary>
    ''' The constructor runs InitializeComponent first and loadLanguage second, so the designer
    ''' setup has finished before the language string is handed over.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The single-quoted literal maps text box names of this class, and the keys S_36026,
        ' S_36027 and S_36028, to objects. Most of these objects are empty. txtProject and the
        ' three S_ keys hold an English 'text', 'DE', 'ES' and 'FR' values and a numeric
        ' 'stringKey'. For each S_ key the stringKey repeats its number; for example, S_36027 has
        ' stringKey 36027 and text 'Labor Total', while txtProject uses 34508. No lbl name appears
        ' as a key. Renaming a text box leaves its old key here unless this string is edited as
        ' well.
        loadLanguage("{'txtMonth3GdTotal':{},'txtMonth6_2':{},'txtMonth11Total_3':{},'txtMonth3GdTotal_3':{},'txtMonth6GdTotal_3':{},'txtBudget':{},'txtMonth9Total':{},'txtMonth7Total_3':{},'txtMonth10GdTotal_3':{},'txtMonth10GdTotal_2':{},'txtMonth10Total_3':{},'txtMonth6Total_2':{},'txtMonth8GdTotal':{},'txtMonth11GdTotal_2':{},'txtMonth11':{},'txtMonth3Total_3':{},'txtBudgetGdTotal_3':{},'txtMonth5Total_3':{},'txtMonth2GdTotal_2':{},'txtMonth12_2':{},'txtMonth7_2':{},'txtRemainingGdTotal_2':{},'txtMonth8Total':{},'txtMonth1_2':{},'txtMonth4GdTotal':{},'txtBudgetTotal_3':{},'txtMonth9GdTotal_2':{},'txtRemainingGdTotal':{},'S_36026':{'text':'Project Actuals By Month','DE':'Projekt-Istwerte nach Monat','stringKey':36026,'ES':'Proyectos reales por mes','FR':'Projets réels par mois'},'txtMonth7Total':{},'txtMonth12GdTotal_2':{},'txtMonth3Total_2':{},'txtMonth8GdTotal_3':{},'txtMonth4Total_2':{},'txtMonth10GdTotal':{},'txtMonth11GdTotal_3':{},'txtProject':{'FR':'Projet','stringKey':34508,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtMonth4Total':{},'txtMonth5Total':{},'txtRemaining':{},'txtMonth12GdTotal':{},'txtMonth2_2':{},'txtMonth4GdTotal_2':{},'txtMonth6Total':{},'txtMonth10_2':{},'txtMonth8_2':{},'txtMonth11_2':{},'txtMonth1Total_2':{},'txtMonth9Total_2':{},'txtBilledTotal_2':{},'txtBilledGdTotal_2':{},'txtMonth6GdTotal':{},'txtMonth3Total':{},'txtMonth1':{},'txtMonth3':{},'txtMonth2':{},'txtMonth5':{},'txtMonth4':{},'txtMonth7':{},'txtMonth6':{},'txtMonth9':{},'txtMonth3_2':{},'txtMonth1Total':{},'txtMonth9_2':{},'txtBudgetGdTotal':{},'txtBilledGdTotal':{},'txtMonth10':{},'txtRemaining_2':{},'txtMonth5GdTotal':{},'txtMonth12GdTotal_3':{},'txtMonth3GdTotal_2':{},'txtMonth4Total_3':{},'txtMonth2Total':{},'S_36028':{'text':'Labor Grand Total','DE':'Labor Grand Total','stringKey':36028,'ES':'Gran Total Laboral','FR':'Labor Grand Total'},'txtMonth2GdTotal_3':{},'txtMonth11Total_2':{},'txtMonth12Total_2':{},'txtMonth11GdTotal':{},'txtMonth11Total':{},'txtMonth6Total_3':{},'txtBilledGdTotal_3':{},'txtMonth2Total_2':{},'txtMonth9GdTotal_3':{},'txtMonth12':{},'txtRemainingTotal_3':{},'txtMonth7GdTotal_2':{},'txtMonth4_2':{},'txtMonth7GdTotal_3':{},'txtMonth7Total_2':{},'txtMonth9GdTotal':{},'txtMonth1Total_3':{},'txtMonth9Total_3':{},'txtMonth10Total':{},'txtBudgetTotal':{},'txtMonth8Total_2':{},'txtMonth1GdTotal':{},'txtMonth5GdTotal_2':{},'txtMonth8GdTotal_2':{},'txtMonth8Total_3':{},'txtMonth1GdTotal_3':{},'txtMonth4GdTotal_3':{},'txtMonth8':{},'txtMonth7GdTotal':{},'txtMonth1GdTotal_2':{},'txtMonth10Total_2':{},'txtMonth2GdTotal':{},'txtBudget_2':{},'txtMonth5_2':{},'txtRemainingGdTotal_3':{},'txtBudgetTotal_2':{},'txtBilledTotal':{},'txtBilled':{},'txtBudgetGdTotal_2':{},'txtMonth2Total_3':{},'txtMonth5Total_2':{},'txtGroupTitle':{},'txtMonth5GdTotal_3':{},'txtMonth6GdTotal_2':{},'txtBilled_2':{},'txtBilledTotal_3':{},'txtRemainingTotal_2':{},'txtRemainingTotal':{},'S_36027':{'text':'Labor Total','DE':'Arbeitsmenge Insgesamt','stringKey':36027,'ES':'Total de mano de obra','FR':'Total de main-d’œuvre'},'txtMonth12Total':{},'txtMonth12Total_3':{}}")
    End Sub

End Class
End Namespace
