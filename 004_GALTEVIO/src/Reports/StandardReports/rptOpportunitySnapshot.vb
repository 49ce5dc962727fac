' Builds a landscape snapshot of one opportunity: the bound fields fill the detail section, and
' the code adds computed boxes and four subreports. The caller sets LeadKey, UserKey, FolderKeys,
' Scope and ViewOtherActivitiesRight before the report runs. ReportStart fires first, setting the
' title and turning Scope into ActivityFilter. For each detail record, Detail1_Format then works
' out the address, percentages, VALLELOR and forecast. It runs the people, activity, stage and
' level queries through the shared DAL d, and each result lands in dv before it is handed to a new
' subreport instance. ActivityFilter and FolderKeys are shared fields that Detail1_Format extends
' in place rather than rebuilding.
Imports GALTEVIO.Reports.Framework
Namespace Reports.StandardReports
''' <summary>
''' Landscape snapshot of one opportunity. The detail section prints its fields and then attaches
''' the people, activity, stage and level subreports built in Detail1_Format.
''' </summary>
Public Class rptOpportunitySnapshot
    Inherits ActiveReportBase

    ''' <summary>
    ''' The public fields are set by the caller before the report runs. LeadKey selects the
    ''' opportunity for every subreport query.
    ''' </summary>
    Public LeadKey As Long
    ''' <summary>
    ''' Gates the activity history query. When False, sptActivityGetHistoryByLead is never run and
    ''' the activity slot stays empty.
    ''' </summary>
    Public ViewOtherActivitiesRight As Boolean = False
    Public UseActivityFolders As Boolean = False
    ''' <summary>
    ''' Comma-separated folder keys, used inside an IN list in the activity row filter.
    ''' </summary>
    Public FolderKeys As String
    ''' <summary>
    ''' Compared with AssignedUserKey in the activity row filter. Private activities print only when
    ''' they are assigned to this key.
    ''' </summary>
    Public UserKey As Long
    ''' <summary>
    ''' Chooses the activity time window in ReportStart.
    ''' </summary>
    Public Scope As Byte
    ''' <summary>
    ''' One DAL instance holds the parameter list for every query in Detail1_Format. Each query must
    ''' call RemoveParameters first, or the previous query's parameters would still be attached.
    ''' </summary>
    Dim d As New GALTEVIO.Framework.DAL
    ''' <summary>
    ''' Reassigned by every query in Detail1_Format. Each subreport is given whatever view dv holds
    ''' at that point, before the next query replaces the variable.
    ''' </summary>
    Dim dv As DataView
    ''' <summary>
    ''' Starts empty and is set once in ReportStart. Detail1_Format appends " AND " to it, so its
    ''' value depends on both methods and their order.
    ''' </summary>
    Dim ActivityFilter As String = ""

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' InitializeComponent must run first, because loadLanguage matches its entries to controls
    ''' such as txtSubject by name. Each entry carries a stringKey and per-language texts.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        loadLanguage("{'txtDateAdded':{'FR':'DateAdded','stringKey':34443,'text':'DateAdded','ES':'DateAdded','DE':'DateAdded'},'txtEstCloseDate':{'FR':'EstCloseDate (EstCloseDate)','stringKey':34444,'text':'EstCloseDate','ES':'EstCloseDate','DE':'EstCloseDate'},'txtContactName':{'FR':'Contactname','stringKey':34447,'text':'ContactName','ES':'Contactname','DE':'Contactname'},'txtProbability':{'FR':'Probabilité','stringKey':34448,'text':'Probability','ES':'Probabilidad','DE':'Wahrscheinlichkeit'},'txtSubject':{'FR':'Objet','stringKey':34449,'text':'Subject','ES':'Asunto','DE':'Betreff'},'txtCompanyAddress':{'FR':'SociétéAddress','stringKey':34450,'text':'CompanyAddress','ES':'CompanyAddress','DE':'CompanyAddress'},'txtOutsideCostsGross':{'FR':'OutsideCostsGross','stringKey':34451,'text':'OutsideCostsGross','ES':'OutsideCostsGross','DE':'OutsideCostsGross'},'txtSaleAmount':{'FR':'SaleAmount','stringKey':34452,'text':'SaleAmount','ES':'SaleAmount','DE':'SaleAmount'},'UserPhone':{'FR':'UtilisateurPhone','stringKey':34453,'text':'UserPhone','ES':'UserPhone','DE':'UserPhone'},'txtForecastedRevenue':{'FR':'PrévisionsRevenue','stringKey':34464,'text':'ForecastedRevenue','ES':'ForecastedRevenue','DE':'ForecastedRevenue'},'txtUserCell':{'FR':'UserCell','stringKey':34466,'text':'UserCell','ES':'UserCell','DE':'UserCell'},'txtMediaGross':{'FR':'MediaGross (en)','stringKey':34455,'text':'MediaGross','ES':'MediaGross','DE':'MediaGross'},'txtAcountManager':{'FR':'AccountManager (en anglais)','stringKey':34456,'text':'AccountManager','ES':'AccountManager','DE':'AccountManager'},'txtComments':{'FR':'Commentaires','stringKey':34457,'text':'Comments','ES':'Comentarios','DE':'Kommentare'},'txtVALLELOR':{'FR':'VALLELOR (VALLELOR)','stringKey':34458,'text':'VALLELOR','ES':'Vallelor','DE':'Vallelor'},'txtOutsideCostsPerc':{'FR':'OutsideCostsPerc','stringKey':34454,'text':'OutsideCostsPerc','ES':'OutsideCostsPerc','DE':'OutsideCostsPerc'},'txtOCGMargin':{'FR':'OCGMargin','stringKey':34463,'text':'OCGMargin','ES':'OCGMargin','DE':'OCGMargin'},'S_36022':{'text':'Opportunity Snapshot','DE':'Opportunity-Snapshot','stringKey':36022,'ES':'Instantánea de oportunidad','FR':'Instantané d’opportunité'},'txtPhone':{'FR':'Téléphone','stringKey':34461,'text':'Phone','ES':'Teléfono','DE':'Telefon'},'txtLeadStatusName':{'FR':'LeadStatusName (en)','stringKey':34465,'text':'LeadStatusName','ES':'LeadStatusName','DE':'LeadStatusName'},'txtWebSite':{'FR':'site internet','stringKey':34462,'text':'WebSite','ES':'Sitio web','DE':'Website'},'txtMAMargin':{'FR':'MAMargin (EN)','stringKey':34446,'text':'MAMargin','ES':'MAMargin','DE':'MAMargin'},'txtProjectTypeName':{'FR':'ProjectTypeName','stringKey':34460,'text':'ProjectTypeName','ES':'ProjectTypeName','DE':'ProjectTypeName'},'txtMediaPerc':{'FR':'MediaPerc (en)','stringKey':34445,'text':'MediaPerc','ES':'MediaPerc','DE':'MediaPerc'},'txtLeadStageName':{'FR':'LeadStageName (en)','stringKey':34459,'text':'LeadStageName','ES':'LeadStageName','DE':'LeadStageName'},'txtCompanyName':{'FR':'Companyname','stringKey':34467,'text':'CompanyName','ES':'Companyname','DE':'Companyname'}}")

    End Sub

    ''' <summary>
    ''' No extra resources are released here. Both the disposing and finalizer paths go straight to
    ''' the base class.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Friend WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtCompanyAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtPhone As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtUserCell As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents UserPhone As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtAcountManager As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtProjectTypeName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtDateAdded As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtWebSite As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtProbability As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label14 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label15 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtLeadStatusName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label16 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtEstCloseDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label17 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtLeadStageName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtSaleAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtOutsideCostsGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label21 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtMediaGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label22 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label23 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtForecastedRevenue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtMediaPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtOutsideCostsPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtMAMargin As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtOCGMargin As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents subPeopleInvolved As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents subActivityHistory As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents subStageHistory As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents subLevelHistory As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptOpportunitySnapshot))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCompanyAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtPhone = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUserCell = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.UserPhone = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAcountManager = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProjectTypeName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDateAdded = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWebSite = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProbability = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label15 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtLeadStatusName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label16 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtEstCloseDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label17 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtLeadStageName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtSaleAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtOutsideCostsGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtMediaGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtForecastedRevenue = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMediaPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOutsideCostsPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMAMargin = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOCGMargin = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.subPeopleInvolved = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.subActivityHistory = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.subStageHistory = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.subLevelHistory = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPhone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserCell, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserPhone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcountManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectTypeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDateAdded, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWebSite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProbability, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLeadStatusName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstCloseDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLeadStageName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSaleAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOutsideCostsGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMediaGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtForecastedRevenue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMediaPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOutsideCostsPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMAMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOCGMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.01041667!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label4, Me.txtCompanyName, Me.txtCompanyAddress, Me.Label5, Me.txtPhone, Me.Label7, Me.Label6, Me.Label8, Me.txtContactName, Me.txtUserCell, Me.UserPhone, Me.Label9, Me.Label10, Me.Label11, Me.Label12, Me.txtSubject, Me.txtAcountManager, Me.txtProjectTypeName, Me.txtDateAdded, Me.txtWebSite, Me.txtProbability, Me.Label14, Me.txtComments, Me.Label15, Me.txtLeadStatusName, Me.Label16, Me.txtEstCloseDate, Me.Label17, Me.txtLeadStageName, Me.Label18, Me.txtSaleAmount, Me.Label20, Me.txtOutsideCostsGross, Me.Label21, Me.txtMediaGross, Me.Label22, Me.txtVALLELOR, Me.Label23, Me.txtForecastedRevenue, Me.txtMediaPerc, Me.txtOutsideCostsPerc, Me.txtMAMargin, Me.txtOCGMargin, Me.Label13, Me.subPeopleInvolved, Me.subActivityHistory, Me.subStageHistory, Me.subLevelHistory})
        Me.Detail1.Height = 3.1875!
        Me.Detail1.Name = "Detail1"
        '
        'Label1
        '
        Me.Label1.Border.BottomColor = System.Drawing.Color.Black
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.LeftColor = System.Drawing.Color.Black
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.RightColor = System.Drawing.Color.Black
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.TopColor = System.Drawing.Color.Black
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "color: White; font-weight: bold; background-color: Black; "
        Me.Label1.Text = "Opportunity Information"
        Me.Label1.Top = 0.875!
        Me.Label1.Width = 10.0!
        '
        'Label4
        '
        Me.Label4.Border.BottomColor = System.Drawing.Color.Black
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.LeftColor = System.Drawing.Color.Black
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.RightColor = System.Drawing.Color.Black
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.TopColor = System.Drawing.Color.Black
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.5625!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "text-align: right; font-size: 8pt; "
        Me.Label4.Tag = "detail"
        Me.Label4.Text = "Company"
        Me.Label4.Top = 0.0625!
        Me.Label4.Width = 1.0!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.RightColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.TopColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.DataField = "CompanyName"
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 1.625!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 8pt; "
        Me.txtCompanyName.Tag = "detail"
        Me.txtCompanyName.Text = "CompanyName"
        Me.txtCompanyName.Top = 0.0625!
        Me.txtCompanyName.Width = 1.8125!
        '
        'txtCompanyAddress
        '
        Me.txtCompanyAddress.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCompanyAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyAddress.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCompanyAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyAddress.Border.RightColor = System.Drawing.Color.Black
        Me.txtCompanyAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyAddress.Border.TopColor = System.Drawing.Color.Black
        Me.txtCompanyAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyAddress.Height = 0.1875!
        Me.txtCompanyAddress.Left = 1.625!
        Me.txtCompanyAddress.Name = "txtCompanyAddress"
        Me.txtCompanyAddress.Style = "font-size: 8pt; "
        Me.txtCompanyAddress.Tag = "detail"
        Me.txtCompanyAddress.Text = "CompanyAddress"
        Me.txtCompanyAddress.Top = 0.25!
        Me.txtCompanyAddress.Width = 1.8125!
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.Black
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.LeftColor = System.Drawing.Color.Black
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.RightColor = System.Drawing.Color.Black
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.TopColor = System.Drawing.Color.Black
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.5625!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "text-align: right; font-size: 8pt; "
        Me.Label5.Tag = "detail"
        Me.Label5.Text = "Main Phone"
        Me.Label5.Top = 0.4375!
        Me.Label5.Width = 1.0!
        '
        'txtPhone
        '
        Me.txtPhone.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPhone.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPhone.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPhone.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPhone.Border.RightColor = System.Drawing.Color.Black
        Me.txtPhone.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPhone.Border.TopColor = System.Drawing.Color.Black
        Me.txtPhone.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPhone.DataField = "Phone"
        Me.txtPhone.Height = 0.1875!
        Me.txtPhone.Left = 1.625!
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.Style = "font-size: 8pt; "
        Me.txtPhone.Tag = "detail"
        Me.txtPhone.Text = "Phone"
        Me.txtPhone.Top = 0.4375!
        Me.txtPhone.Width = 1.8125!
        '
        'Label7
        '
        Me.Label7.Border.BottomColor = System.Drawing.Color.Black
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Border.LeftColor = System.Drawing.Color.Black
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Border.RightColor = System.Drawing.Color.Black
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Border.TopColor = System.Drawing.Color.Black
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label7.Height = 0.1875!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 3.5625!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "text-align: right; font-size: 8pt; "
        Me.Label7.Tag = "detail"
        Me.Label7.Text = "Cell Phone"
        Me.Label7.Top = 0.25!
        Me.Label7.Width = 0.875!
        '
        'Label6
        '
        Me.Label6.Border.BottomColor = System.Drawing.Color.Black
        Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.LeftColor = System.Drawing.Color.Black
        Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.RightColor = System.Drawing.Color.Black
        Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.TopColor = System.Drawing.Color.Black
        Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Height = 0.1875!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 3.5625!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "text-align: right; font-size: 8pt; "
        Me.Label6.Tag = "detail"
        Me.Label6.Text = "Primary Contact"
        Me.Label6.Top = 0.0625!
        Me.Label6.Width = 0.875!
        '
        'Label8
        '
        Me.Label8.Border.BottomColor = System.Drawing.Color.Black
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.LeftColor = System.Drawing.Color.Black
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.RightColor = System.Drawing.Color.Black
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.TopColor = System.Drawing.Color.Black
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 3.5625!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "text-align: right; font-size: 8pt; "
        Me.Label8.Tag = "detail"
        Me.Label8.Text = "Contact Phone"
        Me.Label8.Top = 0.4375!
        Me.Label8.Width = 0.875!
        '
        'txtContactName
        '
        Me.txtContactName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtContactName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtContactName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactName.Border.RightColor = System.Drawing.Color.Black
        Me.txtContactName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactName.Border.TopColor = System.Drawing.Color.Black
        Me.txtContactName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtContactName.DataField = "ContactName"
        Me.txtContactName.Height = 0.1875!
        Me.txtContactName.Left = 4.5!
        Me.txtContactName.Name = "txtContactName"
        Me.txtContactName.Style = "font-size: 8pt; "
        Me.txtContactName.Tag = "detail"
        Me.txtContactName.Text = "ContactName"
        Me.txtContactName.Top = 0.0625!
        Me.txtContactName.Width = 1.5625!
        '
        'txtUserCell
        '
        Me.txtUserCell.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUserCell.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUserCell.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUserCell.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUserCell.Border.RightColor = System.Drawing.Color.Black
        Me.txtUserCell.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUserCell.Border.TopColor = System.Drawing.Color.Black
        Me.txtUserCell.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUserCell.DataField = "UserCell"
        Me.txtUserCell.Height = 0.1875!
        Me.txtUserCell.Left = 4.5!
        Me.txtUserCell.Name = "txtUserCell"
        Me.txtUserCell.Style = "font-size: 8pt; "
        Me.txtUserCell.Tag = "detail"
        Me.txtUserCell.Text = "UserCell"
        Me.txtUserCell.Top = 0.25!
        Me.txtUserCell.Width = 1.5625!
        '
        'UserPhone
        '
        Me.UserPhone.Border.BottomColor = System.Drawing.Color.Black
        Me.UserPhone.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.UserPhone.Border.LeftColor = System.Drawing.Color.Black
        Me.UserPhone.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.UserPhone.Border.RightColor = System.Drawing.Color.Black
        Me.UserPhone.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.UserPhone.Border.TopColor = System.Drawing.Color.Black
        Me.UserPhone.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.UserPhone.DataField = "UserPhone"
        Me.UserPhone.Height = 0.1875!
        Me.UserPhone.Left = 4.5!
        Me.UserPhone.Name = "UserPhone"
        Me.UserPhone.Style = "font-size: 8pt; "
        Me.UserPhone.Tag = "detail"
        Me.UserPhone.Text = "UserPhone"
        Me.UserPhone.Top = 0.4375!
        Me.UserPhone.Width = 1.5625!
        '
        'Label9
        '
        Me.Label9.Border.BottomColor = System.Drawing.Color.Black
        Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.LeftColor = System.Drawing.Color.Black
        Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.RightColor = System.Drawing.Color.Black
        Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.TopColor = System.Drawing.Color.Black
        Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 6.1875!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "text-align: right; font-size: 8pt; "
        Me.Label9.Tag = "detail"
        Me.Label9.Text = "Opportunity Name"
        Me.Label9.Top = 0.0625!
        Me.Label9.Width = 1.375!
        '
        'Label10
        '
        Me.Label10.Border.BottomColor = System.Drawing.Color.Black
        Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Border.LeftColor = System.Drawing.Color.Black
        Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Border.RightColor = System.Drawing.Color.Black
        Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Border.TopColor = System.Drawing.Color.Black
        Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label10.Height = 0.1875!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 6.1875!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "text-align: right; font-size: 8pt; "
        Me.Label10.Tag = "detail"
        Me.Label10.Text = "Account Manager"
        Me.Label10.Top = 0.25!
        Me.Label10.Width = 1.375!
        '
        'Label11
        '
        Me.Label11.Border.BottomColor = System.Drawing.Color.Black
        Me.Label11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label11.Border.LeftColor = System.Drawing.Color.Black
        Me.Label11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label11.Border.RightColor = System.Drawing.Color.Black
        Me.Label11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label11.Border.TopColor = System.Drawing.Color.Black
        Me.Label11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label11.Height = 0.1875!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 6.1875!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "text-align: right; font-size: 8pt; "
        Me.Label11.Tag = "detail"
        Me.Label11.Text = "Project Type"
        Me.Label11.Top = 0.4375!
        Me.Label11.Width = 1.375!
        '
        'Label12
        '
        Me.Label12.Border.BottomColor = System.Drawing.Color.Black
        Me.Label12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label12.Border.LeftColor = System.Drawing.Color.Black
        Me.Label12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label12.Border.RightColor = System.Drawing.Color.Black
        Me.Label12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label12.Border.TopColor = System.Drawing.Color.Black
        Me.Label12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label12.Height = 0.1875!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 6.1875!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "text-align: right; font-size: 8pt; "
        Me.Label12.Tag = "detail"
        Me.Label12.Text = "Date Created"
        Me.Label12.Top = 0.625!
        Me.Label12.Width = 1.375!
        '
        'txtSubject
        '
        Me.txtSubject.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.DataField = "Subject"
        Me.txtSubject.Height = 0.1875!
        Me.txtSubject.Left = 7.625!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "font-size: 8pt; "
        Me.txtSubject.Tag = "detail"
        Me.txtSubject.Text = "Subject"
        Me.txtSubject.Top = 0.0625!
        Me.txtSubject.Width = 2.25!
        '
        'txtAcountManager
        '
        Me.txtAcountManager.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAcountManager.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAcountManager.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAcountManager.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAcountManager.Border.RightColor = System.Drawing.Color.Black
        Me.txtAcountManager.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAcountManager.Border.TopColor = System.Drawing.Color.Black
        Me.txtAcountManager.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAcountManager.DataField = "AccountManager"
        Me.txtAcountManager.Height = 0.1875!
        Me.txtAcountManager.Left = 7.625!
        Me.txtAcountManager.Name = "txtAcountManager"
        Me.txtAcountManager.Style = "font-size: 8pt; "
        Me.txtAcountManager.Tag = "detail"
        Me.txtAcountManager.Text = "AccountManager"
        Me.txtAcountManager.Top = 0.25!
        Me.txtAcountManager.Width = 2.25!
        '
        'txtProjectTypeName
        '
        Me.txtProjectTypeName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtProjectTypeName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectTypeName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProjectTypeName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectTypeName.Border.RightColor = System.Drawing.Color.Black
        Me.txtProjectTypeName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectTypeName.Border.TopColor = System.Drawing.Color.Black
        Me.txtProjectTypeName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectTypeName.DataField = "ProjectTypeName"
        Me.txtProjectTypeName.Height = 0.1875!
        Me.txtProjectTypeName.Left = 7.625!
        Me.txtProjectTypeName.Name = "txtProjectTypeName"
        Me.txtProjectTypeName.Style = "font-size: 8pt; "
        Me.txtProjectTypeName.Tag = "detail"
        Me.txtProjectTypeName.Text = "ProjectTypeName"
        Me.txtProjectTypeName.Top = 0.4375!
        Me.txtProjectTypeName.Width = 2.25!
        '
        'txtDateAdded
        '
        Me.txtDateAdded.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDateAdded.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDateAdded.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDateAdded.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDateAdded.Border.RightColor = System.Drawing.Color.Black
        Me.txtDateAdded.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDateAdded.Border.TopColor = System.Drawing.Color.Black
        Me.txtDateAdded.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDateAdded.DataField = "DateAdded"
        Me.txtDateAdded.Height = 0.1875!
        Me.txtDateAdded.Left = 7.625!
        Me.txtDateAdded.Name = "txtDateAdded"
        Me.txtDateAdded.Style = "font-size: 8pt; "
        Me.txtDateAdded.Tag = "detail"
        Me.txtDateAdded.Text = "DateAdded"
        Me.txtDateAdded.Top = 0.625!
        Me.txtDateAdded.Width = 2.25!
        '
        'txtWebSite
        '
        Me.txtWebSite.Border.BottomColor = System.Drawing.Color.Black
        Me.txtWebSite.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWebSite.Border.LeftColor = System.Drawing.Color.Black
        Me.txtWebSite.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWebSite.Border.RightColor = System.Drawing.Color.Black
        Me.txtWebSite.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWebSite.Border.TopColor = System.Drawing.Color.Black
        Me.txtWebSite.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWebSite.DataField = "WebSite"
        Me.txtWebSite.Height = 0.1875!
        Me.txtWebSite.Left = 1.625!
        Me.txtWebSite.Name = "txtWebSite"
        Me.txtWebSite.Style = "font-size: 8pt; "
        Me.txtWebSite.Tag = "detail"
        Me.txtWebSite.Text = "WebSite"
        Me.txtWebSite.Top = 0.625!
        Me.txtWebSite.Width = 4.4375!
        '
        'txtProbability
        '
        Me.txtProbability.Border.BottomColor = System.Drawing.Color.Black
        Me.txtProbability.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProbability.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProbability.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProbability.Border.RightColor = System.Drawing.Color.Black
        Me.txtProbability.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProbability.Border.TopColor = System.Drawing.Color.Black
        Me.txtProbability.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProbability.DataField = "Probability"
        Me.txtProbability.Height = 0.1875!
        Me.txtProbability.Left = 3.5!
        Me.txtProbability.Name = "txtProbability"
        Me.txtProbability.Style = "font-size: 8pt; "
        Me.txtProbability.Tag = "detail"
        Me.txtProbability.Text = "Probability"
        Me.txtProbability.Top = 2.625!
        Me.txtProbability.Width = 1.625!
        '
        'Label14
        '
        Me.Label14.Border.BottomColor = System.Drawing.Color.Black
        Me.Label14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label14.Border.LeftColor = System.Drawing.Color.Black
        Me.Label14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label14.Border.RightColor = System.Drawing.Color.Black
        Me.Label14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label14.Border.TopColor = System.Drawing.Color.Black
        Me.Label14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label14.Height = 0.1875!
        Me.Label14.HyperLink = Nothing
        Me.Label14.Left = 0.125!
        Me.Label14.Name = "Label14"
        Me.Label14.Style = "text-align: right; font-size: 8pt; "
        Me.Label14.Tag = "detail"
        Me.Label14.Text = "Description"
        Me.Label14.Top = 1.125!
        Me.Label14.Width = 1.4375!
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
        Me.txtComments.DataField = "Comments"
        Me.txtComments.Height = 0.1875!
        Me.txtComments.Left = 1.625!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 8pt; "
        Me.txtComments.Tag = "detail"
        Me.txtComments.Text = "Comments"
        Me.txtComments.Top = 1.125!
        Me.txtComments.Width = 8.25!
        '
        'Label15
        '
        Me.Label15.Border.BottomColor = System.Drawing.Color.Black
        Me.Label15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label15.Border.LeftColor = System.Drawing.Color.Black
        Me.Label15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label15.Border.RightColor = System.Drawing.Color.Black
        Me.Label15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label15.Border.TopColor = System.Drawing.Color.Black
        Me.Label15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label15.Height = 0.1875!
        Me.Label15.HyperLink = Nothing
        Me.Label15.Left = 0.125!
        Me.Label15.Name = "Label15"
        Me.Label15.Style = "text-align: right; font-size: 8pt; "
        Me.Label15.Tag = "detail"
        Me.Label15.Text = "Status"
        Me.Label15.Top = 1.3125!
        Me.Label15.Width = 1.4375!
        '
        'txtLeadStatusName
        '
        Me.txtLeadStatusName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtLeadStatusName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStatusName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtLeadStatusName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStatusName.Border.RightColor = System.Drawing.Color.Black
        Me.txtLeadStatusName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStatusName.Border.TopColor = System.Drawing.Color.Black
        Me.txtLeadStatusName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStatusName.DataField = "LeadStatusName"
        Me.txtLeadStatusName.Height = 0.1875!
        Me.txtLeadStatusName.Left = 1.625!
        Me.txtLeadStatusName.Name = "txtLeadStatusName"
        Me.txtLeadStatusName.Style = "font-size: 8pt; "
        Me.txtLeadStatusName.Tag = "detail"
        Me.txtLeadStatusName.Text = "LeadStatusName"
        Me.txtLeadStatusName.Top = 1.3125!
        Me.txtLeadStatusName.Width = 1.6875!
        '
        'Label16
        '
        Me.Label16.Border.BottomColor = System.Drawing.Color.Black
        Me.Label16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label16.Border.LeftColor = System.Drawing.Color.Black
        Me.Label16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label16.Border.RightColor = System.Drawing.Color.Black
        Me.Label16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label16.Border.TopColor = System.Drawing.Color.Black
        Me.Label16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label16.Height = 0.1875!
        Me.Label16.HyperLink = Nothing
        Me.Label16.Left = 0.125!
        Me.Label16.Name = "Label16"
        Me.Label16.Style = "text-align: right; font-size: 8pt; "
        Me.Label16.Tag = "detail"
        Me.Label16.Text = "Forecasted Close Date"
        Me.Label16.Top = 1.5!
        Me.Label16.Width = 1.4375!
        '
        'txtEstCloseDate
        '
        Me.txtEstCloseDate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstCloseDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstCloseDate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstCloseDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstCloseDate.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstCloseDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstCloseDate.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstCloseDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstCloseDate.DataField = "EstCloseDate"
        Me.txtEstCloseDate.Height = 0.1875!
        Me.txtEstCloseDate.Left = 1.625!
        Me.txtEstCloseDate.Name = "txtEstCloseDate"
        Me.txtEstCloseDate.Style = "font-size: 8pt; "
        Me.txtEstCloseDate.Tag = "detail"
        Me.txtEstCloseDate.Text = "EstCloseDate"
        Me.txtEstCloseDate.Top = 1.5!
        Me.txtEstCloseDate.Width = 1.6875!
        '
        'Label17
        '
        Me.Label17.Border.BottomColor = System.Drawing.Color.Black
        Me.Label17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label17.Border.LeftColor = System.Drawing.Color.Black
        Me.Label17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label17.Border.RightColor = System.Drawing.Color.Black
        Me.Label17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label17.Border.TopColor = System.Drawing.Color.Black
        Me.Label17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label17.Height = 0.1875!
        Me.Label17.HyperLink = Nothing
        Me.Label17.Left = 0.125!
        Me.Label17.Name = "Label17"
        Me.Label17.Style = "text-align: right; font-size: 8pt; "
        Me.Label17.Tag = "detail"
        Me.Label17.Text = "Current Stage"
        Me.Label17.Top = 1.6875!
        Me.Label17.Width = 1.4375!
        '
        'txtLeadStageName
        '
        Me.txtLeadStageName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtLeadStageName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStageName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtLeadStageName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStageName.Border.RightColor = System.Drawing.Color.Black
        Me.txtLeadStageName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStageName.Border.TopColor = System.Drawing.Color.Black
        Me.txtLeadStageName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLeadStageName.DataField = "LeadStageName"
        Me.txtLeadStageName.Height = 0.1875!
        Me.txtLeadStageName.Left = 1.625!
        Me.txtLeadStageName.Name = "txtLeadStageName"
        Me.txtLeadStageName.Style = "font-size: 8pt; "
        Me.txtLeadStageName.Tag = "detail"
        Me.txtLeadStageName.Text = "LeadStageName"
        Me.txtLeadStageName.Top = 1.6875!
        Me.txtLeadStageName.Width = 1.6875!
        '
        'Label18
        '
        Me.Label18.Border.BottomColor = System.Drawing.Color.Black
        Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.LeftColor = System.Drawing.Color.Black
        Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.RightColor = System.Drawing.Color.Black
        Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.TopColor = System.Drawing.Color.Black
        Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Height = 0.1875!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 0.125!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label18.Tag = "detail"
        Me.Label18.Text = "Opportunity Amount"
        Me.Label18.Top = 1.875!
        Me.Label18.Width = 1.4375!
        '
        'txtSaleAmount
        '
        Me.txtSaleAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSaleAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSaleAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSaleAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSaleAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtSaleAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSaleAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtSaleAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSaleAmount.DataField = "SaleAmount"
        Me.txtSaleAmount.Height = 0.1875!
        Me.txtSaleAmount.Left = 1.625!
        Me.txtSaleAmount.Name = "txtSaleAmount"
        Me.txtSaleAmount.OutputFormat = resources.GetString("txtSaleAmount.OutputFormat")
        Me.txtSaleAmount.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSaleAmount.Tag = "detail"
        Me.txtSaleAmount.Text = "SaleAmount"
        Me.txtSaleAmount.Top = 1.875!
        Me.txtSaleAmount.Width = 1.6875!
        '
        'Label20
        '
        Me.Label20.Border.BottomColor = System.Drawing.Color.Black
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.LeftColor = System.Drawing.Color.Black
        Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.RightColor = System.Drawing.Color.Black
        Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.TopColor = System.Drawing.Color.Black
        Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Height = 0.1875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 0.125!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "text-align: right; font-size: 8pt; "
        Me.Label20.Tag = "detail"
        Me.Label20.Text = "Production Amount"
        Me.Label20.Top = 2.0625!
        Me.Label20.Width = 1.4375!
        '
        'txtOutsideCostsGross
        '
        Me.txtOutsideCostsGross.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOutsideCostsGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsGross.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOutsideCostsGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsGross.Border.RightColor = System.Drawing.Color.Black
        Me.txtOutsideCostsGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsGross.Border.TopColor = System.Drawing.Color.Black
        Me.txtOutsideCostsGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsGross.DataField = "OutsideCostsGross"
        Me.txtOutsideCostsGross.Height = 0.1875!
        Me.txtOutsideCostsGross.Left = 1.625!
        Me.txtOutsideCostsGross.Name = "txtOutsideCostsGross"
        Me.txtOutsideCostsGross.OutputFormat = resources.GetString("txtOutsideCostsGross.OutputFormat")
        Me.txtOutsideCostsGross.Style = "font-size: 8pt; "
        Me.txtOutsideCostsGross.Tag = "detail"
        Me.txtOutsideCostsGross.Text = "OutsideCostsGross"
        Me.txtOutsideCostsGross.Top = 2.0625!
        Me.txtOutsideCostsGross.Width = 1.6875!
        '
        'Label21
        '
        Me.Label21.Border.BottomColor = System.Drawing.Color.Black
        Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label21.Border.LeftColor = System.Drawing.Color.Black
        Me.Label21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label21.Border.RightColor = System.Drawing.Color.Black
        Me.Label21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label21.Border.TopColor = System.Drawing.Color.Black
        Me.Label21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label21.Height = 0.1875!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 0.125!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "text-align: right; font-size: 8pt; "
        Me.Label21.Tag = "detail"
        Me.Label21.Text = "Media Amount"
        Me.Label21.Top = 2.25!
        Me.Label21.Width = 1.4375!
        '
        'txtMediaGross
        '
        Me.txtMediaGross.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMediaGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaGross.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMediaGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaGross.Border.RightColor = System.Drawing.Color.Black
        Me.txtMediaGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaGross.Border.TopColor = System.Drawing.Color.Black
        Me.txtMediaGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaGross.DataField = "MediaGross"
        Me.txtMediaGross.Height = 0.1875!
        Me.txtMediaGross.Left = 1.625!
        Me.txtMediaGross.Name = "txtMediaGross"
        Me.txtMediaGross.OutputFormat = resources.GetString("txtMediaGross.OutputFormat")
        Me.txtMediaGross.Style = "font-size: 8pt; "
        Me.txtMediaGross.Tag = "detail"
        Me.txtMediaGross.Text = "MediaGross"
        Me.txtMediaGross.Top = 2.25!
        Me.txtMediaGross.Width = 1.6875!
        '
        'Label22
        '
        Me.Label22.Border.BottomColor = System.Drawing.Color.Black
        Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label22.Border.LeftColor = System.Drawing.Color.Black
        Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label22.Border.RightColor = System.Drawing.Color.Black
        Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label22.Border.TopColor = System.Drawing.Color.Black
        Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label22.Height = 0.1875!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 0.125!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label22.Tag = "detail"
        Me.Label22.Text = "Agency Gross Income"
        Me.Label22.Top = 2.4375!
        Me.Label22.Width = 1.4375!
        '
        'txtVALLELOR
        '
        Me.txtVALLELOR.Border.BottomColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Border.LeftColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Border.RightColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Border.TopColor = System.Drawing.Color.Black
        Me.txtVALLELOR.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVALLELOR.Height = 0.1875!
        Me.txtVALLELOR.Left = 1.625!
        Me.txtVALLELOR.Name = "txtVALLELOR"
        Me.txtVALLELOR.OutputFormat = resources.GetString("txtVALLELOR.OutputFormat")
        Me.txtVALLELOR.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtVALLELOR.Tag = "detail"
        Me.txtVALLELOR.Text = "VALLELOR"
        Me.txtVALLELOR.Top = 2.4375!
        Me.txtVALLELOR.Width = 1.6875!
        '
        'Label23
        '
        Me.Label23.Border.BottomColor = System.Drawing.Color.Black
        Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label23.Border.LeftColor = System.Drawing.Color.Black
        Me.Label23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label23.Border.RightColor = System.Drawing.Color.Black
        Me.Label23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label23.Border.TopColor = System.Drawing.Color.Black
        Me.Label23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label23.Height = 0.1875!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 0.125!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "text-align: right; font-size: 8pt; "
        Me.Label23.Tag = "detail"
        Me.Label23.Text = "Forecasted Revenue"
        Me.Label23.Top = 2.625!
        Me.Label23.Width = 1.4375!
        '
        'txtForecastedRevenue
        '
        Me.txtForecastedRevenue.Border.BottomColor = System.Drawing.Color.Black
        Me.txtForecastedRevenue.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtForecastedRevenue.Border.LeftColor = System.Drawing.Color.Black
        Me.txtForecastedRevenue.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtForecastedRevenue.Border.RightColor = System.Drawing.Color.Black
        Me.txtForecastedRevenue.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtForecastedRevenue.Border.TopColor = System.Drawing.Color.Black
        Me.txtForecastedRevenue.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtForecastedRevenue.Height = 0.1875!
        Me.txtForecastedRevenue.Left = 1.625!
        Me.txtForecastedRevenue.Name = "txtForecastedRevenue"
        Me.txtForecastedRevenue.OutputFormat = resources.GetString("txtForecastedRevenue.OutputFormat")
        Me.txtForecastedRevenue.Style = "font-size: 8pt; "
        Me.txtForecastedRevenue.Tag = "detail"
        Me.txtForecastedRevenue.Text = "ForecastedRevenue"
        Me.txtForecastedRevenue.Top = 2.625!
        Me.txtForecastedRevenue.Width = 1.6875!
        '
        'txtMediaPerc
        '
        Me.txtMediaPerc.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMediaPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMediaPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaPerc.Border.RightColor = System.Drawing.Color.Black
        Me.txtMediaPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaPerc.Border.TopColor = System.Drawing.Color.Black
        Me.txtMediaPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMediaPerc.DataField = "MediaPerc"
        Me.txtMediaPerc.Height = 0.1875!
        Me.txtMediaPerc.Left = 4.375!
        Me.txtMediaPerc.Name = "txtMediaPerc"
        Me.txtMediaPerc.OutputFormat = resources.GetString("txtMediaPerc.OutputFormat")
        Me.txtMediaPerc.Style = "font-size: 8pt; "
        Me.txtMediaPerc.Tag = "detail"
        Me.txtMediaPerc.Text = "MediaPerc"
        Me.txtMediaPerc.Top = 2.25!
        Me.txtMediaPerc.Width = 0.75!
        '
        'txtOutsideCostsPerc
        '
        Me.txtOutsideCostsPerc.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOutsideCostsPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOutsideCostsPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsPerc.Border.RightColor = System.Drawing.Color.Black
        Me.txtOutsideCostsPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsPerc.Border.TopColor = System.Drawing.Color.Black
        Me.txtOutsideCostsPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOutsideCostsPerc.DataField = "OutsideCostsPerc"
        Me.txtOutsideCostsPerc.Height = 0.1875!
        Me.txtOutsideCostsPerc.Left = 4.375!
        Me.txtOutsideCostsPerc.Name = "txtOutsideCostsPerc"
        Me.txtOutsideCostsPerc.OutputFormat = resources.GetString("txtOutsideCostsPerc.OutputFormat")
        Me.txtOutsideCostsPerc.Style = "font-size: 8pt; "
        Me.txtOutsideCostsPerc.Tag = "detail"
        Me.txtOutsideCostsPerc.Text = "OutsideCostsPerc"
        Me.txtOutsideCostsPerc.Top = 2.0625!
        Me.txtOutsideCostsPerc.Width = 0.75!
        '
        'txtMAMargin
        '
        Me.txtMAMargin.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMAMargin.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMAMargin.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMAMargin.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMAMargin.Border.RightColor = System.Drawing.Color.Black
        Me.txtMAMargin.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMAMargin.Border.TopColor = System.Drawing.Color.Black
        Me.txtMAMargin.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtMAMargin.DataField = "MAMargin"
        Me.txtMAMargin.Height = 0.1875!
        Me.txtMAMargin.Left = 3.5!
        Me.txtMAMargin.Name = "txtMAMargin"
        Me.txtMAMargin.OutputFormat = resources.GetString("txtMAMargin.OutputFormat")
        Me.txtMAMargin.Style = "font-size: 8pt; "
        Me.txtMAMargin.Tag = "detail"
        Me.txtMAMargin.Text = "MAMargin"
        Me.txtMAMargin.Top = 2.25!
        Me.txtMAMargin.Width = 0.8125!
        '
        'txtOCGMargin
        '
        Me.txtOCGMargin.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOCGMargin.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOCGMargin.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOCGMargin.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOCGMargin.Border.RightColor = System.Drawing.Color.Black
        Me.txtOCGMargin.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOCGMargin.Border.TopColor = System.Drawing.Color.Black
        Me.txtOCGMargin.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOCGMargin.DataField = "OCGMargin"
        Me.txtOCGMargin.Height = 0.1875!
        Me.txtOCGMargin.Left = 3.5!
        Me.txtOCGMargin.Name = "txtOCGMargin"
        Me.txtOCGMargin.OutputFormat = resources.GetString("txtOCGMargin.OutputFormat")
        Me.txtOCGMargin.Style = "font-size: 8pt; "
        Me.txtOCGMargin.Tag = "detail"
        Me.txtOCGMargin.Text = "OCGMargin"
        Me.txtOCGMargin.Top = 2.0625!
        Me.txtOCGMargin.Width = 0.8125!
        '
        'Label13
        '
        Me.Label13.Border.BottomColor = System.Drawing.Color.Black
        Me.Label13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label13.Border.LeftColor = System.Drawing.Color.Black
        Me.Label13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label13.Border.RightColor = System.Drawing.Color.Black
        Me.Label13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label13.Border.TopColor = System.Drawing.Color.Black
        Me.Label13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label13.Height = 0.1875!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 3.5!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "text-align: right; font-size: 8pt; "
        Me.Label13.Tag = "detail"
        Me.Label13.Text = "Margin"
        Me.Label13.Top = 1.875!
        Me.Label13.Width = 0.375!
        '
        'subPeopleInvolved
        '
        Me.subPeopleInvolved.Border.BottomColor = System.Drawing.Color.Black
        Me.subPeopleInvolved.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subPeopleInvolved.Border.LeftColor = System.Drawing.Color.Black
        Me.subPeopleInvolved.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subPeopleInvolved.Border.RightColor = System.Drawing.Color.Black
        Me.subPeopleInvolved.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subPeopleInvolved.Border.TopColor = System.Drawing.Color.Black
        Me.subPeopleInvolved.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subPeopleInvolved.CloseBorder = False
        Me.subPeopleInvolved.Height = 0.0625!
        Me.subPeopleInvolved.Left = 0.0!
        Me.subPeopleInvolved.Name = "subPeopleInvolved"
        Me.subPeopleInvolved.Report = Nothing
        Me.subPeopleInvolved.ReportName = ""
        Me.subPeopleInvolved.Top = 2.875!
        Me.subPeopleInvolved.Width = 10.0!
        '
        'subActivityHistory
        '
        Me.subActivityHistory.Border.BottomColor = System.Drawing.Color.Black
        Me.subActivityHistory.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subActivityHistory.Border.LeftColor = System.Drawing.Color.Black
        Me.subActivityHistory.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subActivityHistory.Border.RightColor = System.Drawing.Color.Black
        Me.subActivityHistory.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subActivityHistory.Border.TopColor = System.Drawing.Color.Black
        Me.subActivityHistory.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subActivityHistory.CloseBorder = False
        Me.subActivityHistory.Height = 0.0625!
        Me.subActivityHistory.Left = 0.0!
        Me.subActivityHistory.Name = "subActivityHistory"
        Me.subActivityHistory.Report = Nothing
        Me.subActivityHistory.ReportName = ""
        Me.subActivityHistory.Top = 2.9375!
        Me.subActivityHistory.Width = 10.0!
        '
        'subStageHistory
        '
        Me.subStageHistory.Border.BottomColor = System.Drawing.Color.Black
        Me.subStageHistory.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subStageHistory.Border.LeftColor = System.Drawing.Color.Black
        Me.subStageHistory.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subStageHistory.Border.RightColor = System.Drawing.Color.Black
        Me.subStageHistory.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subStageHistory.Border.TopColor = System.Drawing.Color.Black
        Me.subStageHistory.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subStageHistory.CloseBorder = False
        Me.subStageHistory.Height = 0.0625!
        Me.subStageHistory.Left = 0.0!
        Me.subStageHistory.Name = "subStageHistory"
        Me.subStageHistory.Report = Nothing
        Me.subStageHistory.ReportName = ""
        Me.subStageHistory.Top = 3.0!
        Me.subStageHistory.Width = 10.0!
        '
        'subLevelHistory
        '
        Me.subLevelHistory.Border.BottomColor = System.Drawing.Color.Black
        Me.subLevelHistory.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subLevelHistory.Border.LeftColor = System.Drawing.Color.Black
        Me.subLevelHistory.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subLevelHistory.Border.RightColor = System.Drawing.Color.Black
        Me.subLevelHistory.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subLevelHistory.Border.TopColor = System.Drawing.Color.Black
        Me.subLevelHistory.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subLevelHistory.CloseBorder = False
        Me.subLevelHistory.Height = 0.0625!
        Me.subLevelHistory.Left = 0.0!
        Me.subLevelHistory.Name = "subLevelHistory"
        Me.subLevelHistory.Report = Nothing
        Me.subLevelHistory.ReportName = ""
        Me.subLevelHistory.Top = 3.0625!
        Me.subLevelHistory.Width = 10.0!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.01041667!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'rptOpportunitySnapshot
        '
        Me.MasterReport = False
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.0!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; f" & _
                    "ont-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPhone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserCell, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserPhone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcountManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectTypeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDateAdded, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWebSite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProbability, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLeadStatusName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstCloseDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLeadStageName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSaleAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOutsideCostsGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMediaGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtForecastedRevenue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMediaPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOutsideCostsPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMAMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOCGMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' Runs once before any detail record is formatted. ActivityFilter is therefore ready when
    ''' Detail1_Format builds the activity row filter.
    ''' </summary>
    Private Sub rptOpportunitySnapshot_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' Key 36022 matches the S_36022 entry loaded in the constructor, so the title follows the
        ' report language.
        Me.setLayout(Me, Me.localize("|36022|Opportunity Snapshot|"), 1, "", 1, Nothing, "")

        ' Scope 1 keeps activities completed in the last month and 2 those in the last year. Scope
        ' 3 keeps uncompleted ones. Scope 0 and any other value leave the filter empty, so all
        ' activities pass.
        Select Case OverrideBlank(Scope, 0, "")
            Case 0
                ActivityFilter = ""
            Case 1
                ' The cutoff is one month before Now, turned into text and quoted, so the DataView
                ' compares DateCompleted against a date literal in the row filter.
                ActivityFilter = "DateCompleted >= '" & DateAdd(DateInterval.Month, -1, Now) & "'"
            Case 2
                ActivityFilter = "DateCompleted >= '" & DateAdd(DateInterval.Year, -1, Now) & "'"
            Case 3
                ' This case has no date bound, so every uncompleted activity for the lead passes,
                ' whatever its age.
                ActivityFilter = "Completed = 0"
        End Select
    End Sub

    ''' <summary>
    ''' Runs for each detail record. It fills the computed boxes and runs four queries keyed by
    ''' LeadKey, creating new subreport instances each time.
    ''' </summary>
    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        ' Address collects only the city. The three street lines stay separate so formatAddress
        ' can place each one.
        Dim Address, Address1, Address2, Address3 As String
        Dim State, Zip, Country As String

        Address = ""
        Address1 = OverrideBlank(Fields("Address1").Value)
        Address2 = OverrideBlank(Fields("Address2").Value)
        Address3 = OverrideBlank(Fields("Address3").Value)
        ' City is the only part collected into Address. It is passed to formatAddress as the
        ' fourth argument, after the three address lines.
        Address += OverrideBlank(Fields("City").Value)
        State = OverrideBlank(Fields("State").Value)
        Zip = OverrideBlank(Fields("PostalCode").Value)
        Country = OverrideBlank(Fields("Country").Value)

        txtCompanyAddress.Value = formatAddress(Address1, Address2, Address3, Address, State, Zip, Country)
        ' A blank DateAdded is passed on as 0 rather than as an empty value.
        txtDateAdded.Value = ToLocalDate(OverrideBlank(Fields("DateAdded").Value, 0, ""), culture)

        ' The amounts are Long, so fractional values are rounded to whole units before VALLELOR and the
        ' forecast are computed.
        Dim SaleAmount, OutsideCostsGross, MediaGross As Long
        ' These are Double so the percentage math keeps fractions. For example, 2000 at 12.5 gives
        ' 250.
        Dim OutsideCostsPerc, MediaPerc, OutsideCostsGrossAmount, MediaGrossAmount As Double
        Dim Probability As Double

        ' Assigning to a Long rounds the field value, so 1234.6 becomes 1235, and a blank becomes
        ' 0.
        SaleAmount = OverrideBlank(Fields("SaleAmount").Value, 0, "")
        OutsideCostsGross = OverrideBlank(Fields("OutsideCostsGross").Value, 0, "")
        MediaGross = OverrideBlank(Fields("MediaGross").Value, 0, "")
        OutsideCostsPerc = OverrideBlank(Fields("OutsideCostsPerc").Value, 0, "")
        MediaPerc = OverrideBlank(Fields("MediaPerc").Value, 0, "")
        ' Percentages are whole-number percents, so 15 means 15%. For example, OutsideCostsGross
        ' 2000 at 15 gives 300.
        OutsideCostsGrossAmount = (0.01 * OutsideCostsGross) * OutsideCostsPerc
        ' Same rule as the outside costs. For example, MediaGross 3000 at MediaPerc 10 gives 300.
        MediaGrossAmount = (0.01 * MediaGross) * MediaPerc

        ' A blank probability becomes 0, which makes the forecasted revenue 0 as well.
        Probability = OverrideBlank(Fields("Probability").Value, 0, "")
        ' The percent sign is appended after formatting, so the box shows text rather than a
        ' number for its OutputFormat to work on.
        txtOutsideCostsPerc.Value = FormatNumber(OutsideCostsPerc, culture, 2) & "%"
        txtMediaPerc.Value = FormatNumber(MediaPerc, culture, 2) & "%"
        ' VALLELOR is SaleAmount minus both gross amounts, plus their percentage parts. For example,
        ' sale 10000, outside costs 2000 at 15 (300) and media 3000 at 10 (300) give 10000 - 2000
        ' - 3000 + 300 + 300 = 5600. This box has no DataField, so only this line fills it.
        txtVALLELOR.Text = FormatCurrency(SaleAmount - OutsideCostsGross - MediaGross + OutsideCostsGrossAmount + MediaGrossAmount, culture, 2)

        ' Forecast is the sale amount weighted by probability percent. For example, 10000 at 25
        ' gives 2500.
        txtForecastedRevenue.Text = FormatCurrency((SaleAmount * Probability * 0.01), culture, 2)

        ' This overwrites the value bound from the Probability DataField with formatted text
        ' ending in "% Probability".
        txtProbability.Value = FormatNumber(Probability, culture, 2) & "% Probability"

        ' One DAL serves all four queries. Parameters from the previous call are cleared before
        ' each new set is added.
        d.RemoveParameters(False)
        ' Every query in this method is keyed only by the caller's LeadKey, not by the current
        ' record's fields.
        d.AddParameter("@LeadKey", LeadKey, 0, 0)
        ' The rows returned here become the people subreport's data source.
        dv = d.ExecuteDataView("sptLeadUserGet")

        ' When nothing is populated, the subreport stays Nothing and its slot prints nothing.
        If d.Populated Then
            ' A new instance is created on each Format call, so no subreport object is reused
            ' between detail records. Unlike the other three subreports, this one is not given
            ' culture.
            Dim subPeopleInvolvedReport As New rptOpportunitySnapshotPeople
            subPeopleInvolvedReport.DataSource = dv
            Me.subPeopleInvolved.Report = subPeopleInvolvedReport
        End If

        ' Activity history is fetched only when the caller grants ViewOtherActivitiesRight.
        If ViewOtherActivitiesRight Then
            Dim subActivityHistoryReport As rptOpportunitySnapshotActivity

            ' This clears the @LeadKey added for the people query before the same parameter is
            ' added again.
            d.RemoveParameters(False)
            d.AddParameter("@LeadKey", LeadKey, 0, 0)
            ' All history rows for the lead come back unfiltered. Scope, folder and privacy
            ' filtering happen afterwards in dv.RowFilter, not in the query.
            dv = d.ExecuteDataView("sptActivityGetHistoryByLead")

            If d.Populated Then
                ' FolderKeys must not be Nothing here, because its Length is read. Folder key 0 is
                ' always added to the IN list, so "3,7" becomes "3,7,0" and an empty string
                ' becomes "0". The field itself is changed, so every later Format call sees the
                ' longer list.
                If FolderKeys.Length > 0 Then FolderKeys += ","
                FolderKeys += "0"

                ' The scope filter is joined to the folder and privacy clauses with AND. With
                ' Scope 0 the filter is empty and the row filter starts directly at CMFolderKey.
                ' Like FolderKeys, this field keeps the appended text.
                If ActivityFilter.Length > 0 Then ActivityFilter += " AND "

                ' Non-private activities are shown in the listed folders. Private ones are shown
                ' only when they are assigned to UserKey.
                dv.RowFilter = ActivityFilter & "CMFolderKey IN (" & FolderKeys & ") AND (Private = 0 OR (Private = 1 AND AssignedUserKey = " & UserKey & "))"

                ' The activity subreport is attached only if at least one row survives the filter.
                If dv.Count > 0 Then

                    ' Created only after the filter leaves at least one row, so an empty filtered
                    ' view never reaches a subreport.
                    subActivityHistoryReport = New rptOpportunitySnapshotActivity
                    subActivityHistoryReport.DataSource = dv
                    ' culture is passed on so the subreport formats its values the same way as the
                    ' parent report.
                    subActivityHistoryReport.culture = culture
                    Me.subActivityHistory.Report = subActivityHistoryReport
                End If
            End If
        End If

        Dim subStageHistoryReport As rptOpportunitySnapshotStage

        ' This clears the activity query's parameters. If the activity branch was skipped, it
        ' clears the people query's parameters instead.
        d.RemoveParameters(False)
        d.AddParameter("@LeadKey", LeadKey, 0, 0)
        ' sptLeadGetDetails is shared by the stage and level queries. @Table picks which history
        ' it returns, tLeadStageHistory here and tLevelHistory below.
        d.AddParameter("@Table", "tLeadStageHistory", 0, 0)
        ' Unlike the activity and level branches, no row filter or row count check is applied
        ' before this view is attached.
        dv = d.ExecuteDataView("sptLeadGetDetails")

        If d.Populated Then
            subStageHistoryReport = New rptOpportunitySnapshotStage
            subStageHistoryReport.DataSource = dv
            subStageHistoryReport.culture = culture
            Me.subStageHistory.Report = subStageHistoryReport
        End If

        Dim subLevelHistoryReport As rptOpportunitySnapshotWWP

        ' This clears @LeadKey and @Table from the stage query, so the level query does not end up
        ' with two @Table parameters.
        d.RemoveParameters(False)
        d.AddParameter("@LeadKey", LeadKey, 0, 0)
        d.AddParameter("@Table", "tLevelHistory", 0, 0)
        ' Same procedure as the stage history, returning the level history rows for the same
        ' LeadKey.
        dv = d.ExecuteDataView("sptLeadGetDetails")

        If d.Populated Then
            ' The level history is attached only when it has rows. Stage history above is attached
            ' on Populated alone.
            If dv.Count > 0 Then
                ' The subreport gets culture like the stage and activity subreports, so its
                ' formatting matches the parent report.
                subLevelHistoryReport = New rptOpportunitySnapshotWWP
                subLevelHistoryReport.DataSource = dv
                subLevelHistoryReport.culture = culture
                Me.subLevelHistory.Report = subLevelHistoryReport
            End If
        End If
    End Sub

End Class
End Namespace
